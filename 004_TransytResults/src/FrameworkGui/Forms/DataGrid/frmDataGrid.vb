' Binds the grid to the file's filtered items once, and then only swaps the field layout on it.
' _lookup remembers the schema lookup shown. ShowItemsOfType rebuilds only when that lookup
' changes, while ShowGrid always rebuilds and locks the padlock on the type. Selection changes
' reach the grid only while the padlock is Unlocked, so a locked grid keeps its type and layout.
Imports Framework.DataFileNS
Imports App.Common
Imports DataGridFiltering
Imports DataGridLayouts
Imports PadlockControls

Namespace FrameworkGui.Forms.DataGrid
''' <summary>
''' Every item of one kind in the data file, one row each. While the padlock is open the grid shows
''' the kind of the file's selected item.
''' </summary>
Partial Public Class frmDataGrid
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Nothing until the first type is shown, so the first ShowItemsOfType call always builds the
    ''' fields.
    ''' </summary>
    Private _lookup As String = Nothing

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Localisation.Translator.TranslateFormAndComponents(Me, Nothing)
        _dataGrid.Bind(dataFile, New FilteredGridItems(dataFile))
        _dataGrid.DefaultGridString = Localisation.Translator.Translate("No Item Selected.")
        ' With nothing selected, the grid keeps showing its default "No Item Selected." text.
        If dataFile.SelectedItems.FirstElement IsNot Nothing Then
            ShowItemsOfType(dataFile.SelectedItems.FirstElement.DataNode.Schema.Lookup, PadlockMultiStateControl.LockState.Unlocked)
        End If
    End Sub

    Private Sub InitializeComponent()
        Me.padlock = New PadlockMultiStateControl()
        Me._dataGrid = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.SuspendLayout()
        Me.padlock.Dock = System.Windows.Forms.DockStyle.Top
        Me.padlock.Name = "padlock"
        Me.padlock.Size = New System.Drawing.Size(600, 32)
        Me._dataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me._dataGrid.Name = "_dataGrid"
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me._dataGrid)
        Me.Controls.Add(Me.padlock)
        Me.Name = "frmDataGrid"
        Me.Text = "Data Grid"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents padlock As PadlockMultiStateControl
    Public _dataGrid As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound

    ''' <summary>
    ''' Shows the items whose schema has the given lookup, and sets the padlock.
    ''' </summary>
    Public Sub ShowItemsOfType(ByVal lookup As String, ByVal state As PadlockMultiStateControl.LockState)
        padlock.State = state
        ' The padlock is set before this check, so locking the type already shown changes only the
        ' padlock.
        If lookup = _lookup Then Return
        _lookup = lookup
        Dim schema As SchemaModel.SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode(lookup)
        Me.Text = String.Format(Localisation.Translator.Translate("Data Grid - {0}"), schema.DisplayName)
        Dim layout As New FieldLayout(dataFile, schema)
        layout.LoadDefaultFields()
        _dataGrid.SetDatagridFields(layout)
        _dataGrid.RefreshGrid()
    End Sub

    ''' <summary>
    ''' Shows the items whose schema has the given lookup in the columns of the named grid layout,
    ''' and locks the padlock on that type.
    ''' </summary>
    Public Sub ShowGrid(ByVal lookup As String, ByVal layoutName As String)
        padlock.State = PadlockMultiStateControl.LockState.OnType
        ' This has no same-lookup check, so the named layout is applied even when the type is
        ' unchanged. A later ShowItemsOfType call for this lookup then returns early and keeps
        ' this layout.
        _lookup = lookup
        Dim schema As SchemaModel.SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode(lookup)
        Me.Text = String.Format(Localisation.Translator.Translate("Data Grid - {0}"), layoutName)
        Dim layout As New FieldLayout(dataFile, schema)
        Global.App.Managers.AppManagers.GridLayoutManager.ApplyLayout(layout, layoutName)
        _dataGrid.SetDatagridFields(layout)
        _dataGrid.RefreshGrid()
    End Sub

    Protected Overrides Sub OnActiveItemsChanged(ByVal obj As Object)
        MyBase.OnActiveItemsChanged(obj)
        ' Only an Unlocked padlock follows the selection, and an empty selection leaves the grid
        ' as it was.
        If padlock.State = PadlockMultiStateControl.LockState.Unlocked AndAlso dataFile.SelectedItems.FirstElement IsNot Nothing Then
            ShowItemsOfType(dataFile.SelectedItems.FirstElement.DataNode.Schema.Lookup, PadlockMultiStateControl.LockState.Unlocked)
        End If
    End Sub

    Public Overrides ReadOnly Property PadLocked As Boolean
        Get
            ' Every state other than Unlocked, OnType included, counts as locked.
            Return padlock.State <> PadlockMultiStateControl.LockState.Unlocked
        End Get
    End Property

End Class
End Namespace
