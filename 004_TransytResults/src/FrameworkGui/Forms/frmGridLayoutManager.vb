' LoadLayouts rebuilds the list from the shared grid layout store when the form opens, and again
' whenever the store raises LayoutsChanged. Each button acts on the layout named in the one
' selected row. It calls the store's change, saves the store to the options, then reloads the
' list. With no row selected, every button does nothing.
Imports Framework.DataFileNS
Imports App.Managers
Imports Localisation

Namespace FrameworkGui.Forms
''' <summary>
''' The saved grid layouts: each can be renamed, deleted, made the default for its data, or put in
''' reports. Changes are saved to the options at once.
''' </summary>
Partial Public Class frmGridLayoutManager
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, Nothing)
        ' The matching RemoveHandler is in OnFormClosed. Without it the store keeps a reference to
        ' the closed form and goes on calling its LoadLayouts.
        AddHandler AppManagers.GridLayoutManager.LayoutsChanged, AddressOf LoadLayouts
        LoadLayouts()
    End Sub

    Private Sub InitializeComponent()
        Me.lstLayouts = New System.Windows.Forms.ListView()
        Me.pnlButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnRename = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnDefault = New System.Windows.Forms.Button()
        Me.btnReports = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lstLayouts.Columns.Add("Layout", 160)
        Me.lstLayouts.Columns.Add("Data", 220)
        Me.lstLayouts.Columns.Add("Default", 60)
        Me.lstLayouts.Columns.Add("In Reports", 70)
        Me.lstLayouts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstLayouts.FullRowSelect = True
        Me.lstLayouts.MultiSelect = False
        Me.lstLayouts.Name = "lstLayouts"
        Me.lstLayouts.View = System.Windows.Forms.View.Details
        Me.pnlButtons.AutoSize = True
        Me.pnlButtons.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnRename, Me.btnDelete, Me.btnDefault, Me.btnReports})
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Name = "pnlButtons"
        Me.btnRename.AutoSize = True
        Me.btnRename.Name = "btnRename"
        Me.btnRename.Text = "Rename..."
        Me.btnDelete.AutoSize = True
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Text = "Delete"
        Me.btnDefault.AutoSize = True
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Text = "Default"
        Me.btnReports.AutoSize = True
        Me.btnReports.Name = "btnReports"
        Me.btnReports.Text = "Use in Reports"
        Me.ClientSize = New System.Drawing.Size(540, 360)
        Me.Controls.Add(Me.lstLayouts)
        Me.Controls.Add(Me.pnlButtons)
        Me.Name = "frmGridLayoutManager"
        Me.Text = "Grid Layouts"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lstLayouts As System.Windows.Forms.ListView
    Friend WithEvents pnlButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnRename As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnDefault As System.Windows.Forms.Button
    Friend WithEvents btnReports As System.Windows.Forms.Button

    Private Sub LoadLayouts()
        Dim store As App.GridLayouts.GridLayoutStore = AppManagers.GridLayoutManager
        lstLayouts.Items.Clear()
        ' Each layout gives one row with its name, its data XPath, and a translated "Yes" or a
        ' blank in the Default and In Reports columns.
        For Each layoutName As String In store.AllLayouts
            Dim row As New System.Windows.Forms.ListViewItem(layoutName)
            row.SubItems.Add(store.GetXPath(layoutName))
            row.SubItems.Add(If(store.IsDefaultLayout(layoutName), Translator.Translate("Yes"), ""))
            row.SubItems.Add(If(store.IsUsedInReports(layoutName), Translator.Translate("Yes"), ""))
            lstLayouts.Items.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' MultiSelect is off, so at most one row is selected; with none selected this is Nothing.
    ''' </summary>
    Private ReadOnly Property SelectedLayout As String
        Get
            If lstLayouts.SelectedItems.Count = 0 Then Return Nothing
            Return lstLayouts.SelectedItems(0).Text
        End Get
    End Property

    Private Sub OnRenameClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnRename.Click
        If SelectedLayout Is Nothing Then Return
        Dim newName As String = InputBox(Translator.Translate("New name of the layout:"), Me.Text, SelectedLayout)
        ' InputBox returns an empty string on Cancel, so Cancel, a blank name or the unchanged
        ' name all leave the layout as it is.
        If newName = "" OrElse newName = SelectedLayout Then Return
        AppManagers.GridLayoutManager.RenameLayout(SelectedLayout, newName)
        AppManagers.GridLayoutManager.SaveToOptions()
        ' LoadLayouts clears the items, so after any change no row is selected until the user
        ' picks one again.
        LoadLayouts()
    End Sub

    Private Sub OnDeleteClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        If SelectedLayout Is Nothing Then Return
        AppManagers.GridLayoutManager.RemoveLayout(SelectedLayout)
        AppManagers.GridLayoutManager.SaveToOptions()
        LoadLayouts()
    End Sub

    Private Sub OnDefaultClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnDefault.Click
        If SelectedLayout Is Nothing Then Return
        ' This is a toggle: pressing Default again on the same layout reverses the change, and the
        ' reload shows the new state in the Default column.
        AppManagers.GridLayoutManager.ToggleDefaultLayout(SelectedLayout)
        AppManagers.GridLayoutManager.SaveToOptions()
        LoadLayouts()
    End Sub

    Private Sub OnReportsClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnReports.Click
        If SelectedLayout Is Nothing Then Return
        AppManagers.GridLayoutManager.ToggleUseInReports(SelectedLayout)
        AppManagers.GridLayoutManager.SaveToOptions()
        LoadLayouts()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' AddressOf LoadLayouts makes a delegate equal to the one added in the constructor, so
        ' this removes that handler.
        RemoveHandler AppManagers.GridLayoutManager.LayoutsChanged, AddressOf LoadLayouts
        MyBase.OnFormClosed(e)
    End Sub

End Class
End Namespace
