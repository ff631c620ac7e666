Namespace FrameworkGui.Forms
''' <summary>
''' Debugging window: lists each change made to the file's data while it is open, newest first,
''' with the time and the changed field's place in the data.
''' </summary>
Friend Class frmDataFileChangedDebug
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private WithEvents _data As Core.IHierarchyNode
    Private ReadOnly _changes As New ListBox

    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)
        _changes.Dock = DockStyle.Fill
        _changes.HorizontalScrollbar = True
        Me.Controls.Add(_changes)
        Me.Text = Localisation.Translator.Translate("DataFile Changes")
        _data = dataFileIn.Data
    End Sub

    Private Sub OnDataChanged(ByVal item As Core.IHierarchyNode, ByVal eventArgs As Core.IDataChangeArgs) Handles _data.DataChangedEvent
        Dim owner As Core.IModelObject = If(TypeOf item Is Core.IModelObject, DirectCast(item, Core.IModelObject), item.Parent)
        Dim place As String = If(owner Is Nothing, "", Global.Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(Me.DataFile, owner, True, True))
        _changes.Items.Insert(0, String.Format("{0:HH:mm:ss}  {1} : {2}", DateTime.Now, place, item.Schema.DisplayName))
    End Sub

    Protected Overrides Sub OnRelease()
        _data = Nothing
    End Sub

End Class
End Namespace
