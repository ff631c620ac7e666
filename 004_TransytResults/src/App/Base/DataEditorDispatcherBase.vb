' Default dispatcher for opening a model item. OpenItem marks the item as the file's active node,
' then uses the display mode to choose between the data editor and the data grid. CanEdit answers
' false whatever it is given, and the about-box and splash-box factories throw until a subclass
' overrides them.
Namespace App.Base
Friend Class DataEditorDispatcherBase

    Public Overridable Function CanEdit(ByVal currentFile As Framework.DataFileNS.DataFile, ByVal customRendering As String, ByVal xPath As String) As Boolean
        'Return false as default
        Return False
    End Function

    Public Overridable Sub OpenItem(ByVal currentFile As Framework.DataFileNS.DataFile, ByVal editorOrGridMode As Framework.Utilities.App_Options.EnumShowDataEditorOrGrid, ByVal dataItem As Core.IModelObject, Optional ByVal specificDataInterface As Core.IXmlTextSerializable = Nothing)
        Dim bSelectDataGridNode As Boolean = (editorOrGridMode = Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.DataGrid)
        Dim bSelectDataEditorNode As Boolean = (editorOrGridMode = Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.DataEditorAndDataGrid)

        currentFile.SelectedItems.SetActiveDataNode(Me, dataItem)
        ' Example: DataGrid mode skips the editor and only focuses or creates the grid.
        ' DataEditorAndDataGrid does both. Any other mode, Special included, reaches only the
        ' editor.
        If Not bSelectDataGridNode Then App.Managers.AppManagers.WindowManagerManager.GetWindowManager(currentFile).GetDataEditor(False)
        If bSelectDataGridNode Or bSelectDataEditorNode Then App.Managers.AppManagers.WindowManagerManager.GetWindowManager(currentFile).FocusOrCreateDataGrid()
    End Sub

    Public Overridable Function CreateAboutBox() As FrameworkGui.Forms.frmAboutBox
        Throw New Exception("Override this to have a about box")
    End Function

    Public Overridable Function CreateSplashBox() As FrameworkGui.Forms.frmAboutBox
        Throw New Exception("Override this to have a splash box")
    End Function

End Class
End Namespace
