' Lets the user choose one of the stored window layouts and act on it with four buttons stacked on
' the right. The layout store is held with events, so every change it reports reloads the list,
' whether the change was made here or elsewhere. Each button handler reads the selected layout's
' name and does nothing when nothing is selected.
Imports Framework.DataFileNS
Imports FrameworkGui.DataFileNS
Imports Localisation
Imports App.Managers

Namespace FrameworkGui.Forms
''' <summary>
''' Lists the stored window layouts and applies, renames, deletes or marks one as the default.
''' </summary>
Public Class frmWindowLayoutManager
    Inherits frmTemplateMDIChild

    Private WithEvents _layouts As App.WindowLayouts.WindowLayoutStore
    Private ReadOnly lstLayouts As New ListBox()
    Private WithEvents btnApply As New Button()
    Private WithEvents btnRename As New Button()
    Private WithEvents btnDelete As New Button()
    Private WithEvents btnDefault As New Button()

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        ' The store comes from the application managers, not from the data file, so this list
        ' shows the same layouts whichever file the window belongs to.
        _layouts = AppManagers.WindowLayoutsManager

        Text = Translator.Translate("Window Layouts")
        ClientSize = New Size(360, 260)

        Dim buttons As New FlowLayoutPanel()
        buttons.Dock = DockStyle.Right
        buttons.FlowDirection = FlowDirection.TopDown
        buttons.Width = 110
        ' Each pair links a button to its untranslated caption, and the loop translates the
        ' caption and gives every button the same width.
        For Each pair In New Tuple(Of Button, String)() {
                Tuple.Create(btnApply, "Apply"), Tuple.Create(btnRename, "Rename..."),
                Tuple.Create(btnDelete, "Delete"), Tuple.Create(btnDefault, "Set as default")}
            pair.Item1.Text = Translator.Translate(pair.Item2)
            pair.Item1.Width = 100
            buttons.Controls.Add(pair.Item1)
        Next
        lstLayouts.Dock = DockStyle.Fill
        Controls.Add(lstLayouts)
        Controls.Add(buttons)

        LoadLayouts()
    End Sub

    ''' <summary>
    ''' Runs once from the constructor and again on each LayoutsChanged event, so the rename, delete
    ''' and default handlers need no refresh code of their own.
    ''' </summary>
    Private Sub LoadLayouts() Handles _layouts.LayoutsChanged
        lstLayouts.Items.Clear()
        For Each layout As WindowLayout In _layouts.Layouts
            lstLayouts.Items.Add(layout)
        Next
    End Sub

    Private ReadOnly Property SelectedLayoutName As String
        Get
            ' The list holds the layout objects themselves, so the selection is cast back, and an
            ' empty selection gives Nothing.
            Dim layout As WindowLayout = TryCast(lstLayouts.SelectedItem, WindowLayout)
            If layout Is Nothing Then Return Nothing
            Return layout.Name
        End Get
    End Property

    Private Sub OnApplyClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnApply.Click
        If SelectedLayoutName Is Nothing Then Return
        _layouts.ApplyLayout(dataFile, SelectedLayoutName)
    End Sub

    Private Sub OnRenameClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnRename.Click
        Dim oldName As String = SelectedLayoutName
        If oldName Is Nothing Then Return
        Dim newName As String = InputBox(Translator.Translate("New name for the window layout:"), Text, oldName)
        ' InputBox returns an empty string when cancelled, so cancelling, clearing the box or
        ' keeping the same name all leave the layout unchanged.
        If newName.Length = 0 OrElse newName = oldName Then Return
        Try
            _layouts.RenameLayout(oldName, newName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub OnDeleteClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        If SelectedLayoutName Is Nothing Then Return
        _layouts.RemoveLayout(SelectedLayoutName)
    End Sub

    Private Sub OnDefaultClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnDefault.Click
        If SelectedLayoutName Is Nothing Then Return
        _layouts.SetDefaultLayout(SelectedLayoutName)
    End Sub

    ''' <summary>
    ''' The manager is not itself part of a stored layout.
    ''' </summary>
    Public Overrides ReadOnly Property ShouldAllowInWindowLayouts() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
End Namespace
