' An MDI child form that lists the NetCon views held by a ViewsManager in a grid and lets the user
' rename, delete, set as default, or toggle the report and landscape flags of a view.
' SetViewsManager must be called before any button or cell is used, because every handler reads
' the manager field. Grid rows are ViewLayoutRow snapshots rebuilt from the manager, and edits are
' sent as manager calls rather than written to the rows. The grid changes only when the manager
' raises ViewsChangedEvent. Exceptions from the manager are shown in a message box instead of
' propagating.
Imports Framework.Netcon
Imports Annotations

Namespace App.Controls
Friend Class frmNetConViewManager
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Public Sub New(dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)
        Me.InitializeComponent()
        Localisation.Translator.TranslateFormAndComponents(Me, components)
    End Sub

    ''' <summary>
    ''' WithEvents wires ViewsChangedEvent to ManagerViewsChanged, and assigning a new manager moves
    ''' that subscription to it.
    ''' </summary>
    Private WithEvents _viewsManager As ViewsManager
    Public Sub SetViewsManager(ByVal viewsManager As ViewsManager)
        _viewsManager = viewsManager
        ' Fills the grid straight away instead of waiting for the first change event.
        ManagerViewsChanged()
    End Sub

    Private Sub ManagerViewsChanged() Handles _viewsManager.ViewsChangedEvent
        RefreshList()
    End Sub

    Private Sub RefreshList()
        ' A new list is bound on each refresh, so rows never carry edits back to the manager;
        ' ticking a cell has effect only through the calls in CellContentClick.
        Dim views As New App.Utilities.SortableBindingList(Of ViewLayoutRow)
        For Each viewName In _viewsManager.AllViews
            Dim viewData As New ViewLayoutRow
            views.Add(viewData)
            viewData.LayoutName = viewName
            viewData.IsDefault = _viewsManager.IsDefaultView(viewName)
            viewData.UseInReports = _viewsManager.GetUseInReports(viewName)
            viewData.Landscape = _viewsManager.IsLandscape(viewName)
        Next
        DataGridView1.DataSource = views
        DataGridView1.RowTemplate.MinimumHeight = 18
        ' With no views there is no current row to act on, so rename and delete are disabled.
        If _viewsManager.AllViews.Count > 0 Then
            cmdRename.Enabled = True
            cmdDelete.Enabled = True
        Else
            cmdRename.Enabled = False
            cmdDelete.Enabled = False
        End If

    End Sub

    Private Sub cmdRename_Click(sender As Object, e As EventArgs) Handles cmdRename.Click
        Dim selectedView As ViewLayoutRow = DataGridView1.CurrentRow.DataBoundItem
        Dim newName = InputBox(String.Format(Localisation.Translator.Translate("Enter a new name for View {0}"), selectedView.LayoutName), Localisation.Translator.Translate("NetCon View Name"), selectedView.LayoutName)
        ' InputBox returns an empty string on Cancel, so both Cancel and a blank name end here
        ' without renaming.
        If newName.Length = 0 Then Exit Sub
        Try
            _viewsManager.RenameView(selectedView.LayoutName, newName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        Dim selectedView As ViewLayoutRow = DataGridView1.CurrentRow.DataBoundItem
        Try
            _viewsManager.DeleteView(selectedView.LayoutName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        ' A row index of -1 is the header row, which has no bound item.
        If e.RowIndex = -1 Then Exit Sub
        Dim selectedView As ViewLayoutRow = DataGridView1.Rows(e.RowIndex).DataBoundItem
        ' Columns are matched by DataPropertyName rather than header text, because the headers are
        ' localised. Default is set rather than toggled, so clicking an already-default row sets
        ' it again instead of clearing it.
        If DataGridView1.Columns(e.ColumnIndex).DataPropertyName = "IsDefault" Then
            Try
                _viewsManager.SetDefaultView(selectedView.LayoutName)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        ElseIf DataGridView1.Columns(e.ColumnIndex).DataPropertyName = "UseInReports" Then
            Try
                _viewsManager.ToggleUseInReports(selectedView.LayoutName)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        ElseIf DataGridView1.Columns(e.ColumnIndex).DataPropertyName = "Landscape" Then
            Try
                _viewsManager.ToggleLandscape(selectedView.LayoutName)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub
End Class

''' <summary>
''' One grid row; the LocalisedDisplayName attributes supply the translated column headers.
''' </summary>
Friend Class ViewLayoutRow
    ''' <summary>
    ''' The name of the View.
    ''' </summary>
    ''' <returns>A string for the View name.</returns>
    <LocalisedDisplayName("Name")>
    Public Property LayoutName As String

    <LocalisedDisplayName("Is Default")>
    Public Property IsDefault As Boolean

    <LocalisedDisplayName("Use In Reports")>
    Public Property UseInReports As Boolean

    Protected _landscape As Boolean = False

    <LocalisedDisplayName("Landscape")>
    Public Property Landscape As Boolean
        Get
            Return _landscape
        End Get
        Set(value As Boolean)
            _landscape = value
        End Set
    End Property

    Enum ViewRowOption
        None = 0
        [Set] = 1
    End Enum
End Class
End Namespace
