' Shows the saved text layouts of a NetconTextLayouts manager in a grid, where the user can
' rename, delete or overwrite a layout, or make it the default. Overwriting stores the data file's
' current netcon text settings under the selected name. Each action only calls the manager and
' shows any exception text in a message box. The grid is rebuilt by LoadBindingInfo, which runs
' once from the constructor and again whenever the manager raises LayoutsChanged.
Imports TRANSYT.DataFileNS
Imports Localisation
Imports App.Utilities
Imports FlowOverlay
Imports Annotations

Namespace TRANSYTNetcon.Netcon
Class frmManageTexts

    ''' <summary>
    ''' Grid row model with one row per layout name; the Boolean IsDefault shows as a check box
    ''' column.
    ''' </summary>
    Private Class TextSetRow
        <LocalisedDisplayName("Name")>
        Property Name As String
        <LocalisedDisplayName("Is Default")>
        Property IsDefault As Boolean
    End Class

    ''' <summary>
    ''' Declared WithEvents so that Init can handle its LayoutsChanged event.
    ''' </summary>
    Private WithEvents _textsManager As NetconTextLayouts
    Dim dataFileTransyt As DataFileTransyt

    Public Sub New(ByVal textsManagerIn As NetconTextLayouts, dataFileTransytIn As DataFileTransyt)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Localisation.Translator.TranslateFormAndComponents(Me, Me.components)

        dataFileTransyt = dataFileTransytIn

        _textsManager = textsManagerIn
        Init()
    End Sub

    ''' <summary>
    ''' Changes made by the click handlers reach the grid only through this handler.
    ''' </summary>
    Private Sub Init() Handles _textsManager.LayoutsChanged
        LoadBindingInfo()
    End Sub

    ''' <summary>
    ''' Clearing the WithEvents field unhooks LayoutsChanged from the shared manager.
    ''' </summary>
    Private Sub frmManageTexts_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        _textsManager = Nothing
    End Sub

    Private Sub LoadBindingInfo()
        ' A new list replaces the grid's data source on every rebuild.
        Dim bindingSets As New SortableBindingList(Of TextSetRow)

        For Each layoutName As String In _textsManager.AllLayouts
            bindingSets.Add(New TextSetRow With {.Name = layoutName, .IsDefault = _textsManager.IsDefaultLayout(layoutName)})
        Next

        Me.DataGridView1.DataSource = bindingSets
        Me.DataGridView1.RowTemplate.MinimumHeight = 18

        ' The actions read CurrentRow, so they are disabled while there are no rows.
        Dim hasItems As Boolean = bindingSets.Count > 0
        Me.llblDelete.Enabled = hasItems
        Me.llblRename.Enabled = hasItems
        Me.llblOverwrite.Enabled = hasItems
    End Sub

    Private Sub llblRename_Click(sender As Object, e As EventArgs) Handles llblRename.Click
        Dim currentSet As TextSetRow = DataGridView1.CurrentRow.DataBoundItem

        Dim result As String = InputBox(String.Format(Translator.Translate("Enter a new name for '{0}'"), currentSet.Name), Translator.Translate("Rename"), currentSet.Name)

        ' A cancelled InputBox returns an empty string, so Length 0 skips the rename; an unchanged
        ' name is still passed on.
        If result.Length Then
            Try
                _textsManager.RenameLayout(currentSet.Name, result)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    Private Sub llblOverwrite_Click(sender As Object, e As EventArgs) Handles llblOverwrite.Click
        Dim currentSet As TextSetRow = DataGridView1.CurrentRow.DataBoundItem

        Dim result = MsgBox(String.Format(Translator.Translate("'{0}' will be overwritten with current settings."), currentSet.Name), MsgBoxStyle.OkCancel, Translator.Translate("Report Layout"))

        ' Any answer other than Cancel goes ahead.
        If result <> MsgBoxResult.Cancel Then
            Try
                _textsManager.SaveLayoutTexts(currentSet.Name, dataFileTransyt.TransytData.Netcon.Settings.Texts)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    Private Sub llblDelete_Click(sender As Object, e As EventArgs) Handles llblDelete.Click
        Dim currentSet As TextSetRow = DataGridView1.CurrentRow.DataBoundItem

        ' Checked before the confirmation prompt, so the default layout is refused without being
        ' asked about.
        If _textsManager.IsDefaultLayout(currentSet.Name) Then
            MsgBox(Translator.Translate("Cannot delete default set."), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If MsgBox(String.Format(Translator.Translate("Delete '{0}'?"), currentSet.Name), MsgBoxStyle.Question + MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Try
                _textsManager.RemoveLayout(currentSet.Name)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        ' Header clicks report RowIndex -1.
        If e.RowIndex = -1 Then
            Exit Sub
        End If

        Dim currentSet As TextSetRow = DataGridView1.CurrentRow.DataBoundItem

        ' Only clicks in the IsDefault column act, making the current row's layout the default.
        If DataGridView1.Columns(e.ColumnIndex).DataPropertyName = "IsDefault" Then
            Try
                _textsManager.SetDefaultLayout(currentSet.Name)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

End Class
End Namespace
