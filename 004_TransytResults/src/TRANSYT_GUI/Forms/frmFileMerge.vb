' Builds the Merge Network window in one pass: every control is created, every container is
' suspended, each control's properties and grid cell are set, and the containers are resumed so
' that a single layout pass sizes the auto-sizing form to its contents. Each item type appears
' twice, once as a Copy checkbox in tlpCopy and once as a caption row with prefix and suffix boxes
' in tlpPrefixSuffix, and the two are tied only by their names and captions. Nothing here attaches
' an event handler or reads a value back. The method only sets initial state, which any code using
' these controls relies on.
Namespace TRANSYT_GUI.Forms
Partial Class frmFileMerge
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeDesignerComponents()
        ' Builds every control and its nesting. TableLayoutPanel1 stacks the intro text, the
        ' shared prefix and suffix header, the per-type prefix and suffix grid, and tlpMain with
        ' the copy options, position grid and buttons. The resource manager here is used only for
        ' cmdOK.Image.
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFileMerge))
        ' Every control is created with New before any property is set, because the property
        ' blocks below refer to other controls, such as tlpMain adding Panel2 and Panel2 adding
        ' cmdOK. Setting a property on a field whose New has not yet run raises a
        ' NullReferenceException, so a new control belongs in this list.
        Me.lblLocationRelativeToExistingNetwork = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkCopyRoutes = New System.Windows.Forms.CheckBox()
        Me.chkCopyLinks = New System.Windows.Forms.CheckBox()
        Me.chkCopyNodes = New System.Windows.Forms.CheckBox()
        Me.txtLinkSuffix = New System.Windows.Forms.TextBox()
        Me.txtControllerSuffix = New System.Windows.Forms.TextBox()
        Me.txtLinkPrefix = New System.Windows.Forms.TextBox()
        Me.txtControllerPrefix = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lnkCheckUniqueness = New System.Windows.Forms.LinkLabel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtRouteSuffix = New System.Windows.Forms.TextBox()
        Me.txtRoutePrefix = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtArmSuffix = New System.Windows.Forms.TextBox()
        Me.txtArmPrefix = New System.Windows.Forms.TextBox()
        Me.chkCopyArms = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtOdmatrixSuffix = New System.Windows.Forms.TextBox()
        Me.txtOdmatrixPrefix = New System.Windows.Forms.TextBox()
        Me.chkCopyOdmatrices = New System.Windows.Forms.CheckBox()
        Me.chkCopyTrafficnodes = New System.Windows.Forms.CheckBox()
        Me.chkCopyTjunctions = New System.Windows.Forms.CheckBox()
        Me.chkCopyRoundabouts = New System.Windows.Forms.CheckBox()
        Me.chkCopyWamatrices = New System.Windows.Forms.CheckBox()
        Me.tlpPrefixSuffix = New System.Windows.Forms.TableLayoutPanel()
        Me.txtCrossingPrefix = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtWamatrixSuffix = New System.Windows.Forms.TextBox()
        Me.lblWideAreaMatrices = New System.Windows.Forms.Label()
        Me.txtRoundaboutSuffix = New System.Windows.Forms.TextBox()
        Me.txtWamatrixPrefix = New System.Windows.Forms.TextBox()
        Me.txtTjunctionSuffix = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtTrafficnodeSuffix = New System.Windows.Forms.TextBox()
        Me.txtRoundaboutPrefix = New System.Windows.Forms.TextBox()
        Me.txtTjunctionPrefix = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtTrafficnodePrefix = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtCrossingSuffix = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtCrossroadPrefix = New System.Windows.Forms.TextBox()
        Me.txtCrossroadSuffix = New System.Windows.Forms.TextBox()
        Me.tlpCopy = New System.Windows.Forms.TableLayoutPanel()
        Me.chkCopyCrossroads = New System.Windows.Forms.CheckBox()
        Me.chkCopyCrossings = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.grpNetworkPosition = New System.Windows.Forms.GroupBox()
        ' MergePositionButtonGrid1 comes from the LaneSimulationUi library rather than
        ' System.Windows.Forms. This method only docks it, pads it and sets its four displacement
        ' properties.
        Me.MergePositionButtonGrid1 = New LaneSimulationUi.MergePositionButtonGrid()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tplCopyAndNetwork = New System.Windows.Forms.TableLayoutPanel()
        Me.grpControls = New System.Windows.Forms.GroupBox()
        Me.chkCopyAllTypes = New System.Windows.Forms.CheckBox()
        Me.chkSameForAllTypes = New System.Windows.Forms.CheckBox()
        Me.txtSuffixAll = New System.Windows.Forms.TextBox()
        Me.txtPrefixAll = New System.Windows.Forms.TextBox()
        Me.grpPrefixSuffixHeader = New System.Windows.Forms.GroupBox()
        Me.tlpPrefixSuffixHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.grpPrefix = New System.Windows.Forms.GroupBox()
        ' TableLayoutPanel1 is the root of the tree and the only control added directly to the
        ' form. Every other container sits somewhere beneath it.
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        ' Layout is suspended on every container before any property is set, so the many Size,
        ' Location and Controls.Add calls below do not each trigger a layout pass. Each container
        ' is resumed at the end of the method.
        Me.tlpPrefixSuffix.SuspendLayout()
        Me.tlpCopy.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.grpNetworkPosition.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.tplCopyAndNetwork.SuspendLayout()
        Me.grpControls.SuspendLayout()
        Me.grpPrefixSuffixHeader.SuspendLayout()
        Me.tlpPrefixSuffixHeader.SuspendLayout()
        Me.grpPrefix.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        ' The form itself is suspended last and resumed last, so its own auto-size pass at the
        ' very end measures TableLayoutPanel1 after all nested panels have been resumed.
        Me.SuspendLayout()
        '
        'lblLocationRelativeToExistingNetwork
        '
        Me.lblLocationRelativeToExistingNetwork.Dock = System.Windows.Forms.DockStyle.Top
        ' 8.25! is a Single literal giving the size in points, and CType(0, Byte) is the GDI
        ' character-set argument. The same Tahoma 8.25 font is written out on most controls
        ' instead of being inherited from the form.
        Me.lblLocationRelativeToExistingNetwork.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Docking to the top places the label at the top of the group's display area and stretches
        ' it to that width. The Location written here only records that result, so editing it
        ' alone moves nothing.
        Me.lblLocationRelativeToExistingNetwork.Location = New System.Drawing.Point(3, 17)
        Me.lblLocationRelativeToExistingNetwork.Name = "lblLocationRelativeToExistingNetwork"
        ' This label does not auto-size, so the 150 by 28 box wraps the caption onto a second line
        ' instead of widening the group.
        Me.lblLocationRelativeToExistingNetwork.Size = New System.Drawing.Size(150, 28)
        Me.lblLocationRelativeToExistingNetwork.TabIndex = 45
        Me.lblLocationRelativeToExistingNetwork.Text = "Location relative to existing network:"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(234, 3)
        ' The 3-pixel margin with the header column widths puts this caption at x=144 and Suffix
        ' at x=234, over the prefix and suffix boxes below.
        Me.Label4.Margin = New System.Windows.Forms.Padding(3)
        Me.Label4.Name = "Label4"
        ' Width 88 is the 94-pixel third header column less the 3-pixel margin on each side, and
        ' 14 is the height of one bold line of text.
        Me.Label4.Size = New System.Drawing.Size(88, 14)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "Suffix"
        ' MiddleCenter centres the caption across its column, so it sits over the middle of the
        ' text box in the row below.
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(144, 3)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        ' Width 84 is the 90-pixel second header column less the 3-pixel margin on each side,
        ' matching txtPrefixAll beneath it.
        Me.Label3.Size = New System.Drawing.Size(84, 14)
        Me.Label3.TabIndex = 43
        Me.Label3.Text = "Prefix"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Row 1 starts at y=0 because row 0 is empty. Row 2, where Links sits, therefore starts
        ' one 27-pixel row lower at y=27.
        Me.Label2.Location = New System.Drawing.Point(3, 27)
        Me.Label2.Name = "Label2"
        ' A Label's default margin is 3 pixels left and right and none top and bottom. So 127 plus
        ' 6 gives the 133-pixel label column, which is why the prefix boxes start at x=136, and
        ' the height of 27 fills the whole row.
        Me.Label2.Size = New System.Drawing.Size(127, 27)
        Me.Label2.TabIndex = 42
        Me.Label2.Text = "Links"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' Anchored to all four sides of its table cell, the label stretches over the whole cell.
        ' Its MiddleLeft text then lines up with the text boxes in the same row.
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(127, 27)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Controller Streams"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkCopyRoutes
        '
        Me.chkCopyRoutes.AutoSize = True
        ' Checked and CheckState are set together so both report Checked. Every copy checkbox
        ' starts ticked, as does chkCopyAllTypes.
        Me.chkCopyRoutes.Checked = True
        Me.chkCopyRoutes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyRoutes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y=49 is row 3 of tlpCopy. Row 0 is empty and rows 1 and 2 take 23 pixels each, so 3 + 2
        ' × 23 = 49.
        Me.chkCopyRoutes.Location = New System.Drawing.Point(3, 49)
        Me.chkCopyRoutes.Name = "chkCopyRoutes"
        ' With AutoSize the width follows the caption text, here 88 pixels. Editing Text therefore
        ' changes this width instead of wrapping the caption.
        Me.chkCopyRoutes.Size = New System.Drawing.Size(88, 17)
        Me.chkCopyRoutes.TabIndex = 31
        Me.chkCopyRoutes.Text = "Copy Routes"
        Me.chkCopyRoutes.UseVisualStyleBackColor = True
        '
        'chkCopyLinks
        '
        Me.chkCopyLinks.AutoSize = True
        Me.chkCopyLinks.Checked = True
        Me.chkCopyLinks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyLinks.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y=26 = 3 + 23, the second occupied checkbox row. Each later checkbox sits 23 pixels
        ' below the one in the row above it.
        Me.chkCopyLinks.Location = New System.Drawing.Point(3, 26)
        Me.chkCopyLinks.Name = "chkCopyLinks"
        Me.chkCopyLinks.Size = New System.Drawing.Size(77, 17)
        Me.chkCopyLinks.TabIndex = 30
        Me.chkCopyLinks.Text = "Copy Links"
        Me.chkCopyLinks.UseVisualStyleBackColor = True
        '
        'chkCopyNodes
        '
        Me.chkCopyNodes.AutoSize = True
        ' chkCopyNodes goes with Label1 and txtControllerPrefix/txtControllerSuffix; its caption
        ' reads Controller Streams.
        Me.chkCopyNodes.Checked = True
        Me.chkCopyNodes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyNodes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' chkCopyNodes sits in row 1 yet at y=3, just its top margin, because the empty row 0 has
        ' no height.
        Me.chkCopyNodes.Location = New System.Drawing.Point(3, 3)
        Me.chkCopyNodes.Name = "chkCopyNodes"
        Me.chkCopyNodes.Size = New System.Drawing.Size(143, 17)
        Me.chkCopyNodes.TabIndex = 29
        Me.chkCopyNodes.Text = "Copy Controller Streams"
        Me.chkCopyNodes.UseVisualStyleBackColor = True
        '
        'txtLinkSuffix
        '
        Me.txtLinkSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x=229 adds the 133-pixel label column, the 93-pixel prefix column (an 87-pixel box plus
        ' 3-pixel margins) and this box's own 3-pixel left margin. y=30 is row 2's start at 27
        ' plus the same margin.
        Me.txtLinkSuffix.Location = New System.Drawing.Point(229, 30)
        Me.txtLinkSuffix.Name = "txtLinkSuffix"
        ' A single-line TextBox takes its height from its font, so the 21 here follows Tahoma 8.25
        ' and changes with it. The grid's 27-pixel rows rest on this height.
        Me.txtLinkSuffix.Size = New System.Drawing.Size(87, 21)
        ' Tab order in the grid follows TabIndex: 25 controller prefix, 26 link prefix, 27
        ' controller suffix, then this box at 28. The first two rows are therefore visited down
        ' the prefix column before the suffix column, while later rows go prefix then suffix.
        Me.txtLinkSuffix.TabIndex = 28
        '
        'txtControllerSuffix
        '
        Me.txtControllerSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The controller boxes share row 1 with Label1 and sit at y=3, the top margin of the first
        ' occupied row.
        Me.txtControllerSuffix.Location = New System.Drawing.Point(229, 3)
        Me.txtControllerSuffix.Name = "txtControllerSuffix"
        Me.txtControllerSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtControllerSuffix.TabIndex = 27
        '
        'txtLinkPrefix
        '
        Me.txtLinkPrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLinkPrefix.Location = New System.Drawing.Point(136, 30)
        Me.txtLinkPrefix.Name = "txtLinkPrefix"
        Me.txtLinkPrefix.Size = New System.Drawing.Size(87, 21)
        Me.txtLinkPrefix.TabIndex = 26
        '
        'txtControllerPrefix
        '
        Me.txtControllerPrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' None of the per-type prefix or suffix boxes gets a MaxLength, an initial Text or any
        ' validation in this method, so each starts empty and accepts any text the user types.
        Me.txtControllerPrefix.Location = New System.Drawing.Point(136, 3)
        Me.txtControllerPrefix.Name = "txtControllerPrefix"
        Me.txtControllerPrefix.Size = New System.Drawing.Size(87, 21)
        Me.txtControllerPrefix.TabIndex = 25
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.ButtonFace
        ' cmdOK alone is given this bold font. cmdCancel sets no Font and takes the font of its
        ' parent.
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The image is read from the form's resource file under the key "cmdOK.Image", so that key
        ' must stay matched to an entry there. cmdCancel's image comes from GuiResources instead.
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        ' x=105 is the link's 99-pixel width plus a 6-pixel gap. cmdCancel follows at 105 + 85 + 3
        ' = 193 and ends at 278, the width of Panel2.
        Me.cmdOK.Location = New System.Drawing.Point(105, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(85, 40)
        ' Tab order inside Panel2 follows TabIndex, so Tab reaches Cancel (113) before Merge
        ' (114), and the link (115) comes last.
        Me.cmdOK.TabIndex = 114
        Me.cmdOK.Text = "Merge"
        ' ImageAboveText stacks the image over the caption inside the 40-pixel height. cmdCancel
        ' uses the same arrangement, so the two buttons match.
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.ButtonFace
        ' Clicking Cancel sets this DialogResult, which closes the form when it is shown modally.
        ' cmdOK is given no DialogResult in this method, so clicking Merge does not close the form
        ' by itself.
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' This image is a strongly typed resource property, so renaming or removing pic_redcross
        ' fails at compile time. A mismatch in cmdOK's string key only shows up at run time.
        Me.cmdCancel.Image = CType(GuiResources.UiResources.pic_redcross, System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(193, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(85, 40)
        Me.cmdCancel.TabIndex = 113
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lnkCheckUniqueness
        '
        Me.lnkCheckUniqueness.Dock = System.Windows.Forms.DockStyle.Left
        Me.lnkCheckUniqueness.Location = New System.Drawing.Point(0, 0)
        Me.lnkCheckUniqueness.Name = "lnkCheckUniqueness"
        Me.lnkCheckUniqueness.Size = New System.Drawing.Size(99, 43)
        Me.lnkCheckUniqueness.TabIndex = 115
        Me.lnkCheckUniqueness.TabStop = True
        Me.lnkCheckUniqueness.Text = "Click here to check the uniqueness of all IDs"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 6)
        ' The 6-pixel margin on all sides gives both the (6, 6) position and a 6-pixel gap below
        ' before the header group. TableLayoutPanel1 honours margins when it places a control in
        ' its cell.
        Me.Label6.Margin = New System.Windows.Forms.Padding(6)
        Me.Label6.Name = "Label6"
        ' A fixed 284 by 47 box without AutoSize wraps this text over several lines. Text that
        ' does not fit in that box is clipped.
        Me.Label6.Size = New System.Drawing.Size(284, 47)
        Me.Label6.TabIndex = 116
        ' The caption is split with & _ only to keep the source line short. The label receives one
        ' string and wraps it inside its fixed box.
        Me.Label6.Text = "Nodes and links in the new network will be renamed using the prefixes and suffixes" & _
    " entered below to ensure that all items have a unique ID."
        '
        'Label7
        '
        Me.Label7.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Each type label sits 27 pixels below the one before it: Routes in row 3 at 54, Traffic
        ' Streams at 81, Local Matrices at 108 and Wide-Area Matrices at 135.
        Me.Label7.Location = New System.Drawing.Point(3, 54)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(127, 27)
        Me.Label7.TabIndex = 119
        Me.Label7.Text = "Routes"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRouteSuffix
        '
        Me.txtRouteSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRouteSuffix.Location = New System.Drawing.Point(229, 57)
        Me.txtRouteSuffix.Name = "txtRouteSuffix"
        Me.txtRouteSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtRouteSuffix.TabIndex = 118
        '
        'txtRoutePrefix
        '
        Me.txtRoutePrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRoutePrefix.Location = New System.Drawing.Point(136, 57)
        Me.txtRoutePrefix.Name = "txtRoutePrefix"
        Me.txtRoutePrefix.Size = New System.Drawing.Size(87, 21)
        Me.txtRoutePrefix.TabIndex = 117
        '
        'Label8
        '
        Me.Label8.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(3, 81)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(127, 27)
        Me.Label8.TabIndex = 122
        Me.Label8.Text = "Traffic Streams"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtArmSuffix
        '
        Me.txtArmSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArmSuffix.Location = New System.Drawing.Point(229, 84)
        Me.txtArmSuffix.Name = "txtArmSuffix"
        Me.txtArmSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtArmSuffix.TabIndex = 121
        '
        'txtArmPrefix
        '
        Me.txtArmPrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArmPrefix.Location = New System.Drawing.Point(136, 84)
        Me.txtArmPrefix.Name = "txtArmPrefix"
        Me.txtArmPrefix.Size = New System.Drawing.Size(87, 21)
        Me.txtArmPrefix.TabIndex = 120
        '
        'chkCopyArms
        '
        Me.chkCopyArms.AutoSize = True
        ' chkCopyArms goes with Label8 and txtArmPrefix/txtArmSuffix; its caption reads Traffic
        ' Streams.
        Me.chkCopyArms.Checked = True
        Me.chkCopyArms.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyArms.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y=72 = 3 + 3 × 23, row 4 of tlpCopy. Local Matrices at 95 and Wide-Area Matrices at 118
        ' continue the 23-pixel steps.
        Me.chkCopyArms.Location = New System.Drawing.Point(3, 72)
        Me.chkCopyArms.Name = "chkCopyArms"
        Me.chkCopyArms.Size = New System.Drawing.Size(127, 17)
        Me.chkCopyArms.TabIndex = 123
        Me.chkCopyArms.Text = "Copy Traffic Streams"
        Me.chkCopyArms.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(3, 108)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(127, 27)
        Me.Label9.TabIndex = 126
        Me.Label9.Text = "Local Matrices"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOdmatrixSuffix
        '
        Me.txtOdmatrixSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOdmatrixSuffix.Location = New System.Drawing.Point(229, 111)
        Me.txtOdmatrixSuffix.Name = "txtOdmatrixSuffix"
        Me.txtOdmatrixSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtOdmatrixSuffix.TabIndex = 125
        '
        'txtOdmatrixPrefix
        '
        Me.txtOdmatrixPrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOdmatrixPrefix.Location = New System.Drawing.Point(136, 111)
        Me.txtOdmatrixPrefix.Name = "txtOdmatrixPrefix"
        Me.txtOdmatrixPrefix.Size = New System.Drawing.Size(87, 21)
        Me.txtOdmatrixPrefix.TabIndex = 124
        '
        'chkCopyOdmatrices
        '
        Me.chkCopyOdmatrices.AutoSize = True
        ' chkCopyOdmatrices goes with Label9 and txtOdmatrixPrefix/txtOdmatrixSuffix; its caption
        ' reads Local Matrices.
        Me.chkCopyOdmatrices.Checked = True
        Me.chkCopyOdmatrices.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyOdmatrices.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCopyOdmatrices.Location = New System.Drawing.Point(3, 95)
        Me.chkCopyOdmatrices.Name = "chkCopyOdmatrices"
        Me.chkCopyOdmatrices.Size = New System.Drawing.Size(121, 17)
        Me.chkCopyOdmatrices.TabIndex = 132
        Me.chkCopyOdmatrices.Text = "Copy Local Matrices"
        Me.chkCopyOdmatrices.UseVisualStyleBackColor = True
        '
        'chkCopyTrafficnodes
        '
        Me.chkCopyTrafficnodes.AutoSize = True
        Me.chkCopyTrafficnodes.Checked = True
        Me.chkCopyTrafficnodes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyTrafficnodes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Traffic Nodes, T-Junctions and Roundabouts are rows 7, 8 and 9 at y=141, 164 and 187.
        ' Crossroads and crossings follow in rows 10 and 11 at 210 and 233.
        Me.chkCopyTrafficnodes.Location = New System.Drawing.Point(3, 141)
        Me.chkCopyTrafficnodes.Name = "chkCopyTrafficnodes"
        Me.chkCopyTrafficnodes.Size = New System.Drawing.Size(118, 17)
        Me.chkCopyTrafficnodes.TabIndex = 133
        Me.chkCopyTrafficnodes.Text = "Copy Traffic Nodes"
        Me.chkCopyTrafficnodes.UseVisualStyleBackColor = True
        '
        'chkCopyTjunctions
        '
        Me.chkCopyTjunctions.AutoSize = True
        Me.chkCopyTjunctions.Checked = True
        Me.chkCopyTjunctions.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyTjunctions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCopyTjunctions.Location = New System.Drawing.Point(3, 164)
        Me.chkCopyTjunctions.Name = "chkCopyTjunctions"
        Me.chkCopyTjunctions.Size = New System.Drawing.Size(146, 17)
        Me.chkCopyTjunctions.TabIndex = 142
        Me.chkCopyTjunctions.Text = "Copy Priority T-Junctions"
        Me.chkCopyTjunctions.UseVisualStyleBackColor = True
        '
        'chkCopyRoundabouts
        '
        Me.chkCopyRoundabouts.AutoSize = True
        Me.chkCopyRoundabouts.Checked = True
        Me.chkCopyRoundabouts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyRoundabouts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCopyRoundabouts.Location = New System.Drawing.Point(3, 187)
        Me.chkCopyRoundabouts.Name = "chkCopyRoundabouts"
        ' The widest copy caption, at 155 pixels, still fits the 164-pixel tlpCopy column after
        ' its 3-pixel left margin, since 3 + 155 = 158. The next widest is Pedestrian Crossings at
        ' 154.
        Me.chkCopyRoundabouts.Size = New System.Drawing.Size(155, 17)
        Me.chkCopyRoundabouts.TabIndex = 143
        Me.chkCopyRoundabouts.Text = "Copy Priority Roundabouts"
        Me.chkCopyRoundabouts.UseVisualStyleBackColor = True
        '
        'chkCopyWamatrices
        '
        Me.chkCopyWamatrices.AutoSize = True
        Me.chkCopyWamatrices.Checked = True
        Me.chkCopyWamatrices.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyWamatrices.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCopyWamatrices.Location = New System.Drawing.Point(3, 118)
        Me.chkCopyWamatrices.Name = "chkCopyWamatrices"
        Me.chkCopyWamatrices.Size = New System.Drawing.Size(148, 17)
        ' Within tlpCopy, Tab follows TabIndex, not rows: Nodes 29, Links 30, Routes 31, Arms 123,
        ' Local Matrices 132, Traffic Nodes 133, T-Junctions 142, Roundabouts 143, Crossroads 144,
        ' this checkbox 147, then Crossings 148. Wide-Area Matrices, shown in row 6, is therefore
        ' reached after Crossroads.
        Me.chkCopyWamatrices.TabIndex = 147
        Me.chkCopyWamatrices.Text = "Copy Wide-Area Matrices"
        Me.chkCopyWamatrices.UseVisualStyleBackColor = True
        '
        'tlpPrefixSuffix
        '
        Me.tlpPrefixSuffix.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ' The three default column styles size to content. Column 0 holds the type labels, column
        ' 1 the prefix boxes and column 2 the suffix boxes, matching the captions in
        ' tlpPrefixSuffixHeader.
        Me.tlpPrefixSuffix.ColumnCount = 3
        Me.tlpPrefixSuffix.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPrefixSuffix.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPrefixSuffix.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        ' Controls.Add takes the column first, then the row, so txtCrossingPrefix goes to column 1
        ' of row 12, the bottom row. Call order does not choose the cell, so a row can be moved by
        ' editing these two numbers alone.
        Me.tlpPrefixSuffix.Controls.Add(Me.txtCrossingPrefix, 1, 12)
        Me.tlpPrefixSuffix.Controls.Add(Me.Label5, 0, 12)
        Me.tlpPrefixSuffix.Controls.Add(Me.Label2, 0, 2)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtWamatrixSuffix, 2, 6)
        Me.tlpPrefixSuffix.Controls.Add(Me.lblWideAreaMatrices, 0, 6)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtRoundaboutSuffix, 2, 9)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtWamatrixPrefix, 1, 6)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtTjunctionSuffix, 2, 8)
        Me.tlpPrefixSuffix.Controls.Add(Me.Label7, 0, 3)
        Me.tlpPrefixSuffix.Controls.Add(Me.Label12, 0, 9)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtTrafficnodeSuffix, 2, 7)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtRoundaboutPrefix, 1, 9)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtTjunctionPrefix, 1, 8)
        Me.tlpPrefixSuffix.Controls.Add(Me.Label8, 0, 4)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtOdmatrixSuffix, 2, 5)
        Me.tlpPrefixSuffix.Controls.Add(Me.Label9, 0, 5)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtOdmatrixPrefix, 1, 5)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtArmSuffix, 2, 4)
        Me.tlpPrefixSuffix.Controls.Add(Me.Label10, 0, 7)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtRouteSuffix, 2, 3)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtArmPrefix, 1, 4)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtRoutePrefix, 1, 3)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtTrafficnodePrefix, 1, 7)
        Me.tlpPrefixSuffix.Controls.Add(Me.Label11, 0, 8)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtLinkPrefix, 1, 2)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtControllerPrefix, 1, 1)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtControllerSuffix, 2, 1)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtLinkSuffix, 2, 2)
        Me.tlpPrefixSuffix.Controls.Add(Me.Label1, 0, 1)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtCrossingSuffix, 2, 12)
        ' Priority Crossroads is in row 11 here and Pedestrian Crossings in row 12, while tlpCopy
        ' puts their checkboxes in rows 10 and 11. The two grids pair their entries by caption,
        ' not by row number.
        Me.tlpPrefixSuffix.Controls.Add(Me.Label13, 0, 11)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtCrossroadPrefix, 1, 11)
        Me.tlpPrefixSuffix.Controls.Add(Me.txtCrossroadSuffix, 2, 11)
        ' tlpPrefixSuffix is neither docked nor auto-sized, so this (9, 20) position just below
        ' grpPrefix's caption and its 319 by 302 size stay exactly as written.
        Me.tlpPrefixSuffix.Location = New System.Drawing.Point(9, 20)
        Me.tlpPrefixSuffix.Name = "tlpPrefixSuffix"
        ' RowCount 13 gives rows 0 to 12 and matches the thirteen RowStyle entries. A RowStyle
        ' built with no arguments uses the AutoSize type, so every row takes the height of its
        ' tallest control.
        Me.tlpPrefixSuffix.RowCount = 13
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPrefixSuffix.RowStyles.Add(New System.Windows.Forms.RowStyle())
        ' Height 302 is ten 27-pixel rows plus 32 for row 12, where Label5 is taller. Each
        ' 27-pixel row is a 21-pixel text box plus 3-pixel margins, and these are rows 1 to 9 and
        ' row 11. Rows 0 and 10 hold no control and take no height, so Priority Roundabouts at
        ' y=216 is followed directly by Priority Crossroads at y=243.
        Me.tlpPrefixSuffix.Size = New System.Drawing.Size(319, 302)
        Me.tlpPrefixSuffix.TabIndex = 148
        '
        'txtCrossingPrefix
        '
        Me.txtCrossingPrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Row 12 starts at 10 × 27 = 270, so the box sits at y=273 after its 3-pixel margin. Its
        ' x=136 is the same prefix-column start as every other prefix box.
        Me.txtCrossingPrefix.Location = New System.Drawing.Point(136, 273)
        Me.txtCrossingPrefix.Name = "txtCrossingPrefix"
        Me.txtCrossingPrefix.Size = New System.Drawing.Size(87, 21)
        ' txtCrossingSuffix has TabIndex 148, so Tab reaches the suffix of this row before its
        ' prefix.
        Me.txtCrossingPrefix.TabIndex = 149
        '
        'Label5
        '
        Me.Label5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 270)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(127, 32)
        Me.Label5.TabIndex = 147
        Me.Label5.Text = "Pedestrian Crossings"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtWamatrixSuffix
        '
        Me.txtWamatrixSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWamatrixSuffix.Location = New System.Drawing.Point(229, 138)
        Me.txtWamatrixSuffix.Name = "txtWamatrixSuffix"
        Me.txtWamatrixSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtWamatrixSuffix.TabIndex = 145
        '
        'lblWideAreaMatrices
        '
        Me.lblWideAreaMatrices.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWideAreaMatrices.AutoSize = True
        Me.lblWideAreaMatrices.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWideAreaMatrices.Location = New System.Drawing.Point(3, 135)
        Me.lblWideAreaMatrices.Name = "lblWideAreaMatrices"
        Me.lblWideAreaMatrices.Size = New System.Drawing.Size(127, 27)
        Me.lblWideAreaMatrices.TabIndex = 146
        Me.lblWideAreaMatrices.Text = "Wide-Area Matrices"
        Me.lblWideAreaMatrices.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRoundaboutSuffix
        '
        Me.txtRoundaboutSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRoundaboutSuffix.Location = New System.Drawing.Point(229, 219)
        Me.txtRoundaboutSuffix.Name = "txtRoundaboutSuffix"
        Me.txtRoundaboutSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtRoundaboutSuffix.TabIndex = 140
        '
        'txtWamatrixPrefix
        '
        Me.txtWamatrixPrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWamatrixPrefix.Location = New System.Drawing.Point(136, 138)
        Me.txtWamatrixPrefix.Name = "txtWamatrixPrefix"
        Me.txtWamatrixPrefix.Size = New System.Drawing.Size(87, 21)
        ' The wide-area boxes, at 144 and 145, come after the roundabout boxes at 139 and 140. Tab
        ' therefore visits row 6 after row 9.
        Me.txtWamatrixPrefix.TabIndex = 144
        '
        'txtTjunctionSuffix
        '
        Me.txtTjunctionSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTjunctionSuffix.Location = New System.Drawing.Point(229, 192)
        Me.txtTjunctionSuffix.Name = "txtTjunctionSuffix"
        Me.txtTjunctionSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtTjunctionSuffix.TabIndex = 137
        '
        'Label12
        '
        Me.Label12.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(3, 216)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(127, 27)
        Me.Label12.TabIndex = 141
        Me.Label12.Text = "Priority Roundabouts"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTrafficnodeSuffix
        '
        Me.txtTrafficnodeSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTrafficnodeSuffix.Location = New System.Drawing.Point(229, 165)
        Me.txtTrafficnodeSuffix.Name = "txtTrafficnodeSuffix"
        Me.txtTrafficnodeSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtTrafficnodeSuffix.TabIndex = 128
        '
        'txtRoundaboutPrefix
        '
        Me.txtRoundaboutPrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRoundaboutPrefix.Location = New System.Drawing.Point(136, 219)
        Me.txtRoundaboutPrefix.Name = "txtRoundaboutPrefix"
        Me.txtRoundaboutPrefix.Size = New System.Drawing.Size(87, 21)
        Me.txtRoundaboutPrefix.TabIndex = 139
        '
        'txtTjunctionPrefix
        '
        Me.txtTjunctionPrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTjunctionPrefix.Location = New System.Drawing.Point(136, 192)
        Me.txtTjunctionPrefix.Name = "txtTjunctionPrefix"
        Me.txtTjunctionPrefix.Size = New System.Drawing.Size(87, 21)
        Me.txtTjunctionPrefix.TabIndex = 136
        '
        'Label10
        '
        Me.Label10.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(3, 162)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(127, 27)
        Me.Label10.TabIndex = 129
        Me.Label10.Text = "Traffic Nodes"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTrafficnodePrefix
        '
        Me.txtTrafficnodePrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTrafficnodePrefix.Location = New System.Drawing.Point(136, 165)
        Me.txtTrafficnodePrefix.Name = "txtTrafficnodePrefix"
        Me.txtTrafficnodePrefix.Size = New System.Drawing.Size(87, 21)
        Me.txtTrafficnodePrefix.TabIndex = 127
        '
        'Label11
        '
        Me.Label11.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(3, 189)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(127, 27)
        Me.Label11.TabIndex = 138
        Me.Label11.Text = "Priority T-Junctions"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCrossingSuffix
        '
        Me.txtCrossingSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCrossingSuffix.Location = New System.Drawing.Point(229, 273)
        Me.txtCrossingSuffix.Name = "txtCrossingSuffix"
        Me.txtCrossingSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtCrossingSuffix.TabIndex = 148
        '
        'Label13
        '
        Me.Label13.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(3, 243)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(127, 27)
        Me.Label13.TabIndex = 150
        Me.Label13.Text = "Priority Crossroads"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCrossroadPrefix
        '
        Me.txtCrossroadPrefix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCrossroadPrefix.Location = New System.Drawing.Point(136, 246)
        Me.txtCrossroadPrefix.Name = "txtCrossroadPrefix"
        Me.txtCrossroadPrefix.Size = New System.Drawing.Size(87, 21)
        Me.txtCrossroadPrefix.TabIndex = 151
        '
        'txtCrossroadSuffix
        '
        Me.txtCrossroadSuffix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCrossroadSuffix.Location = New System.Drawing.Point(229, 246)
        Me.txtCrossroadSuffix.Name = "txtCrossroadSuffix"
        Me.txtCrossroadSuffix.Size = New System.Drawing.Size(87, 21)
        Me.txtCrossroadSuffix.TabIndex = 152
        '
        'tlpCopy
        '
        Me.tlpCopy.AutoSize = True
        ' With AutoSize and GrowAndShrink the panel's height is the sum of its occupied rows.
        ' Adding a checkbox row therefore makes it taller, and through the auto-sizing
        ' tplCopyAndNetwork, tlpMain and TableLayoutPanel1 it also makes the window taller.
        Me.tlpCopy.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpCopy.ColumnCount = 1
        ' The single 100-percent column stretches to the panel's width, which docking in its cell
        ' sets to 164 pixels.
        Me.tlpCopy.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCopy.Controls.Add(Me.chkCopyCrossroads, 0, 10)
        Me.tlpCopy.Controls.Add(Me.chkCopyCrossings, 0, 11)
        Me.tlpCopy.Controls.Add(Me.chkCopyNodes, 0, 1)
        Me.tlpCopy.Controls.Add(Me.chkCopyRoundabouts, 0, 9)
        Me.tlpCopy.Controls.Add(Me.chkCopyWamatrices, 0, 6)
        Me.tlpCopy.Controls.Add(Me.chkCopyTjunctions, 0, 8)
        Me.tlpCopy.Controls.Add(Me.chkCopyLinks, 0, 2)
        Me.tlpCopy.Controls.Add(Me.chkCopyTrafficnodes, 0, 7)
        Me.tlpCopy.Controls.Add(Me.chkCopyRoutes, 0, 3)
        Me.tlpCopy.Controls.Add(Me.chkCopyArms, 0, 4)
        Me.tlpCopy.Controls.Add(Me.chkCopyOdmatrices, 0, 5)
        Me.tlpCopy.Dock = System.Windows.Forms.DockStyle.Top
        ' (3, 3) is this panel's margin inside cell (0, 0) of tplCopyAndNetwork, where it is
        ' docked to the top.
        Me.tlpCopy.Location = New System.Drawing.Point(3, 3)
        Me.tlpCopy.Name = "tlpCopy"
        ' RowCount 12 gives rows 0 to 11: one for each of the eleven checkboxes, plus the empty
        ' row 0.
        Me.tlpCopy.RowCount = 12
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCopy.RowStyles.Add(New System.Windows.Forms.RowStyle())
        ' Height 253 is 11 checkbox rows of 23 pixels each: a 17-pixel box plus a 3-pixel margin
        ' above and below. Row 0 holds no control, so its autosize row collapses to zero height.
        Me.tlpCopy.Size = New System.Drawing.Size(164, 253)
        Me.tlpCopy.TabIndex = 149
        '
        'chkCopyCrossroads
        '
        Me.chkCopyCrossroads.AutoSize = True
        Me.chkCopyCrossroads.Checked = True
        Me.chkCopyCrossroads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyCrossroads.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCopyCrossroads.Location = New System.Drawing.Point(3, 210)
        Me.chkCopyCrossroads.Name = "chkCopyCrossroads"
        Me.chkCopyCrossroads.Size = New System.Drawing.Size(145, 17)
        Me.chkCopyCrossroads.TabIndex = 144
        Me.chkCopyCrossroads.Text = "Copy Priority Crossroads"
        Me.chkCopyCrossroads.UseVisualStyleBackColor = True
        '
        'chkCopyCrossings
        '
        Me.chkCopyCrossings.AutoSize = True
        Me.chkCopyCrossings.Checked = True
        Me.chkCopyCrossings.CheckState = System.Windows.Forms.CheckState.Checked
        ' No Font is set here, so this checkbox inherits its parent's font rather than the
        ' explicit Tahoma 8.25 used by the other copy checkboxes.
        Me.chkCopyCrossings.Location = New System.Drawing.Point(3, 233)
        Me.chkCopyCrossings.Name = "chkCopyCrossings"
        Me.chkCopyCrossings.Size = New System.Drawing.Size(154, 17)
        Me.chkCopyCrossings.TabIndex = 148
        Me.chkCopyCrossings.Text = "Copy Pedestrian Crossings"
        Me.chkCopyCrossings.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.cmdCancel)
        Me.Panel2.Controls.Add(Me.cmdOK)
        Me.Panel2.Controls.Add(Me.lnkCheckUniqueness)
        ' y=321 is the row below tplCopyAndNetwork: 53 + 259 = 312, plus that panel's 3-pixel
        ' bottom margin and Panel2's 6-pixel top margin. tlpMain's height of 370 is 321 + 43 + 6.
        Me.Panel2.Location = New System.Drawing.Point(6, 321)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(6)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(278, 43)
        Me.Panel2.TabIndex = 152
        '
        'grpNetworkPosition
        '
        Me.grpNetworkPosition.AutoSize = True
        ' Docking is applied in reverse z-order, and the control added first sits on top of the
        ' z-order. So the label, added second, is docked first and takes the top strip, and the
        ' grid docks beneath it at y=45. Swapping these two Add calls puts the grid above the
        ' label.
        Me.grpNetworkPosition.Controls.Add(Me.MergePositionButtonGrid1)
        Me.grpNetworkPosition.Controls.Add(Me.lblLocationRelativeToExistingNetwork)
        Me.grpNetworkPosition.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpNetworkPosition.Location = New System.Drawing.Point(173, 3)
        Me.grpNetworkPosition.Name = "grpNetworkPosition"
        ' Height 123 comes from the docked children: the label spans 17 to 45, the grid 45 to 120,
        ' and 3 pixels of group padding finish it. Width 156 is the 150-pixel children plus 3
        ' pixels of padding on each side.
        Me.grpNetworkPosition.Size = New System.Drawing.Size(156, 123)
        Me.grpNetworkPosition.TabIndex = 156
        Me.grpNetworkPosition.TabStop = False
        '
        'MergePositionButtonGrid1
        '
        Me.MergePositionButtonGrid1.Dock = System.Windows.Forms.DockStyle.Top
        ' The grid starts with all four displacements at 0.
        Me.MergePositionButtonGrid1.DownDisplacement = 0
        Me.MergePositionButtonGrid1.LeftDisplacement = 0
        Me.MergePositionButtonGrid1.Location = New System.Drawing.Point(3, 45)
        Me.MergePositionButtonGrid1.Margin = New System.Windows.Forms.Padding(12)
        Me.MergePositionButtonGrid1.Name = "MergePositionButtonGrid1"
        Me.MergePositionButtonGrid1.Padding = New System.Windows.Forms.Padding(12)
        Me.MergePositionButtonGrid1.RightDisplacement = 0
        Me.MergePositionButtonGrid1.Size = New System.Drawing.Size(150, 75)
        Me.MergePositionButtonGrid1.TabIndex = 46
        Me.MergePositionButtonGrid1.UpDisplacement = 0
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tplCopyAndNetwork, 0, 1)
        Me.tlpMain.Controls.Add(Me.Panel2, 0, 2)
        Me.tlpMain.Controls.Add(Me.grpControls, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpMain.Location = New System.Drawing.Point(3, 462)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 3
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        ' 338 is TableLayoutPanel1's 344-pixel column less the 3-pixel margin on each side, the
        ' same width that grpPrefix and grpPrefixSuffixHeader receive.
        Me.tlpMain.Size = New System.Drawing.Size(338, 370)
        Me.tlpMain.TabIndex = 157
        '
        'tplCopyAndNetwork
        '
        Me.tplCopyAndNetwork.AutoSize = True
        Me.tplCopyAndNetwork.ColumnCount = 2
        ' The two percentages add up to 100 and split the 332-pixel width roughly 171 to 161. The
        ' copy checkboxes take the left share and grpNetworkPosition the right.
        Me.tplCopyAndNetwork.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.50602!))
        Me.tplCopyAndNetwork.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.49398!))
        Me.tplCopyAndNetwork.Controls.Add(Me.grpNetworkPosition, 1, 0)
        Me.tplCopyAndNetwork.Controls.Add(Me.tlpCopy, 0, 0)
        Me.tplCopyAndNetwork.Dock = System.Windows.Forms.DockStyle.Top
        ' y=53 follows grpControls: 3 + 44 + 3 for its position, height and bottom margin, plus 3
        ' for this panel's own top margin.
        Me.tplCopyAndNetwork.Location = New System.Drawing.Point(3, 53)
        Me.tplCopyAndNetwork.Name = "tplCopyAndNetwork"
        Me.tplCopyAndNetwork.RowCount = 1
        Me.tplCopyAndNetwork.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tplCopyAndNetwork.Size = New System.Drawing.Size(332, 259)
        Me.tplCopyAndNetwork.TabIndex = 156
        '
        'grpControls
        '
        Me.grpControls.Controls.Add(Me.chkCopyAllTypes)
        Me.grpControls.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpControls.Location = New System.Drawing.Point(3, 3)
        Me.grpControls.Name = "grpControls"
        Me.grpControls.Size = New System.Drawing.Size(332, 44)
        Me.grpControls.TabIndex = 155
        Me.grpControls.TabStop = False
        '
        'chkCopyAllTypes
        '
        Me.chkCopyAllTypes.AutoSize = True
        ' Starts checked, in agreement with the individual copy checkboxes, which all start
        ' checked too.
        Me.chkCopyAllTypes.Checked = True
        Me.chkCopyAllTypes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCopyAllTypes.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkCopyAllTypes.Location = New System.Drawing.Point(3, 17)
        Me.chkCopyAllTypes.Name = "chkCopyAllTypes"
        ' Width 326 is grpControls' 332 less the group's 3-pixel padding on each side. Docking
        ' sets this width, so AutoSize does not shrink the box to its caption.
        Me.chkCopyAllTypes.Size = New System.Drawing.Size(326, 17)
        Me.chkCopyAllTypes.TabIndex = 131
        Me.chkCopyAllTypes.Text = "Copy All Items"
        Me.chkCopyAllTypes.UseVisualStyleBackColor = True
        '
        'chkSameForAllTypes
        '
        Me.chkSameForAllTypes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSameForAllTypes.AutoSize = True
        Me.chkSameForAllTypes.Checked = True
        Me.chkSameForAllTypes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSameForAllTypes.Location = New System.Drawing.Point(3, 23)
        Me.chkSameForAllTypes.Name = "chkSameForAllTypes"
        ' Height 23 comes from the header's last row. The two 20-pixel absolute rows take 40 of
        ' the table's 49 pixels, the spare 9 go to the last row, making it 29, and 29 less the
        ' 3-pixel margins above and below is 23.
        Me.chkSameForAllTypes.Size = New System.Drawing.Size(135, 23)
        Me.chkSameForAllTypes.TabIndex = 130
        Me.chkSameForAllTypes.Text = "Same for all"
        Me.chkSameForAllTypes.UseVisualStyleBackColor = True
        '
        'txtSuffixAll
        '
        Me.txtSuffixAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x=234 is 141 + 90 + 3 and y=23 is the 20-pixel first row plus a 3-pixel margin, which
        ' puts this box under the Suffix caption. txtPrefixAll at x=144 lines up under Prefix in
        ' the same way.
        Me.txtSuffixAll.Location = New System.Drawing.Point(234, 23)
        Me.txtSuffixAll.Name = "txtSuffixAll"
        ' Both shared boxes, this one and txtPrefixAll, start read-only, so the user cannot type
        ' into them until ReadOnly is cleared.
        Me.txtSuffixAll.ReadOnly = True
        Me.txtSuffixAll.Size = New System.Drawing.Size(87, 21)
        Me.txtSuffixAll.TabIndex = 135
        '
        'txtPrefixAll
        '
        Me.txtPrefixAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrefixAll.Location = New System.Drawing.Point(144, 23)
        Me.txtPrefixAll.Name = "txtPrefixAll"
        Me.txtPrefixAll.ReadOnly = True
        ' Width 84 fills the 90-pixel second column inside its 3-pixel margins. txtSuffixAll's 87
        ' leaves one pixel spare in the 94-pixel third column.
        Me.txtPrefixAll.Size = New System.Drawing.Size(84, 21)
        Me.txtPrefixAll.TabIndex = 134
        '
        'grpPrefixSuffixHeader
        '
        Me.grpPrefixSuffixHeader.Controls.Add(Me.tlpPrefixSuffixHeader)
        Me.grpPrefixSuffixHeader.Dock = System.Windows.Forms.DockStyle.Top
        ' y=62 is Label6's 6 + 47 plus its 6-pixel bottom margin, giving 59, plus this group's own
        ' 3-pixel top margin.
        Me.grpPrefixSuffixHeader.Location = New System.Drawing.Point(3, 62)
        Me.grpPrefixSuffixHeader.Name = "grpPrefixSuffixHeader"
        ' The 338-pixel width comes from top docking in the 344-pixel column. The fixed height of
        ' 69 is the 17-pixel caption offset plus the 49-pixel header table plus 3.
        Me.grpPrefixSuffixHeader.Size = New System.Drawing.Size(338, 69)
        Me.grpPrefixSuffixHeader.TabIndex = 159
        Me.grpPrefixSuffixHeader.TabStop = False
        '
        'tlpPrefixSuffixHeader
        '
        Me.tlpPrefixSuffixHeader.ColumnCount = 3
        ' These fixed widths, 141 + 90 + 94 = 325, match the header's width and place the Prefix
        ' and Suffix captions over the text-box columns of tlpPrefixSuffix. That grid sizes its
        ' columns to content, so widening its labels or boxes moves its columns out of line with
        ' this header.
        Me.tlpPrefixSuffixHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 141.0!))
        Me.tlpPrefixSuffixHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tlpPrefixSuffixHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 94.0!))
        Me.tlpPrefixSuffixHeader.Controls.Add(Me.txtSuffixAll, 2, 1)
        Me.tlpPrefixSuffixHeader.Controls.Add(Me.txtPrefixAll, 1, 1)
        Me.tlpPrefixSuffixHeader.Controls.Add(Me.Label3, 1, 0)
        Me.tlpPrefixSuffixHeader.Controls.Add(Me.Label4, 2, 0)
        Me.tlpPrefixSuffixHeader.Controls.Add(Me.chkSameForAllTypes, 0, 1)
        ' Because it is not docked, the header table keeps this position under the group caption
        ' and its fixed 325 by 49 size, whatever the width of the group.
        Me.tlpPrefixSuffixHeader.Location = New System.Drawing.Point(3, 17)
        Me.tlpPrefixSuffixHeader.Name = "tlpPrefixSuffixHeader"
        Me.tlpPrefixSuffixHeader.RowCount = 2
        ' Both rows are a fixed 20 pixels, with the captions in row 0 and the shared boxes in row
        ' 1. The table's spare height ends up in row 1, as worked out at chkSameForAllTypes.
        Me.tlpPrefixSuffixHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpPrefixSuffixHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpPrefixSuffixHeader.Size = New System.Drawing.Size(325, 49)
        Me.tlpPrefixSuffixHeader.TabIndex = 0
        '
        'grpPrefix
        '
        Me.grpPrefix.Controls.Add(Me.tlpPrefixSuffix)
        Me.grpPrefix.Dock = System.Windows.Forms.DockStyle.Top
        ' y=137 is 62 + 69 for the header group plus a 3-pixel margin below it and another above
        ' this group. Likewise 137 + 319 + 3 + 3 gives tlpMain's 462.
        Me.grpPrefix.Location = New System.Drawing.Point(3, 137)
        Me.grpPrefix.Name = "grpPrefix"
        ' grpPrefix and tlpPrefixSuffix both have fixed heights here, so adding a row to the grid
        ' also needs both heights raised for the extra row to fit.
        Me.grpPrefix.Size = New System.Drawing.Size(338, 319)
        Me.grpPrefix.TabIndex = 158
        Me.grpPrefix.TabStop = False
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Each control's row comes from the cell given in its Add call, not from the order of the
        ' calls. tlpMain is added third but sits in row 3, below grpPrefix in row 2, which is why
        ' its Location is y=462.
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.grpPrefixSuffixHeader, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.tlpMain, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.grpPrefix, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(344, 834)
        Me.TableLayoutPanel1.TabIndex = 159
        '
        'frmFileMerge
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        ' With AutoSize and GrowAndShrink the form takes its size from its contents and the user
        ' cannot drag it to another size. Adding rows to TableLayoutPanel1 therefore makes the
        ' window taller.
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ' ClientSize is set to the same 344 by 834 as TableLayoutPanel1, so the form starts at its
        ' content size before the auto-size pass runs.
        Me.ClientSize = New System.Drawing.Size(344, 834)
        ' Without a control box there is no title-bar close button, so cmdCancel is the only
        ' button on the form that dismisses it.
        Me.ControlBox = False
        ' The root panel is added only after all nested panels are filled, so this one call brings
        ' the whole tree into the form.
        Me.Controls.Add(Me.TableLayoutPanel1)
        ' FixedToolWindow draws a small caption and no sizing border. With ControlBox off, the
        ' caption shows only the Merge Network text.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        ' MinimumSize applies to the outer window size, so auto-sizing never shrinks the window
        ' below 350 by 350, even if the contents become smaller.
        Me.MinimumSize = New System.Drawing.Size(350, 350)
        Me.Name = "frmFileMerge"
        ' With ShowInTaskbar off, the window has no taskbar entry and is reached only through the
        ' window that opened it.
        Me.ShowInTaskbar = False
        ' CenterParent places the form over its parent or owner when one is known at the time it
        ' is shown.
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Merge Network"
        ' ResumeLayout(False) resumes without laying out immediately. The PerformLayout call that
        ' follows on each auto-sizing panel then does one pass with all children already in place.
        Me.tlpPrefixSuffix.ResumeLayout(False)
        Me.tlpPrefixSuffix.PerformLayout()
        Me.tlpCopy.ResumeLayout(False)
        Me.tlpCopy.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.grpNetworkPosition.ResumeLayout(False)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tplCopyAndNetwork.ResumeLayout(False)
        Me.tplCopyAndNetwork.PerformLayout()
        Me.grpControls.ResumeLayout(False)
        Me.grpControls.PerformLayout()
        Me.grpPrefixSuffixHeader.ResumeLayout(False)
        Me.tlpPrefixSuffixHeader.ResumeLayout(False)
        Me.tlpPrefixSuffixHeader.PerformLayout()
        Me.grpPrefix.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        ' This last PerformLayout is the form's own auto-size pass. It measures TableLayoutPanel1
        ' and sets the window size, so the ClientSize given above can change here.
        Me.PerformLayout()

    End Sub
End Class
End Namespace
