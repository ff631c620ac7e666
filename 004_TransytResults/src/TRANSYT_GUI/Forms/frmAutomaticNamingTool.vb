' Collects automatic naming options from a hand-built form and opens a preview of the resulting
' names. ReadOptions turns the check boxes, radio buttons, parent list and prefix box into a
' RenamingOptions. Preview validates those options, creates an AutomaticNamer over the TRANSYT
' file and logs an event before building the renaming list. It then hands the namer and the list
' to a preview window, which does the applying; nothing is renamed on this form.
Imports App.RouteCreation
Imports Localisation

Namespace TRANSYT_GUI.Forms
''' <summary>
''' Automatic network item naming: which items to rename, over the whole network or the selected
''' items, what to name them after and how. Preview lists the proposed names for applying.
''' </summary>
Friend Class frmAutomaticNamingTool
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private ReadOnly chkNodes As New CheckBox With {.Text = Translator.Translate("Nodes"), .AutoSize = True}
    Private ReadOnly chkControllers As New CheckBox With {.Text = Translator.Translate("Controller streams"), .AutoSize = True}
    Private ReadOnly chkArms As New CheckBox With {.Text = Translator.Translate("Arms and their traffic streams"), .AutoSize = True}
    Private ReadOnly chkLinks As New CheckBox With {.Text = Translator.Translate("Links"), .AutoSize = True}
    ''' <summary>
    ''' Checked by default, so a fresh form renames across the whole network; both buttons sit in
    ''' the same layout panel, which makes them exclusive.
    ''' </summary>
    Private ReadOnly optWholeNetwork As New RadioButton With {.Text = Translator.Translate("Whole network"), .AutoSize = True, .Checked = True}
    Private ReadOnly optSelected As New RadioButton With {.Text = Translator.Translate("Selected items only"), .AutoSize = True}
    Private ReadOnly cboParent As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    ''' <summary>
    ''' Its text goes to SelectionRenamingPrefix unchanged, even when blank.
    ''' </summary>
    Private ReadOnly txtPrefix As New TextBox With {.Width = 100}
    Private ReadOnly chkRoundabout As New CheckBox With {.Text = Translator.Translate("Roundabout mode"), .AutoSize = True}
    Private ReadOnly chkCompass As New CheckBox With {.Text = Translator.Translate("Include compass directions"), .AutoSize = True}
    Private ReadOnly chkMovements As New CheckBox With {.Text = Translator.Translate("Add movements to traffic streams"), .AutoSize = True}
    Private ReadOnly cmdPreview As New Button With {.Text = Translator.Translate("Preview..."), .AutoSize = True}

    ''' <summary>
    ''' The parents items can be named after, in the order the list shows them.
    ''' </summary>
    Private ReadOnly parentKinds As RenamingItemType() = {RenamingItemType.Node, RenamingItemType.Controller, RenamingItemType.Link, RenamingItemType.RoadUserClass}

    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)
        SetTitle(Translator.Translate("Automatic network item naming"))
        Me.Size = New Size(380, 420)

        ' These captions must stay in the same order as parentKinds, because ReadOptions maps the
        ' selected index straight into that array; for example, index 2 (Link) gives
        ' RenamingItemType.Link.
        cboParent.Items.AddRange(New Object() {Translator.Translate("Node"), Translator.Translate("Controller stream"), Translator.Translate("Link"), Translator.Translate("Road user class")})
        ' Selecting the first entry ensures the index is never -1 when ReadOptions reads it, since
        ' the user cannot clear a drop-down list.
        cboParent.SelectedIndex = 0

        Dim layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True, .Padding = New Padding(8)}
        layout.Controls.Add(New System.Windows.Forms.Label With {.Text = Translator.Translate("Items to rename:"), .AutoSize = True})
        layout.Controls.AddRange(New System.Windows.Forms.Control() {chkNodes, chkControllers, chkArms, chkLinks})
        layout.Controls.Add(New System.Windows.Forms.Label With {.Text = Translator.Translate("Rename:"), .AutoSize = True})
        layout.Controls.AddRange(New System.Windows.Forms.Control() {optWholeNetwork, optSelected})
        layout.Controls.Add(New System.Windows.Forms.Label With {.Text = Translator.Translate("Name items after their:"), .AutoSize = True})
        layout.Controls.Add(cboParent)
        layout.Controls.Add(New System.Windows.Forms.Label With {.Text = Translator.Translate("Node name prefix:"), .AutoSize = True})
        layout.Controls.Add(txtPrefix)
        layout.Controls.AddRange(New System.Windows.Forms.Control() {chkRoundabout, chkCompass, chkMovements, cmdPreview})
        Me.Controls.Add(layout)

        AddHandler cmdPreview.Click, AddressOf PreviewClick
    End Sub

    Private Function ReadOptions() As RenamingOptions
        Dim options As New RenamingOptions
        options.IncludeNodes = chkNodes.Checked
        options.IncludeControllers = chkControllers.Checked
        options.IncludeArmIds = chkArms.Checked
        options.IncludeLinkIds = chkLinks.Checked
        ' Selected items only maps to the Manual scope; anything else, which means whole network,
        ' maps to Automatic.
        options.Scope = If(optSelected.Checked, RenamingScope.Manual, RenamingScope.Automatic)
        options.ParentForNaming = parentKinds(cboParent.SelectedIndex)
        options.SelectionRenamingPrefix = txtPrefix.Text
        options.UseRoundaboutMode = chkRoundabout.Checked
        options.UseCompassNamingMode = chkCompass.Checked
        options.AddMovementsToTrafficStreams = chkMovements.Checked
        Return options
    End Function

    ''' <summary>
    ''' Options that fail their check show the reason and open no preview.
    ''' </summary>
    Private Sub PreviewClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Options are read fresh on each click, so changes made after an earlier preview take
        ' effect.
        Dim options As RenamingOptions = ReadOptions()
        Dim message As String = options.GetValidationMessage()
        ' An empty message means the options passed. Any other text is shown in a warning box
        ' titled with the action, and no namer or log event is created.
        If message <> String.Empty Then
            MsgBox(message, MsgBoxStyle.Exclamation, options.GetActionTitle())
            Exit Sub
        End If
        Dim transytFile As Global.TRANSYT.DataFileNS.DataFileTransyt = DirectCast(Me.dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)
        ' The namer keeps these options, and the same instance goes to the preview, so Apply uses
        ' exactly the options checked here.
        Dim namer As New Global.TRANSYT.Utilities.AutomaticNamer(transytFile, options)
        ' Naming already tags IDs that clash with a proposed name, so the undo point goes before it.
        AuditTrail.EventLogHelper.LogEvent(transytFile, Translator.Translate("Automatic network item naming"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        Dim items As App.Utilities.SortableBindingList(Of Global.TRANSYT.Utilities.RenamingItem) = namer.CreateRenamingList()
        ' LoadForm returns the preview window for this file, cast back to its own type so that
        ' ShowRenaming can fill it.
        Dim preview As frmAutomaticNamingPreview = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(transytFile, GetType(frmAutomaticNamingPreview), False, True, True), frmAutomaticNamingPreview)
        ' The action title from the options becomes the preview's title, replacing the one it set
        ' when it was built.
        preview.ShowRenaming(namer, items, options.GetActionTitle())
    End Sub

End Class
End Namespace
