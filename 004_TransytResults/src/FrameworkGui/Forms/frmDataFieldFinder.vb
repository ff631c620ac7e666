' Typing in the search box rebuilds the result list by walking the whole data tree from the file's
' root object, keeping each value property whose schema name or display name contains the typed
' text, ignoring case. Each hit stores both the owning model object and the field itself. A double
' click uses that pair to set the file's active node and active field before the owner is opened.
Imports Framework.DataFileNS
Imports App.Common
Imports Core
Imports Utilities

Namespace FrameworkGui.Forms
''' <summary>
''' Finds the data fields of the file whose name contains the text typed, and lists them by path.
''' A double click selects the item holding the field and opens it in the default editor.
''' </summary>
Partial Public Class frmDataFieldFinder
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Localisation.Translator.TranslateFormAndComponents(Me, Nothing)
    End Sub

    Private Sub InitializeComponent()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.lstResults = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        Me.txtSearch.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtSearch.Name = "txtSearch"
        Me.lstResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstResults.IntegralHeight = False
        Me.lstResults.Name = "lstResults"
        Me.ClientSize = New System.Drawing.Size(420, 360)
        Me.Controls.Add(Me.lstResults)
        Me.Controls.Add(Me.txtSearch)
        Me.Name = "frmDataFieldFinder"
        Me.Text = "Data Field Finder"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents lstResults As System.Windows.Forms.ListBox

    ''' <summary>
    ''' One found field: the item holding it and its path.
    ''' </summary>
    Private Class FoundField
        Public Owner As IModelObject
        Public Field As IDataItem
        Public Overrides Function ToString() As String
            ' The ListBox shows each entry through ToString, so every row reads as the field's
            ' XPath.
            Return DataModelUtilities.UtilDataModelXPathHelper.GetXPath(Field)
        End Function
    End Class

    Private Sub OnSearchChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSearch.TextChanged
        ' BeginUpdate and EndUpdate hold off repainting while the list is cleared and refilled.
        lstResults.BeginUpdate()
        lstResults.Items.Clear()
        ' Every string contains the empty string, so without this check an empty box would list
        ' every field; it leaves the list empty instead.
        If txtSearch.Text.Length > 0 Then
            ' The search text is lowered once here, and AddMatches lowers each name before
            ' comparing, so "spe" matches both "Speed" and "MaxSPEED".
            AddMatches(dataFile.Data, txtSearch.Text.ToLowerInvariant())
        End If
        lstResults.EndUpdate()
    End Sub

    Private Sub AddMatches(ByVal item As IModelObject, ByVal text As String)
        ' Values that are not IDataItem come back Nothing from TryCast and are skipped.
        For Each value As IXmlTextSerializable In DataModelUtilities.UtilDataModelExploring.GetValueProperties(item)
            Dim field As IDataItem = TryCast(value, IDataItem)
            If field IsNot Nothing AndAlso (field.Schema.Name.ToLowerInvariant().Contains(text) OrElse field.Schema.DisplayName.ToLowerInvariant().Contains(text)) Then
                lstResults.Items.Add(New FoundField() With {.Owner = item, .Field = field})
            End If
        Next
        ' The recursion is depth first, so an object's own fields are listed before those of its
        ' descendants.
        For Each child As IModelObject In DataModelUtilities.UtilDataModelExploring.GetChildObjects(item)
            AddMatches(child, text)
        Next
    End Sub

    Private Sub OnResultDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstResults.DoubleClick
        Dim found As FoundField = TryCast(lstResults.SelectedItem, FoundField)
        If found Is Nothing Then Return
        ' The active node is set before the active field, and both are set before the owner opens
        ' in the default editor.
        dataFile.SelectedItems.SetActiveDataNode(Me, found.Owner)
        dataFile.SelectedItems.SetActiveDataField(Me, found.Field)
        App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(dataFile, AppHost.SettingsFramework.DefaultEditor, found.Owner, Nothing)
    End Sub

End Class
End Namespace
