' Shows a read-only grid of renaming items, with columns bound to the item type, the existing name
' and the proposed name. The form is created empty. ShowRenaming then supplies the namer and its
' list, sets the title and binds the grid, and Apply passes that same list back to the namer.
Imports Localisation

Namespace TRANSYT_GUI.Forms
''' <summary>
''' The names the automatic naming tool proposes, beside each item's current name; Apply renames
''' the items.
''' </summary>
Friend Class frmAutomaticNamingPreview
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private ReadOnly grid As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .ReadOnly = True, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private ReadOnly cmdApply As New Button With {.Text = Translator.Translate("Apply"), .Dock = DockStyle.Bottom}
    Private _namer As Global.TRANSYT.Utilities.AutomaticNamer
    Private _items As App.Utilities.SortableBindingList(Of Global.TRANSYT.Utilities.RenamingItem)

    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)
        SetTitle(Translator.Translate("Automatic naming preview"))
        Me.Size = New Size(480, 400)
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "ItemType", .HeaderText = Translator.Translate("Item")})
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "ExistingName", .HeaderText = Translator.Translate("Current name")})
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "ProposedName", .HeaderText = Translator.Translate("New name")})
        Me.Controls.Add(grid)
        Me.Controls.Add(cmdApply)
        ' Apply stays disabled until ShowRenaming brings a non-empty list, so ApplyClick never
        ' runs with the namer unset.
        cmdApply.Enabled = False
        AddHandler cmdApply.Click, AddressOf ApplyClick
    End Sub

    Public Sub ShowRenaming(ByVal namer As Global.TRANSYT.Utilities.AutomaticNamer, ByVal items As App.Utilities.SortableBindingList(Of Global.TRANSYT.Utilities.RenamingItem), ByVal title As String)
        _namer = namer
        _items = items
        SetTitle(title)
        grid.DataSource = items
        cmdApply.Enabled = items.Count > 0
    End Sub

    Private Sub ApplyClick(ByVal sender As Object, ByVal e As EventArgs)
        _namer.ApplyNames(_items)
        ' The refresh is raised on the whole file after renaming, so other windows showing the
        ' file are refreshed before this one closes.
        Me.dataFile.RaiseRefresh(True, Me)
        Me.Close()
    End Sub

End Class
End Namespace
