Imports Core
Imports Framework

Namespace DataFileRules
    ''' <summary>
    ''' The rules run around a change of one value. OnBeforeChange runs while the item still holds
    ''' oldValue and may alter newValue; OnAfterChange runs once the item holds newValue. The
    ''' default applies no rules.
    ''' </summary>
    Public Class ValueChangeHandlerBase

        Protected Friend Sub New()
        End Sub

        Public Sub OnBeforeChange(ByVal dataFile As DataFileNS.DataFile, ByVal dataObject As IXmlTextSerializable, ByVal oldValue As String, ByRef newValue As String, ByVal doingUndo As Boolean)
            ApplyValueChange(dataFile, dataObject, oldValue, newValue, doingUndo)
        End Sub

        Public Sub OnAfterChange(ByVal dataFile As DataFileNS.DataFile, ByVal dataObject As IXmlTextSerializable, ByVal oldValue As String, ByVal newValue As String, ByVal updateSisterItem As Boolean)
            ApplyAfterValueChange(dataFile, dataObject, oldValue, newValue, updateSisterItem)
        End Sub

        ' -- may be overriden to implement new rule
        Protected Overridable Sub ApplyValueChange(ByVal dataFile As DataFileNS.DataFile, ByVal dataObject As IXmlTextSerializable, ByVal oldValue As String, ByRef newValue As String, ByVal doingUndo As Boolean)
        End Sub

        Protected Overridable Sub ApplyAfterValueChange(ByVal dataFile As DataFileNS.DataFile, ByVal dataObject As IXmlTextSerializable, ByVal oldValue As String, ByVal newValue As String, ByVal updateSisterItem As Boolean)
        End Sub
    End Class
End Namespace
