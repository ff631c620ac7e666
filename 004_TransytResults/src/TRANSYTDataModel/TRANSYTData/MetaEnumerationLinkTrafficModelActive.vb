' Holds which of three link traffic models is active and converts it to and from the text stored
' in XML. Two paths reach the field. LoadValue and SaveValue read and write a child element named
' by the schema node directly. ReadValue and WriteValue go through Value, so only this second path
' validates the number and raises DataChangedEvent. ToText and FromText are the one mapping both
' paths share, and they must stay exact inverses of each other.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TRANSYTDataModel.TRANSYTData

    Public Class MetaEnumerationLinkTrafficModelActive
        Inherits StringNodeBase

        Public Enum MetaEnumLinkTrafficModelActive As Integer
            PDM = &H50
            CTM = &H51
            CPDM = &H52
        End Enum

        Public Delegate Sub ActiveModelChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        ''' <summary>
        ''' Starts at zero, which no member uses, so SaveValue and ReadValue throw from ToText until
        ''' LoadValue or the Value setter has stored a member.
        ''' </summary>
        Private mValue As MetaEnumLinkTrafficModelActive

        Public Event DataChangedEvent As ActiveModelChangedHandler

        Public Property Value As MetaEnumLinkTrafficModelActive
            Get
                Return mValue
            End Get
            Set(ByVal value As MetaEnumLinkTrafficModelActive)
                If Not [Enum].IsDefined(GetType(MetaEnumLinkTrafficModelActive), value) Then
                    Throw New Exception("This in the wrong type!")
                End If
                If Not mValue.Equals(value) Then
                    ' The event fires before mValue is assigned, so a handler that reads Value
                    ' still sees the old value; the new one is only in the ValueChange.
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of MetaEnumLinkTrafficModelActive)(mValue, value))
                End If
                mValue = value
            End Set
        End Property

        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        Public Sub LoadValue(ByVal xmlNode As XmlNode)
            ' Assigns the field directly, skipping the IsDefined check and the event; text other
            ' than the three names throws from FromText, and the child element must exist because
            ' InnerText is read from the node it returns.
            mValue = FromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        End Sub

        Public Sub SaveValue(ByVal xmlNode As XmlNode)
            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ToText(mValue)
        End Sub

        Public Shared Function ToText(ByVal metaEnum As MetaEnumLinkTrafficModelActive) As String
            Select Case metaEnum
                Case MetaEnumLinkTrafficModelActive.PDM
                    Return "PDM"
                Case MetaEnumLinkTrafficModelActive.CTM
                    Return "CTM"
                Case MetaEnumLinkTrafficModelActive.CPDM
                    Return "CPDM"
                Case Else
                    Throw New Exception("TrafficModelActive")
            End Select
        End Function

        Public Shared Function FromText(ByVal str As String) As MetaEnumLinkTrafficModelActive
            Select Case str
                Case "PDM"
                    Return MetaEnumLinkTrafficModelActive.PDM
                Case "CTM"
                    Return MetaEnumLinkTrafficModelActive.CTM
                Case "CPDM"
                    Return MetaEnumLinkTrafficModelActive.CPDM
                Case Else
                    Throw New Exception("TrafficModelActive")
            End Select
        End Function

        Protected Overrides Function ReadValue() As String
            Return ToText(Value)
        End Function

        Protected Overrides Sub WriteValue(ByVal text As String)
            Value = FromText(text)
        End Sub
    End Class
End Namespace
