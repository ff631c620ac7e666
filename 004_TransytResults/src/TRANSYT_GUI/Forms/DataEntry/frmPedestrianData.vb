' Builds the pedestrian crossing screen as one tree of controls. A split container holds the
' crossing list above a padlock on the left, and on the right an eight-page tab control that a
' full-size message label can cover. Each data field on the pages carries a Tag path that begins
' LIST:LINK/, grouped into crossing, per-side input, signals and per-side results pages.
' Connectors and conflicts get grids with add and delete buttons instead. The form's refresh and
' handler methods bind the grids, fill the list and swap the tabs for the label; this method only
' sets sizes, placement, fonts and Tags.
Namespace TRANSYT_GUI.Forms.DataEntry
    Partial Friend Class frmPedestrianData
        Inherits TRANSYT_GUI.Forms.frmCommonTemplate

        ''' <summary>
        ''' Builds the whole control tree for the screen in four phases: create every control,
        ''' suspend layout on every container, set properties and attach children, then resume
        ''' layout from the outside in. Any control or container added later has to join each phase.
        ''' Otherwise it is laid out while the tree is half built, or it stays suspended.
        ''' DebuggerStepThrough makes Step Into pass over this method in the debugger.
        ''' </summary>
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeControls()
            ' The container is created here even though nothing in this method adds a component to
            ' it. Code that later registers components for disposal expects it to exist.
            Me._components = New System.ComponentModel.Container()
            ' The resource lookup is keyed on the full type name, TRANSYT_GUI.Forms.DataEntry.frmPedestrianData. Renaming
            ' the class or its namespace changes which embedded resources it finds. Only
            ' padlockCrossing's background image is read through it.
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPedestrianData))
            ' Creation order here has no effect on the screen. Stacking order comes from the
            ' Controls.Add calls further down, and a control's table cell comes from the column
            ' and row arguments given to Add, so these lines can be reordered freely.
            Me.tabControlMain = New FrameworkGui.Controls.HideableTabControl()
            ' Index 0 of the tab control, because it is added first. The handlers for its buttons
            ' add and delete network-wide connectors and need no selected crossing, unlike the
            ' Conflicts page.
            Me.tabConnectors = New System.Windows.Forms.TabPage()
            ' Each page gets one TableLayoutPanel docked Fill, so the page's size drives every
            ' cell. The Conflicts page is the one exception: it has an extra Panel between the
            ' page and its table.
            Me.tblConnectors = New System.Windows.Forms.TableLayoutPanel()
            ' btnAddConnector.Click is handled by AddConnector. That handler creates a node under
            ' the network's PedestrianCrossingConnectors collection, whichever crossing is shown.
            Me.btnAddConnector = New System.Windows.Forms.Button()
            ' btnDelConnector.Click is handled by DeleteConnector. That handler removes the data
            ' file's current connector, which need not be the row highlighted in this grid.
            Me.btnDelConnector = New System.Windows.Forms.Button()
            ' The constructor binds this grid to its own FilteredGridItems, sets ManualSelection
            ' and loads the default connector columns from the connector schema. ShowCrossing then
            ' points its item list at every connector in the network and refreshes it.
            Me.dgvConnectors = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
            ' tabGeneral is the page the constructor selects once setup ends. SelectPedestrianItem
            ' also falls back to it for any item that is not signals, a conflict, a connector or
            ' something under a Side.
            Me.tabGeneral = New System.Windows.Forms.TabPage()
            Me.tblGeneral = New System.Windows.Forms.TableLayoutPanel()
            ' GroupBox1 and GroupBox5 share the Crossing page. GroupBox5 sits on the left in
            ' column 0 and GroupBox1 on the right in column 1, so their numbers do not follow
            ' screen order.
            Me.GroupBox1 = New System.Windows.Forms.GroupBox()
            Me.tblLinkGeneral2 = New System.Windows.Forms.TableLayoutPanel()
            ' Despite the chk prefix and the Link wording, this field edits the crossing value
            ' named by its Tag below, AllowWalkOnRed. Go by the Tag, not the control name, on this
            ' screen.
            Me.chkLinkHasRestrictedFlow = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
            Me.XmlTextbox8 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox26 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.txtLinkCellSaturationFlow = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.txtLinkSaturationFlow = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox3 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox4 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            ' The Crossing page's only dropdown. It is created between two text fields but placed
            ' in row 3, between Length in row 2 and CruiseSpeed in row 5.
            Me.DataEditorDropdown2 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
            Me.GroupBox5 = New System.Windows.Forms.GroupBox()
            ' tblLinkGeneral and tblLinkGeneral2 are the two inner tables of the Crossing page.
            ' The first holds four fields in GroupBox5, the second eight fields in GroupBox1.
            Me.tblLinkGeneral = New System.Windows.Forms.TableLayoutPanel()
            Me.XmlTextbox29 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            ' ID, Name, Description and TrafficNode are the four fields of GroupBox5, in rows 0 to
            ' 3 of tblLinkGeneral.
            Me.txtLinkId = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.txtLinkName = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.txtLinkDescription = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            ' tabSide1 and tabSide2 hold the per-side inputs. SelectPedestrianItem opens one of
            ' them for an item that has a Side ancestor but no SideResults ancestor.
            Me.tabSide1 = New System.Windows.Forms.TabPage()
            Me.tblSide1 = New System.Windows.Forms.TableLayoutPanel()
            Me.GroupBox2 = New System.Windows.Forms.GroupBox()
            ' TableLayoutPanel1 holds side 1's General group. Its side 2 copy is
            ' TableLayoutPanel3, with the same fields under Side[ID='2'].
            Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
            ' Spelled XmlTextBox95 with a capital B, unlike the other text fields. Visual Basic
            ' treats the two spellings as one identifier, but a case-sensitive text search for
            ' XmlTextbox skips this field.
            Me.XmlTextBox95 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlDropdown1 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
            Me.XmlDropdown3 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
            Me.XmlDropdown4 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
            Me.XmlTextbox9 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox10 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox11 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.GroupBox9 = New System.Windows.Forms.GroupBox()
            ' tblSide1Modelling and TableLayoutPanel4 are the two Modelling tables, for side 1 and
            ' side 2. They are built row for row alike.
            Me.tblSide1Modelling = New System.Windows.Forms.TableLayoutPanel()
            Me.XmlTextbox14 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox12 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlCheckbox2 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
            Me.XmlTextbox13 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlCheckbox5 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
            Me.XmlTextbox5 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox6 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlCheckbox6 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
            Me.XmlTextbox7 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            ' Side 2 mirrors side 1 control for control. It differs in where the 8 px top gap is
            ' set and in the row order of three General fields, as noted where each is set.
            Me.tabSide2 = New System.Windows.Forms.TabPage()
            Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
            Me.GroupBox6 = New System.Windows.Forms.GroupBox()
            Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
            Me.XmlTextbox25 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlDropdown2 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
            Me.XmlDropdown5 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
            Me.XmlDropdown6 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
            Me.XmlTextbox40 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox41 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox42 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.GroupBox7 = New System.Windows.Forms.GroupBox()
            Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
            Me.XmlTextbox43 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox44 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlCheckbox3 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
            Me.XmlTextbox45 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlCheckbox4 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
            Me.XmlTextbox46 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox47 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlCheckbox7 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
            Me.XmlTextbox48 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            ' SelectPedestrianItem brings this page forward when the item is a
            ' PedestrianCrossingSignals.
            Me.tabSignals = New System.Windows.Forms.TabPage()
            Me.tblSignals = New System.Windows.Forms.TableLayoutPanel()
            Me.GroupBox8 = New System.Windows.Forms.GroupBox()
            Me.tblGeneralSignals = New System.Windows.Forms.TableLayoutPanel()
            ' chkLinkPhase2 keeps a checkbox-style name but is created as an XML text field. The
            ' checkbox on this page is XmlCheckbox1.
            Me.chkLinkPhase2 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            ' Clicking this button runs OpenControllerStream. That handler either shows a
            ' missing-stream message or makes the stream the active node and then opens the
            ' controller stream form.
            Me.btnViewControllerStream = New System.Windows.Forms.Button()
            Me.XmlTextbox1 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlCheckbox1 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
            Me.XmlTextbox2 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            ' lblNotSignalled and lblNotGiveWay2 are full-page labels. Each shares a parent with a
            ' grid or field table that fills the same area.
            Me.lblNotSignalled = New System.Windows.Forms.Label()
            ' SelectPedestrianItem brings this page forward for a PedestrianCrossingConflicts or a
            ' ConflictsConflict item.
            Me.tabConflicts = New System.Windows.Forms.TabPage()
            ' The Conflicts page has an extra Panel between the page and its table. The conflicts
            ' table and lblNotGiveWay2 are its two children and both fill it.
            Me.Panel5 = New System.Windows.Forms.Panel()
            Me.tblConflicts = New System.Windows.Forms.TableLayoutPanel()
            ' btnAddConflict.Click runs EditConflicts. That handler adds a conflict under the
            ' selection only when the current selection's node is a PedestrianCrossing.
            Me.btnAddConflict = New System.Windows.Forms.Button()
            ' btnDelConflict.Click runs DeleteSelectedConflict. That handler deletes the data
            ' file's current conflict only when that conflict's grandparent is the crossing this
            ' form shows.
            Me.btnDelConflict = New System.Windows.Forms.Button()
            ' ShowCrossing rebuilds this grid's default conflict columns each time it runs and
            ' limits the items to the shown crossing's Conflicts list. No layout is given to it in
            ' the constructor.
            Me.dgvConflicts = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
            Me.lblNotGiveWay2 = New System.Windows.Forms.Label()
            ' tabResults1 and tabResults2 are chosen by SelectPedestrianItem for an item under a
            ' SideResults. The choice depends on whether that Side is the first entry in its
            ' parent's Sides list.
            Me.tabResults1 = New System.Windows.Forms.TabPage()
            Me.tblSide1Results = New System.Windows.Forms.TableLayoutPanel()
            ' Despite the 2 in its name, grpSide1Results2 is the right-hand results group, in
            ' column 1; grpSide1Results1 is the left, in column 0.
            Me.grpSide1Results2 = New System.Windows.Forms.GroupBox()
            Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
            Me.XmlTextbox15 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox17 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox18 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox19 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.grpSide1Results1 = New System.Windows.Forms.GroupBox()
            Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
            Me.XmlTextbox20 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox21 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox22 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox23 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox24 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            ' TableLayoutPanel8 holds side 1's five result links. tblSide2ResultsLinks is its side
            ' 2 copy.
            Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
            ' LinkClicked for each side 1 link is handled by a method that reads Sides(0). The
            ' method activates the matching result node for the current time segment, then opens
            ' it in the default editor.
            Me.lnkSide1FlowsAndSignals = New System.Windows.Forms.LinkLabel()
            Me.lnkSide1StopsAndDelays = New System.Windows.Forms.LinkLabel()
            Me.lnkSide1Advanced = New System.Windows.Forms.LinkLabel()
            Me.lnkSide1JourneyTimes = New System.Windows.Forms.LinkLabel()
            Me.lnkSide1QueuesAndBlocking = New System.Windows.Forms.LinkLabel()
            Me.tabResults2 = New System.Windows.Forms.TabPage()
            Me.tblSide2Results = New System.Windows.Forms.TableLayoutPanel()
            Me.grpSide2Results2 = New System.Windows.Forms.GroupBox()
            Me.tblSide2Results2 = New System.Windows.Forms.TableLayoutPanel()
            Me.XmlTextbox16 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox30 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox31 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox32 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.grpSide2Results1 = New System.Windows.Forms.GroupBox()
            Me.tblSide2Results1 = New System.Windows.Forms.TableLayoutPanel()
            Me.XmlTextbox33 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox35 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox37 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox38 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.XmlTextbox39 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
            Me.tblSide2ResultsLinks = New System.Windows.Forms.TableLayoutPanel()
            ' The side 2 links have their own handlers. These read Sides(1), the crossing's second
            ' side, and otherwise act like the side 1 handlers.
            Me.lnkSide2FlowsAndSignals = New System.Windows.Forms.LinkLabel()
            Me.lnkSide2StopsAndDelays = New System.Windows.Forms.LinkLabel()
            Me.lnkSide2Advanced = New System.Windows.Forms.LinkLabel()
            Me.lnkSide2JourneyTimes = New System.Windows.Forms.LinkLabel()
            Me.lnkSide2QueuesAndBlocking = New System.Windows.Forms.LinkLabel()
            ' Label14 is given no Text anywhere in this method, and the size set below is 0 by 13.
            Me.Label14 = New System.Windows.Forms.Label()
            ' Besides Label14, SplitContainer1 is the one control this method adds to the form
            ' itself; every other control created here sits beneath it.
            Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
            ' lstCrossings is an XNodeList. The constructor hands it the data file, and
            ' OnRefreshData fills it with the network's crossings, each labelled by its report
            ' section's Subheading through GetCrossingLabel.
            Me.lstCrossings = New FrameworkGui.Controls.XNodeList()
            ' padlockCrossing's StateChanged event runs RefreshCrossings. Its Locked value drives
            ' the list's Enabled state, the window title in ShowCrossing and the PadLocked
            ' property.
            Me.padlockCrossing = New PadlockControls.PadlockControl()
            ' lblNoLinks is shown, and tabControlMain hidden, by ShowNoCrossingState. ShowCrossing
            ' reverses both.
            Me.lblNoLinks = New System.Windows.Forms.Label()
            ' Every container that gets children below is suspended before any property is set.
            ' Docking, anchoring and table placement are then worked out once, at the end, rather
            ' than after each assignment. Each SuspendLayout here has a matching ResumeLayout
            ' further down. A container left without one keeps deferring its layout.
            Me.tabControlMain.SuspendLayout()
            ' A TabPage is a container of its own. Each page is therefore suspended separately
            ' from the tab control that holds it.
            Me.tabConnectors.SuspendLayout()
            Me.tblConnectors.SuspendLayout()
            Me.tabGeneral.SuspendLayout()
            Me.tblGeneral.SuspendLayout()
            ' Group boxes are suspended along with their tables. Each holds a docked table that
            ' would otherwise be laid out again after every property set on it.
            Me.GroupBox1.SuspendLayout()
            Me.tblLinkGeneral2.SuspendLayout()
            Me.GroupBox5.SuspendLayout()
            Me.tblLinkGeneral.SuspendLayout()
            Me.tabSide1.SuspendLayout()
            Me.tblSide1.SuspendLayout()
            Me.GroupBox2.SuspendLayout()
            Me.TableLayoutPanel1.SuspendLayout()
            Me.GroupBox9.SuspendLayout()
            Me.tblSide1Modelling.SuspendLayout()
            Me.tabSide2.SuspendLayout()
            Me.TableLayoutPanel2.SuspendLayout()
            Me.GroupBox6.SuspendLayout()
            Me.TableLayoutPanel3.SuspendLayout()
            Me.GroupBox7.SuspendLayout()
            Me.TableLayoutPanel4.SuspendLayout()
            Me.tabSignals.SuspendLayout()
            Me.tblSignals.SuspendLayout()
            Me.GroupBox8.SuspendLayout()
            Me.tblGeneralSignals.SuspendLayout()
            Me.tabConflicts.SuspendLayout()
            Me.Panel5.SuspendLayout()
            Me.tblConflicts.SuspendLayout()
            Me.tabResults1.SuspendLayout()
            Me.tblSide1Results.SuspendLayout()
            Me.grpSide1Results2.SuspendLayout()
            Me.TableLayoutPanel6.SuspendLayout()
            Me.grpSide1Results1.SuspendLayout()
            Me.TableLayoutPanel7.SuspendLayout()
            ' TableLayoutPanel8 holds only link labels, but setting its column styles, cells and
            ' span would each start a layout pass if it were not suspended.
            Me.TableLayoutPanel8.SuspendLayout()
            Me.tabResults2.SuspendLayout()
            Me.tblSide2Results.SuspendLayout()
            Me.grpSide2Results2.SuspendLayout()
            Me.tblSide2Results2.SuspendLayout()
            Me.grpSide2Results1.SuspendLayout()
            Me.tblSide2Results1.SuspendLayout()
            Me.tblSide2ResultsLinks.SuspendLayout()
            ' BeginInit lets SplitContainer1 take Size and SplitterDistance in any order and check
            ' them together at EndInit. Without it, a SplitterDistance larger than the current
            ' default size would be rejected as soon as it is set.
            CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
            ' The two SplitterPanels are containers in their own right. They take their own
            ' SuspendLayout and ResumeLayout, apart from SplitContainer1's.
            Me.SplitContainer1.Panel1.SuspendLayout()
            Me.SplitContainer1.Panel2.SuspendLayout()
            Me.SplitContainer1.SuspendLayout()
            ' The form itself is suspended last. Its own layout then waits until every child
            ' container is configured.
            Me.SuspendLayout()
            '
            'fraTips
            '
            Me.fraTips.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            ' fraTips is used here but never created in this method. It must already exist and
            ' already be in Me.Controls before this runs. Otherwise these assignments throw
            ' NullReferenceException, and SetChildIndex at the end throws ArgumentException.
            ' Anchored Bottom, Left and Right with no Top, it keeps its 53 px height and stays 6
            ' px above the bottom edge: 359 - (300 + 53) = 6.
            Me.fraTips.Location = New System.Drawing.Point(6, 300)
            ' 714 px wide from x 6, fraTips ends at 720, so its right edge meets the right edge of
            ' the 720 px client area with no gap.
            Me.fraTips.Size = New System.Drawing.Size(714, 53)
            '
            'tabControlMain
            '
            Me.tabControlMain.Controls.Add(Me.tabConnectors)
            ' The order of these Add calls is the order the tabs appear, left to right. The
            ' TabIndex values set on the pages below do not change it. Reordering tabs means
            ' reordering these lines.
            Me.tabControlMain.Controls.Add(Me.tabGeneral)
            ' tabGeneral, added second, is index 1. The form's constructor sets it as SelectedTab
            ' after this method returns, replacing the index 0 selection made below.
            Me.tabControlMain.Controls.Add(Me.tabSide1)
            ' tabSide1 and tabSide2 sit next to each other as indexes 2 and 3. The results pages
            ' for the same two sides come last, as 6 and 7.
            Me.tabControlMain.Controls.Add(Me.tabSide2)
            Me.tabControlMain.Controls.Add(Me.tabSignals)
            ' tabConflicts is index 5, directly after Signals at 4.
            Me.tabControlMain.Controls.Add(Me.tabConflicts)
            Me.tabControlMain.Controls.Add(Me.tabResults1)
            ' A page inserted anywhere but the end shifts every later index, including the 0 that
            ' SelectedIndex is set to below.
            Me.tabControlMain.Controls.Add(Me.tabResults2)
            ' Docked Fill in Panel2, the tab control resizes with the splitter and with the form.
            ' The Size set below holds only until the first layout pass.
            Me.tabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
            ' This bold font is ambient. Every page, panel and field below that sets no Font of
            ' its own draws bold, which is why several children set a Regular font explicitly.
            Me.tabControlMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' Location has no effect while Dock is Fill; layout puts the control at the panel's
            ' origin anyway.
            Me.tabControlMain.Location = New System.Drawing.Point(0, 0)
            ' Docking inside a SplitterPanel ignores Margin, so this 10 px left margin does not
            ' move the control. Its Location stays (0, 0).
            Me.tabControlMain.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
            ' With eight tabs, Multiline wraps the headers onto extra rows instead of scrolling
            ' them. Each extra row takes height from the page area below.
            Me.tabControlMain.Multiline = True
            Me.tabControlMain.Name = "tabControlMain"
            ' TabControl.Padding is a Point: 6 px of horizontal and vertical space around each
            ' header's text. Wider headers fill the 645 px header strip sooner, so Multiline wraps
            ' to a second row earlier.
            Me.tabControlMain.Padding = New System.Drawing.Point(6, 6)
            ' Index 0 is tabConnectors, because of the Add order above. That page is the one shown
            ' when the form opens.
            Me.tabControlMain.SelectedIndex = 0
            ' This size follows from SplitContainer1. Its width is 710 - 61 (SplitterDistance) - 4
            ' (splitter bar) = 645, and its height is the full 285 of the panel.
            Me.tabControlMain.Size = New System.Drawing.Size(645, 285)
            Me.tabControlMain.TabIndex = 30
            '
            'tabConnectors
            '
            Me.tabConnectors.Controls.Add(Me.tblConnectors)
            ' The page area is the control minus the header strip and border: 645 - 8 = 637 wide
            ' and 285 - 28 - 4 = 253 high, with one header row at this font and padding. If the
            ' headers wrap to a second row, the pages start lower and get shorter. All eight pages
            ' share these numbers.
            Me.tabConnectors.Location = New System.Drawing.Point(4, 28)
            Me.tabConnectors.Name = "tabConnectors"
            ' The tab control sets each page's bounds to its own display area at layout. Editing
            ' one page's Location or Size here has no lasting effect.
            Me.tabConnectors.Size = New System.Drawing.Size(637, 253)
            Me.tabConnectors.TabIndex = 16
            ' The constructor passes the form to Translator.TranslateFormAndComponents after this
            ' method returns. The header text shown at run time can therefore differ from this
            ' string.
            Me.tabConnectors.Text = "All Connectors"
            ' With visual styles on, the page paints the themed tab background instead of its
            ' BackColor. The other pages set the same.
            Me.tabConnectors.UseVisualStyleBackColor = True
            '
            'tblConnectors
            '
            Me.tblConnectors.ColumnCount = 3
            ' Only the 637 - 237 = 400 px left over by the fixed third column is split by percent.
            ' 46.25% of 400 is 185 and 53.75% is 215, so column 1 starts at x = 185.
            Me.tblConnectors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.25!))
            Me.tblConnectors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 53.75!))
            ' The button row puts nothing in this fixed 237 px column. It keeps both buttons
            ' inside the left 400 px however wide the page grows.
            Me.tblConnectors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 237.0!))
            Me.tblConnectors.Controls.Add(Me.btnAddConnector, 0, 1)
            Me.tblConnectors.Controls.Add(Me.btnDelConnector, 1, 1)
            Me.tblConnectors.Controls.Add(Me.dgvConnectors, 0, 0)
            ' tblConnectors fills its page. Growing the form widens the two percent columns and
            ' the grid, while the 237 px column keeps its width.
            Me.tblConnectors.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tblConnectors.Location = New System.Drawing.Point(0, 0)
            Me.tblConnectors.Name = "tblConnectors"
            ' Two rows: row 0 holds the grid, spanning all three columns, and row 1 holds the two
            ' buttons.
            Me.tblConnectors.RowCount = 2
            ' The grid row takes all height not used by the fixed 34 px button row: 253 - 34 = 219
            ' px at the default size.
            Me.tblConnectors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tblConnectors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
            ' Matches the page, 637 by 253. Because the table docks Fill, this size is worked out
            ' again at layout.
            Me.tblConnectors.Size = New System.Drawing.Size(637, 253)
            Me.tblConnectors.TabIndex = 64
            '
            'btnAddConnector
            '
            Me.btnAddConnector.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnAddConnector.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' The image comes from the shared UiResources class, not from this form's resources.
            ' No key for it is needed in the form's own resource file.
            Me.btnAddConnector.Image = GuiResources.UiResources.AddTableHS
            ' MiddleLeft image and MiddleRight text put icon and caption at opposite ends of the
            ' button face. Both are drawn over the same face, so a caption too long for it runs
            ' under the icon.
            Me.btnAddConnector.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            ' y = 222 is the 219 px grid row plus the button's 3 px top margin. Anchored Bottom
            ' and Left, the button stays pinned to the lower-left of its cell as the row height
            ' changes.
            Me.btnAddConnector.Location = New System.Drawing.Point(3, 222)
            Me.btnAddConnector.Name = "btnAddConnector"
            ' 28 px tall in the 34 px row. 222 + 28 = 250, which leaves a 3 px bottom margin up to
            ' the table's 253 px edge.
            Me.btnAddConnector.Size = New System.Drawing.Size(134, 28)
            ' TabIndex 74 and 75 put the buttons after the grid's 65 within tblConnectors. Tab
            ' therefore moves from grid to add button to delete button.
            Me.btnAddConnector.TabIndex = 74
            Me.btnAddConnector.Text = "Add New Connector"
            Me.btnAddConnector.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            Me.btnAddConnector.UseVisualStyleBackColor = True
            '
            'btnDelConnector
            '
            Me.btnDelConnector.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnDelConnector.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnDelConnector.Image = GuiResources.UiResources.AddTableHS
            Me.btnDelConnector.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            ' x = 188 is column 1's start, 185 from the percent split above, plus the 3 px left
            ' margin. Changing either percentage moves this button.
            Me.btnDelConnector.Location = New System.Drawing.Point(188, 222)
            Me.btnDelConnector.Name = "btnDelConnector"
            ' 164 px wide from x 188, the button ends at 352. That is inside column 1's span of
            ' 185 to 400, so it never reaches the fixed 237 px column.
            Me.btnDelConnector.Size = New System.Drawing.Size(164, 28)
            Me.btnDelConnector.TabIndex = 75
            Me.btnDelConnector.Text = "Delete Selected Connector"
            Me.btnDelConnector.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            Me.btnDelConnector.UseVisualStyleBackColor = True
            '
            'dgvConnectors
            '
            Me.dgvConnectors.AllowProgramUpdates = True
            Me.dgvConnectors.AllowShowTotalRow = True
            ' The grid spans all three columns, so it alone fills the top row. The two buttons
            ' share the bottom row.
            Me.tblConnectors.SetColumnSpan(Me.dgvConnectors, 3)
            Me.dgvConnectors.DisplayBreadcrumb = True
            Me.dgvConnectors.DisplayBreadcrumbDepth = 0
            ' Docked Fill in a cell that spans all three columns, the grid takes the whole of row
            ' 0 less its 3 px margins.
            Me.dgvConnectors.Dock = System.Windows.Forms.DockStyle.Fill
            Me.dgvConnectors.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dgvConnectors.IncludeTotalsInCopyPaste = True
            ' (3, 3) is the cell origin plus the default 3 px margin on the top and left.
            Me.dgvConnectors.Location = New System.Drawing.Point(3, 3)
            Me.dgvConnectors.Name = "dgvConnectors"
            ' 631 x 213 is the 637 x 219 cell less 3 px of margin on every side. The size is
            ' worked out again at layout because the grid is docked to Fill.
            Me.dgvConnectors.Size = New System.Drawing.Size(631, 213)
            Me.dgvConnectors.TabIndex = 65
            Me.dgvConnectors.TableMode = False
            '
            'tabGeneral
            '
            Me.tabGeneral.Controls.Add(Me.tblGeneral)
            Me.tabGeneral.Location = New System.Drawing.Point(4, 28)
            Me.tabGeneral.Name = "tabGeneral"
            Me.tabGeneral.Size = New System.Drawing.Size(637, 253)
            Me.tabGeneral.TabIndex = 8
            ' This page is titled Crossing but named tabGeneral. The constructor's SelectedTab and
            ' SelectPedestrianItem's fallback both refer to it by that name.
            Me.tabGeneral.Text = "Crossing"
            Me.tabGeneral.UseVisualStyleBackColor = True
            '
            'tblGeneral
            '
            Me.tblGeneral.ColumnCount = 3
            ' The first two columns are fixed: 293 px for GroupBox5 and 317 px for GroupBox1. The
            ' percent column only soaks up any extra width, so widening the form does not widen
            ' either group.
            Me.tblGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 293.0!))
            Me.tblGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 317.0!))
            ' With Percent 100, the last column absorbs whatever width is left: 637 - 293 - 317 =
            ' 27 px at the default size.
            Me.tblGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' GroupBox1 goes in column 1 and GroupBox5 in column 0. The left group on screen is
            ' the one added second.
            Me.tblGeneral.Controls.Add(Me.GroupBox1, 1, 0)
            Me.tblGeneral.Controls.Add(Me.GroupBox5, 0, 0)
            ' tblGeneral fills tabGeneral. Its Percent third column and Percent last row take any
            ' growth, so the two groups keep their size.
            Me.tblGeneral.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tblGeneral.Location = New System.Drawing.Point(0, 0)
            ' Docked to Fill inside a TabPage, this margin has no effect; Location stays (0, 0).
            ' The 8 px top padding is what pushes both group boxes down: 8 + 3 px group margin = y
            ' 11.
            Me.tblGeneral.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.tblGeneral.Name = "tblGeneral"
            Me.tblGeneral.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
            ' Three rows, with both groups in row 0. Rows 1 and 2 hold nothing; row 1 collapses
            ' and row 2's Percent style takes the height left below the groups.
            Me.tblGeneral.RowCount = 3
            Me.tblGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tblGeneral.Size = New System.Drawing.Size(637, 253)
            Me.tblGeneral.TabIndex = 103
            '
            'GroupBox1
            '
            Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            ' GroupBox1's only child is tblLinkGeneral2, docked Fill inside it.
            Me.GroupBox1.Controls.Add(Me.tblLinkGeneral2)
            ' Dock Top in a table cell stretches the group across its column less its margins.
            ' Only the height is the group's own.
            Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
            ' GroupBox1 sets bold Tahoma itself, the same font it would inherit from
            ' tabControlMain. Its fields that set no Font draw bold from it.
            Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' x = 303 is the 293 px first column plus the 10 px left margin. y = 11 is the 8 px
            ' table padding plus the 3 px top margin.
            Me.GroupBox1.Location = New System.Drawing.Point(303, 11)
            Me.GroupBox1.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
            Me.GroupBox1.Name = "GroupBox1"
            ' 6 px top padding, 3 more than the group box default. The inner table therefore
            ' starts at y 20 below the caption, where the results groups that keep the default
            ' start theirs at 17.
            Me.GroupBox1.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
            ' 304 = 317 - 10 - 3, the column width less the left and right margins. 214 = 20 + 191
            ' + 3, the inner table's top, its height and the bottom padding.
            Me.GroupBox1.Size = New System.Drawing.Size(304, 214)
            ' TabIndex 101 places this group after GroupBox5 at 100. Tab visits the left group
            ' first, even though this group was added to tblGeneral first.
            Me.GroupBox1.TabIndex = 101
            ' A group box takes no focus itself, so with TabStop False the Tab key passes straight
            ' into its fields.
            Me.GroupBox1.TabStop = False
            '
            'tblLinkGeneral2
            '
            Me.tblLinkGeneral2.AutoSize = True
            ' One column with one field per row. All eight fields are 298 px wide, the full width
            ' of the column.
            Me.tblLinkGeneral2.ColumnCount = 1
            ' The single Percent column takes the table's whole 298 px width.
            Me.tblLinkGeneral2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' The row given to Controls.Add, not the order of these calls, decides where each
            ' field sits. Rows 1 and 4 receive nothing. As AutoSize rows with no content they
            ' collapse to zero height and leave no gap.
            Me.tblLinkGeneral2.Controls.Add(Me.chkLinkHasRestrictedFlow, 0, 0)
            Me.tblLinkGeneral2.Controls.Add(Me.XmlTextbox8, 0, 6)
            Me.tblLinkGeneral2.Controls.Add(Me.XmlTextbox26, 0, 9)
            Me.tblLinkGeneral2.Controls.Add(Me.txtLinkCellSaturationFlow, 0, 8)
            Me.tblLinkGeneral2.Controls.Add(Me.txtLinkSaturationFlow, 0, 7)
            Me.tblLinkGeneral2.Controls.Add(Me.XmlTextbox3, 0, 2)
            Me.tblLinkGeneral2.Controls.Add(Me.XmlTextbox4, 0, 5)
            Me.tblLinkGeneral2.Controls.Add(Me.DataEditorDropdown2, 0, 3)
            ' Dock Fill makes the table fill GroupBox1's display area: 304 - 3 - 3 = 298 wide,
            ' starting below the caption.
            Me.tblLinkGeneral2.Dock = System.Windows.Forms.DockStyle.Fill
            ' y 20 is where the group's display area starts, below its caption and its 6 px top
            ' padding.
            Me.tblLinkGeneral2.Location = New System.Drawing.Point(3, 20)
            Me.tblLinkGeneral2.Name = "tblLinkGeneral2"
            ' RowCount is 10, rows 0 to 9, but eleven RowStyles are added below. Only the first
            ' ten apply to existing rows. Row 9 is the one given a fixed 20 px style.
            Me.tblLinkGeneral2.RowCount = 10
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            ' 298 wide, matching the eight fields in the table.
            Me.tblLinkGeneral2.Size = New System.Drawing.Size(298, 191)
            Me.tblLinkGeneral2.TabIndex = 82
            '
            'chkLinkHasRestrictedFlow
            '
            Me.chkLinkHasRestrictedFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            ' Transparent BackColor lets the page background show behind the field, as with the
            ' other XML fields on this screen.
            Me.chkLinkHasRestrictedFlow.BackColor = System.Drawing.Color.Transparent
            Me.chkLinkHasRestrictedFlow.ControlBackColor = System.Drawing.Color.Transparent
            Me.chkLinkHasRestrictedFlow.ControlFontBold = False
            Me.chkLinkHasRestrictedFlow.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.chkLinkHasRestrictedFlow.ControlForeColor = System.Drawing.Color.Black
            Me.chkLinkHasRestrictedFlow.DesignLabelText = "[Allow walk on red]"
            ' Regular Tahoma here. The other seven fields of this table set no Font and draw in
            ' the bold Tahoma that GroupBox1 sets.
            Me.chkLinkHasRestrictedFlow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.chkLinkHasRestrictedFlow.ForceVisible = False
            ' LabelWidth 200 on all eight fields of tblLinkGeneral2, while GroupBox5's four fields
            ' use 120.
            Me.chkLinkHasRestrictedFlow.LabelWidth = 200
            ' At (0, 0) with height 23, this field makes row 0 exactly 23 px. That is why the next
            ' visible field, in row 2, starts at y = 23.
            Me.chkLinkHasRestrictedFlow.Location = New System.Drawing.Point(0, 0)
            ' Zero margin lets the fields stack with no gap. That is why each row's y is the plain
            ' sum of the heights above it.
            Me.chkLinkHasRestrictedFlow.Margin = New System.Windows.Forms.Padding(0)
            Me.chkLinkHasRestrictedFlow.Name = "chkLinkHasRestrictedFlow"
            Me.chkLinkHasRestrictedFlow.ShowUnits = True
            ' 298 by 23, one px shorter than the 24 px text fields below it in the same table.
            Me.chkLinkHasRestrictedFlow.Size = New System.Drawing.Size(298, 23)
            ' TabIndex 0 makes this checkbox first in the table's keyboard order.
            Me.chkLinkHasRestrictedFlow.TabIndex = 0
            ' Every Tag on this screen starts with LIST:LINK/ and differs only in the path after
            ' it. That path is the only link between a field and the value it edits. The control
            ' name plays no part, so search by Tag to find the field for a value.
            Me.chkLinkHasRestrictedFlow.Tag = "LIST:LINK/AllowWalkOnRed"
            '
            'XmlTextbox8
            '
            Me.XmlTextbox8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox8.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox8.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox8.ControlFontBold = False
            Me.XmlTextbox8.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox8.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox8.DesignLabelText = "[Cruise time]"
            Me.XmlTextbox8.ForceVisible = False
            Me.XmlTextbox8.LabelWidth = 200
            ' Row 6 starts at 97. The rows above add 23 (row 0) + 0 (row 1) + 24 (row 2) + 26 (row
            ' 3, a dropdown) + 0 (row 4) + 24 (row 5) = 97.
            Me.XmlTextbox8.Location = New System.Drawing.Point(0, 97)
            Me.XmlTextbox8.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox8.Name = "XmlTextbox8"
            Me.XmlTextbox8.ShowUnits = True
            ' 24 px tall, the height of the XML text fields on this screen. Row 6 ends at 97 + 24
            ' = 121, where row 7 starts.
            Me.XmlTextbox8.Size = New System.Drawing.Size(298, 24)
            ' This field and XmlTextbox26 both have TabIndex 4. Windows Forms breaks a tie by
            ' position in the parent's Controls collection. Keyboard order here runs by TabIndex,
            ' not by row: the checkbox (row 0), then rows 7 and 8, then row 2, rows 6 and 9, row
            ' 5, and row 3 last.
            Me.XmlTextbox8.TabIndex = 4
            ' CruiseTime in row 6 sits directly below CruiseSpeed in row 5.
            Me.XmlTextbox8.Tag = "LIST:LINK/CruiseTime"
            '
            'XmlTextbox26
            '
            Me.XmlTextbox26.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox26.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox26.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox26.ControlFontBold = False
            Me.XmlTextbox26.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox26.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox26.DesignLabelText = "VehicleBunchingScalingFactor"
            Me.XmlTextbox26.ForceVisible = False
            Me.XmlTextbox26.LabelWidth = 200
            ' 169 = 145 + 24: row 9 starts where CrossingWidth in row 8 ends.
            Me.XmlTextbox26.Location = New System.Drawing.Point(0, 169)
            Me.XmlTextbox26.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox26.Name = "XmlTextbox26"
            Me.XmlTextbox26.ShowUnits = True
            Me.XmlTextbox26.Size = New System.Drawing.Size(298, 24)
            Me.XmlTextbox26.TabIndex = 4
            ' Row 9 is the fixed 20 px row, while this field asks for 24 px. The row style decides
            ' the height it gets.
            Me.XmlTextbox26.Tag = "LIST:LINK/VehicleBunchingScalingFactor"
            '
            'txtLinkCellSaturationFlow
            '
            Me.txtLinkCellSaturationFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.txtLinkCellSaturationFlow.BackColor = System.Drawing.Color.Transparent
            Me.txtLinkCellSaturationFlow.ControlBackColor = System.Drawing.Color.Transparent
            Me.txtLinkCellSaturationFlow.ControlFontBold = False
            Me.txtLinkCellSaturationFlow.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.txtLinkCellSaturationFlow.ControlForeColor = System.Drawing.Color.Black
            Me.txtLinkCellSaturationFlow.DesignLabelText = "[Crossing width]"
            Me.txtLinkCellSaturationFlow.ForceVisible = False
            Me.txtLinkCellSaturationFlow.LabelWidth = 200
            ' Row 8 starts at 121 + 24 = 145, directly below NumberOfLanes.
            Me.txtLinkCellSaturationFlow.Location = New System.Drawing.Point(0, 145)
            Me.txtLinkCellSaturationFlow.Margin = New System.Windows.Forms.Padding(0)
            Me.txtLinkCellSaturationFlow.Name = "txtLinkCellSaturationFlow"
            Me.txtLinkCellSaturationFlow.ShowUnits = True
            Me.txtLinkCellSaturationFlow.Size = New System.Drawing.Size(298, 24)
            ' TabIndex 2, after NumberOfLanes at 1. Keyboard order reaches the row 7 and row 8
            ' fields before Length in row 2.
            Me.txtLinkCellSaturationFlow.TabIndex = 2
            ' This field edits CrossingWidth, whatever its control name says.
            Me.txtLinkCellSaturationFlow.Tag = "LIST:LINK/CrossingWidth"
            '
            'txtLinkSaturationFlow
            '
            Me.txtLinkSaturationFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.txtLinkSaturationFlow.BackColor = System.Drawing.Color.Transparent
            Me.txtLinkSaturationFlow.ControlBackColor = System.Drawing.Color.Transparent
            Me.txtLinkSaturationFlow.ControlFontBold = False
            Me.txtLinkSaturationFlow.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.txtLinkSaturationFlow.ControlForeColor = System.Drawing.Color.Black
            Me.txtLinkSaturationFlow.DesignLabelText = "[Number of lanes]"
            Me.txtLinkSaturationFlow.ForceVisible = False
            Me.txtLinkSaturationFlow.LabelWidth = 200
            ' Row 7 starts at 97 + 24 = 121, the end of CruiseTime in row 6.
            Me.txtLinkSaturationFlow.Location = New System.Drawing.Point(0, 121)
            Me.txtLinkSaturationFlow.Margin = New System.Windows.Forms.Padding(0)
            Me.txtLinkSaturationFlow.Name = "txtLinkSaturationFlow"
            Me.txtLinkSaturationFlow.ShowUnits = True
            Me.txtLinkSaturationFlow.Size = New System.Drawing.Size(298, 24)
            ' TabIndex 1 puts this row 7 field right after the row 0 checkbox in keyboard order.
            Me.txtLinkSaturationFlow.TabIndex = 1
            ' This field edits NumberOfLanes, whatever its control name says.
            Me.txtLinkSaturationFlow.Tag = "LIST:LINK/NumberOfLanes"
            '
            'XmlTextbox3
            '
            Me.XmlTextbox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox3.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox3.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox3.ControlFontBold = False
            Me.XmlTextbox3.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox3.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox3.DesignLabelText = "[Length]"
            Me.XmlTextbox3.ForceVisible = False
            Me.XmlTextbox3.LabelWidth = 200
            ' y = 23 shows row 1 collapsed: this row 2 field sits right under the 23 px row 0.
            Me.XmlTextbox3.Location = New System.Drawing.Point(0, 23)
            Me.XmlTextbox3.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox3.Name = "XmlTextbox3"
            Me.XmlTextbox3.ShowUnits = True
            Me.XmlTextbox3.Size = New System.Drawing.Size(298, 24)
            ' TabIndex 3: Length in row 2 is reached only after the row 7 and row 8 fields.
            Me.XmlTextbox3.TabIndex = 3
            ' Length is read straight under LINK, as with the other Crossing page fields; none of
            ' them uses a Side predicate. LINK is also the key OnRefreshData passes to
            ' SetSelectedItem along with the selected crossing.
            Me.XmlTextbox3.Tag = "LIST:LINK/Length"
            '
            'XmlTextbox4
            '
            Me.XmlTextbox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox4.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox4.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox4.ControlFontBold = False
            Me.XmlTextbox4.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox4.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox4.DesignLabelText = "[Cruise speed]"
            Me.XmlTextbox4.ForceVisible = False
            Me.XmlTextbox4.LabelWidth = 200
            ' Row 5 starts at 73 = 47 + 26, just below the 26 px dropdown in row 3. The empty row
            ' 4 adds nothing.
            Me.XmlTextbox4.Location = New System.Drawing.Point(0, 73)
            Me.XmlTextbox4.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox4.Name = "XmlTextbox4"
            Me.XmlTextbox4.ShowUnits = True
            Me.XmlTextbox4.Size = New System.Drawing.Size(298, 24)
            ' TabIndex 5, second to last in this table. Only the row 3 dropdown at 6 comes after
            ' it.
            Me.XmlTextbox4.TabIndex = 5
            ' CruiseSpeed in row 5 sits above CruiseTime in row 6.
            Me.XmlTextbox4.Tag = "LIST:LINK/CruiseSpeed"
            '
            'DataEditorDropdown2
            '
            Me.DataEditorDropdown2.BackColor = System.Drawing.Color.Transparent
            Me.DataEditorDropdown2.ControlBackColor = System.Drawing.Color.Transparent
            Me.DataEditorDropdown2.ControlFontBold = False
            Me.DataEditorDropdown2.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.DataEditorDropdown2.ControlForeColor = System.Drawing.Color.Black
            Me.DataEditorDropdown2.DesignLabelText = "[Crossing type]"
            Me.DataEditorDropdown2.ForceVisible = False
            Me.DataEditorDropdown2.LabelWidth = 200
            ' The dropdown is 26 px tall, two more than a text field. Every field below it in this
            ' table is shifted by that much.
            Me.DataEditorDropdown2.Location = New System.Drawing.Point(0, 47)
            Me.DataEditorDropdown2.Margin = New System.Windows.Forms.Padding(0)
            Me.DataEditorDropdown2.Name = "DataEditorDropdown2"
            Me.DataEditorDropdown2.ShowUnits = True
            Me.DataEditorDropdown2.Size = New System.Drawing.Size(298, 26)
            ' TabIndex 6 makes the dropdown last in this table's keyboard order, though it sits in
            ' row 3.
            Me.DataEditorDropdown2.TabIndex = 6
            ' Unlike its neighbours, this dropdown sets no Anchor. It keeps the default Top and
            ' Left and does not stretch when the column widens.
            Me.DataEditorDropdown2.Tag = "LIST:LINK/CrossingType"
            '
            'GroupBox5
            '
            Me.GroupBox5.AutoSize = True
            ' With AutoSize on, GrowAndShrink lets GroupBox5 shrink to its content as well as
            ' grow, so its height tracks tblLinkGeneral.
            Me.GroupBox5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.GroupBox5.Controls.Add(Me.tblLinkGeneral)
            ' Dock Top spreads the group across column 0's 293 px less its margins, while AutoSize
            ' sets its height.
            Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Top
            ' The bold Tahoma set here reaches the group's four fields, none of which sets a Font.
            Me.GroupBox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' (3, 11): the 3 px default margin on the left; on top, the 8 px table padding plus
            ' the 3 px margin.
            Me.GroupBox5.Location = New System.Drawing.Point(3, 11)
            Me.GroupBox5.Name = "GroupBox5"
            ' Same padding as GroupBox1, so both inner tables start at y 20.
            Me.GroupBox5.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
            ' 287 = 293 - 3 - 3. 119 = 20 + 96 + 3: the table's top, its height and the bottom
            ' padding.
            Me.GroupBox5.Size = New System.Drawing.Size(287, 119)
            ' TabIndex 100, one less than GroupBox1, so Tab enters this left group first.
            Me.GroupBox5.TabIndex = 100
            Me.GroupBox5.TabStop = False
            '
            'tblLinkGeneral
            '
            Me.tblLinkGeneral.AutoSize = True
            Me.tblLinkGeneral.ColumnCount = 1
            Me.tblLinkGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' Only rows 0 to 3 are filled. The other five AutoSize rows collapse to nothing, so
            ' the table is 4 x 24 = 96 px high.
            Me.tblLinkGeneral.Controls.Add(Me.XmlTextbox29, 0, 3)
            Me.tblLinkGeneral.Controls.Add(Me.txtLinkId, 0, 0)
            Me.tblLinkGeneral.Controls.Add(Me.txtLinkName, 0, 1)
            Me.tblLinkGeneral.Controls.Add(Me.txtLinkDescription, 0, 2)
            ' Dock Top rather than Fill as in GroupBox1: the table keeps its own 96 px height at
            ' the top of the group.
            Me.tblLinkGeneral.Dock = System.Windows.Forms.DockStyle.Top
            Me.tblLinkGeneral.Location = New System.Drawing.Point(3, 20)
            Me.tblLinkGeneral.Name = "tblLinkGeneral"
            ' RowCount 9 with nine AutoSize styles. Rows 4 to 8 stay empty and take no height.
            Me.tblLinkGeneral.RowCount = 9
            Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
            ' 281 = 287 - 3 - 3, the group's width less its side padding. 96 = 4 x 24.
            Me.tblLinkGeneral.Size = New System.Drawing.Size(281, 96)
            Me.tblLinkGeneral.TabIndex = 15
            '
            'XmlTextbox29
            '
            Me.XmlTextbox29.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox29.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox29.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox29.ControlFontBold = False
            Me.XmlTextbox29.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox29.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox29.DesignLabelText = "[Trafficnode]"
            Me.XmlTextbox29.ForceVisible = False
            ' LabelWidth 120 on all four GroupBox5 fields, against 200 in GroupBox1.
            Me.XmlTextbox29.LabelWidth = 120
            ' Row 3 at 72 = 3 x 24, below ID, Name and Description.
            Me.XmlTextbox29.Location = New System.Drawing.Point(0, 72)
            Me.XmlTextbox29.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox29.Name = "XmlTextbox29"
            Me.XmlTextbox29.ShowUnits = True
            ' 281 px, the full column; the four fields in this table share this width.
            Me.XmlTextbox29.Size = New System.Drawing.Size(281, 24)
            ' TabIndex 3, the last of the four.
            Me.XmlTextbox29.TabIndex = 3
            ' TrafficNode, in row 3, is the last field of the left group.
            Me.XmlTextbox29.Tag = "LIST:LINK/TrafficNode"
            '
            'txtLinkId
            '
            Me.txtLinkId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.txtLinkId.BackColor = System.Drawing.Color.Transparent
            Me.txtLinkId.ControlBackColor = System.Drawing.Color.Transparent
            Me.txtLinkId.ControlFontBold = False
            Me.txtLinkId.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.txtLinkId.ControlForeColor = System.Drawing.Color.Black
            Me.txtLinkId.DesignLabelText = "[ID]"
            Me.txtLinkId.ForceVisible = False
            Me.txtLinkId.LabelWidth = 120
            Me.txtLinkId.Location = New System.Drawing.Point(0, 0)
            Me.txtLinkId.Margin = New System.Windows.Forms.Padding(0)
            Me.txtLinkId.Name = "txtLinkId"
            Me.txtLinkId.ShowUnits = True
            Me.txtLinkId.Size = New System.Drawing.Size(281, 24)
            Me.txtLinkId.TabIndex = 0
            ' The ID field is in row 0 with TabIndex 0, so in this group keyboard order and screen
            ' order agree: ID, Name, Description, TrafficNode.
            Me.txtLinkId.Tag = "LIST:LINK/ID"
            '
            'txtLinkName
            '
            Me.txtLinkName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.txtLinkName.BackColor = System.Drawing.Color.Transparent
            Me.txtLinkName.ControlBackColor = System.Drawing.Color.Transparent
            Me.txtLinkName.ControlFontBold = False
            Me.txtLinkName.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.txtLinkName.ControlForeColor = System.Drawing.Color.Black
            Me.txtLinkName.DesignLabelText = "[Name]"
            Me.txtLinkName.ForceVisible = False
            Me.txtLinkName.LabelWidth = 120
            ' Row 1 at 24, directly under ID.
            Me.txtLinkName.Location = New System.Drawing.Point(0, 24)
            Me.txtLinkName.Margin = New System.Windows.Forms.Padding(0)
            Me.txtLinkName.Name = "txtLinkName"
            Me.txtLinkName.ShowUnits = True
            Me.txtLinkName.Size = New System.Drawing.Size(281, 24)
            Me.txtLinkName.TabIndex = 1
            ' ShowCrossing builds the window title from selectedCrossing.Name.Value; this field
            ' carries the Name path.
            Me.txtLinkName.Tag = "LIST:LINK/Name"
            '
            'txtLinkDescription
            '
            Me.txtLinkDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.txtLinkDescription.BackColor = System.Drawing.Color.Transparent
            Me.txtLinkDescription.ControlBackColor = System.Drawing.Color.Transparent
            Me.txtLinkDescription.ControlFontBold = False
            Me.txtLinkDescription.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.txtLinkDescription.ControlForeColor = System.Drawing.Color.Black
            Me.txtLinkDescription.DesignLabelText = "[description]"
            Me.txtLinkDescription.ForceVisible = False
            Me.txtLinkDescription.LabelWidth = 120
            ' Row 2 at 48 = 2 x 24.
            Me.txtLinkDescription.Location = New System.Drawing.Point(0, 48)
            Me.txtLinkDescription.Margin = New System.Windows.Forms.Padding(0)
            Me.txtLinkDescription.Name = "txtLinkDescription"
            Me.txtLinkDescription.ShowUnits = True
            Me.txtLinkDescription.Size = New System.Drawing.Size(281, 24)
            Me.txtLinkDescription.TabIndex = 2
            Me.txtLinkDescription.Tag = "LIST:LINK/Description"
            '
            'tabSide1
            '
            Me.tabSide1.Controls.Add(Me.tblSide1)
            Me.tabSide1.Location = New System.Drawing.Point(4, 28)
            Me.tabSide1.Name = "tabSide1"
            Me.tabSide1.Size = New System.Drawing.Size(637, 253)
            Me.tabSide1.TabIndex = 13
            ' SelectPedestrianItem picks this page when the item's Side is the first entry in its
            ' parent's Sides list, and tabSide2 otherwise.
            Me.tabSide1.Text = "Side 1"
            Me.tabSide1.UseVisualStyleBackColor = True
            '
            'tblSide1
            '
            Me.tblSide1.AutoSize = True
            ' Two columns: General on the left, Modelling on the right.
            Me.tblSide1.ColumnCount = 2
            ' Two 50% columns split the 637 px width into 318.5 each. GroupBox2 is 318 - 3 - 3 =
            ' 312 wide and GroupBox9 starts at 318 + 10 = 328.
            Me.tblSide1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tblSide1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tblSide1.Controls.Add(Me.GroupBox2, 0, 0)
            Me.tblSide1.Controls.Add(Me.GroupBox9, 1, 0)
            Me.tblSide1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tblSide1.Location = New System.Drawing.Point(0, 0)
            Me.tblSide1.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.tblSide1.Name = "tblSide1"
            ' Side 1 puts the 8 px top gap on this table's Padding. Side 2 puts it on the TabPage
            ' instead. Both place their group boxes at y = 11 on the page.
            Me.tblSide1.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
            ' One row holds both groups. Each group docks Top in its cell, so the row's spare
            ' height stays empty below them.
            Me.tblSide1.RowCount = 1
            ' A single Percent row gets the whole remaining height whatever the number, because
            ' percentages are shared only among Percent rows. 50 here behaves the same as 100.
            Me.tblSide1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tblSide1.Size = New System.Drawing.Size(637, 253)
            Me.tblSide1.TabIndex = 0
            '
            'GroupBox2
            '
            Me.GroupBox2.AutoSize = True
            Me.GroupBox2.Controls.Add(Me.TableLayoutPanel1)
            ' Dock Top across column 0: 318 less a 3 px margin on each side gives the 312 px
            ' width.
            Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
            Me.GroupBox2.Location = New System.Drawing.Point(3, 11)
            Me.GroupBox2.Name = "GroupBox2"
            Me.GroupBox2.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.GroupBox2.Size = New System.Drawing.Size(312, 190)
            ' TabIndex 0 puts General before Modelling, at 1, in keyboard order.
            Me.GroupBox2.TabIndex = 0
            Me.GroupBox2.TabStop = False
            Me.GroupBox2.Text = "General"
            '
            'TableLayoutPanel1
            '
            Me.TableLayoutPanel1.AutoSize = True
            Me.TableLayoutPanel1.ColumnCount = 1
            ' A fixed 306 px column, unlike the Percent column on the modelling side. These fields
            ' do not widen with the form.
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 306.0!))
            ' As elsewhere, the row argument sets position. Side 1 places PedestrianOver60 in row
            ' 4, PedestrianImpaired in row 5 and PedestrianUnder18s in row 6. Side 2 places the
            ' same three in a different order. Check both tables before assuming the tabs line up
            ' row for row.
            Me.TableLayoutPanel1.Controls.Add(Me.XmlTextBox95, 0, 3)
            Me.TableLayoutPanel1.Controls.Add(Me.XmlDropdown1, 0, 0)
            Me.TableLayoutPanel1.Controls.Add(Me.XmlDropdown3, 0, 1)
            Me.TableLayoutPanel1.Controls.Add(Me.XmlDropdown4, 0, 2)
            Me.TableLayoutPanel1.Controls.Add(Me.XmlTextbox9, 0, 6)
            Me.TableLayoutPanel1.Controls.Add(Me.XmlTextbox10, 0, 4)
            Me.TableLayoutPanel1.Controls.Add(Me.XmlTextbox11, 0, 5)
            ' Dock Fill inside GroupBox2, whose width is 312. The fixed 306 px column equals that
            ' width less the group's 3 px side padding.
            Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 20)
            Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
            ' Seven rows for seven fields, with no empty rows, unlike the Crossing page tables.
            Me.TableLayoutPanel1.RowCount = 7
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            ' Only the last row is fixed. The six AutoSize rows above add up to 3 x 25 (dropdowns)
            ' + 3 x 24 (text fields) = 147, so the table is 147 + 20 = 167 high.
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.TableLayoutPanel1.Size = New System.Drawing.Size(306, 167)
            Me.TableLayoutPanel1.TabIndex = 83
            '
            'XmlTextBox95
            '
            Me.XmlTextBox95.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextBox95.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextBox95.ControlFontBold = False
            Me.XmlTextBox95.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextBox95.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextBox95.DesignLabelText = "Label1"
            ' The side tables dock their fields Top instead of anchoring them. In a table cell
            ' this stretches a field to the cell's width, much as a Left and Right anchor would.
            Me.XmlTextBox95.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextBox95.ForceVisible = False
            ' LabelWidth 180 for the fields in both General groups, narrower than the 200 in the
            ' Modelling groups.
            Me.XmlTextBox95.LabelWidth = 180
            ' Row 3 starts after three 25 px dropdown rows: 3 x 25 = 75.
            Me.XmlTextBox95.Location = New System.Drawing.Point(0, 75)
            Me.XmlTextBox95.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextBox95.Name = "XmlTextBox95"
            Me.XmlTextBox95.ShowUnits = True
            ' 306 px, the full fixed column, and 24 high like the other text fields.
            Me.XmlTextBox95.Size = New System.Drawing.Size(306, 24)
            ' TabIndex 91 is the highest in this table, so SaturationFlow in row 3 is reached
            ' last. Keyboard order runs rows 0, 1, 2, 6, 4, 5, 3.
            Me.XmlTextBox95.TabIndex = 91
            ' Side[ID='1'] is an XPath predicate on a child element named ID. The Results paths
            ' further down use @TimeSegment, an attribute. Keep each form as written when copying
            ' a path. Swapping a child test for an attribute test, or the reverse, selects
            ' nothing.
            Me.XmlTextBox95.Tag = "LIST:LINK/Side[ID='1']/SaturationFlow"
            '
            'XmlDropdown1
            '
            Me.XmlDropdown1.BackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown1.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown1.ControlFontBold = False
            Me.XmlDropdown1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlDropdown1.ControlForeColor = System.Drawing.Color.Black
            Me.XmlDropdown1.DesignLabelText = "Label1"
            Me.XmlDropdown1.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlDropdown1.ForceVisible = False
            Me.XmlDropdown1.LabelWidth = 180
            ' Row 0 at y 0. The three dropdowns fill rows 0 to 2 at 25 px each.
            Me.XmlDropdown1.Location = New System.Drawing.Point(0, 0)
            Me.XmlDropdown1.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlDropdown1.Name = "XmlDropdown1"
            Me.XmlDropdown1.ShowUnits = True
            ' Dropdowns here are 25 px, one less than the 26 px dropdown on the Crossing page.
            Me.XmlDropdown1.Size = New System.Drawing.Size(306, 25)
            ' TabIndex 25, 26 and 27 make the three dropdowns first in keyboard order, top to
            ' bottom.
            Me.XmlDropdown1.TabIndex = 25
            ' Side 2 has the same four dropdowns and three text fields, with paths that differ
            ' only in Side[ID='2']. A field added to one side needs its twin on the other.
            Me.XmlDropdown1.Tag = "LIST:LINK/Side[ID='1']/FirstVehicleDirection"
            '
            'XmlDropdown3
            '
            Me.XmlDropdown3.BackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown3.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown3.ControlFontBold = False
            Me.XmlDropdown3.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlDropdown3.ControlForeColor = System.Drawing.Color.Black
            Me.XmlDropdown3.DesignLabelText = "Label1"
            Me.XmlDropdown3.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlDropdown3.ForceVisible = False
            Me.XmlDropdown3.LabelWidth = 180
            ' y 25 is the height of the row 0 dropdown above.
            Me.XmlDropdown3.Location = New System.Drawing.Point(0, 25)
            Me.XmlDropdown3.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlDropdown3.Name = "XmlDropdown3"
            Me.XmlDropdown3.ShowUnits = True
            Me.XmlDropdown3.Size = New System.Drawing.Size(306, 25)
            Me.XmlDropdown3.TabIndex = 26
            ' PedestrianCrossingStyle is the second of the three dropdown values, in row 1.
            Me.XmlDropdown3.Tag = "LIST:LINK/Side[ID='1']/PedestrianCrossingStyle"
            '
            'XmlDropdown4
            '
            Me.XmlDropdown4.BackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown4.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown4.ControlFontBold = False
            Me.XmlDropdown4.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlDropdown4.ControlForeColor = System.Drawing.Color.Black
            Me.XmlDropdown4.DesignLabelText = "Label1"
            Me.XmlDropdown4.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlDropdown4.ForceVisible = False
            Me.XmlDropdown4.LabelWidth = 180
            ' y 50 = 2 x 25.
            Me.XmlDropdown4.Location = New System.Drawing.Point(0, 50)
            Me.XmlDropdown4.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlDropdown4.Name = "XmlDropdown4"
            Me.XmlDropdown4.ShowUnits = True
            Me.XmlDropdown4.Size = New System.Drawing.Size(306, 25)
            Me.XmlDropdown4.TabIndex = 27
            ' PedestrianLookDirection completes the dropdowns in row 2; the text rows begin at 75.
            Me.XmlDropdown4.Tag = "LIST:LINK/Side[ID='1']/PedestrianLookDirection"
            '
            'XmlTextbox9
            '
            Me.XmlTextbox9.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox9.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox9.ControlFontBold = False
            Me.XmlTextbox9.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox9.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox9.DesignLabelText = "Label1"
            Me.XmlTextbox9.Dock = System.Windows.Forms.DockStyle.Top
            ' XmlTextbox9 to 11 set Microsoft Sans Serif Regular. The dropdowns and XmlTextBox95
            ' set no Font and take bold Tahoma from tabControlMain through GroupBox2.
            Me.XmlTextbox9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox9.ForceVisible = False
            Me.XmlTextbox9.LabelWidth = 180
            ' Row 6 starts at 147: three 25 px dropdowns plus three 24 px text fields above it.
            Me.XmlTextbox9.Location = New System.Drawing.Point(0, 147)
            Me.XmlTextbox9.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox9.Name = "XmlTextbox9"
            Me.XmlTextbox9.ShowUnits = True
            Me.XmlTextbox9.Size = New System.Drawing.Size(306, 24)
            ' TabIndex 88 puts Under18s, in row 6, first of the three text fields, ahead of Over60
            ' at 89 and Impaired at 90.
            Me.XmlTextbox9.TabIndex = 88
            ' Under18s is the last row of side 1's General group.
            Me.XmlTextbox9.Tag = "LIST:LINK/Side[ID='1']/PedestrianUnder18s"
            '
            'XmlTextbox10
            '
            Me.XmlTextbox10.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox10.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox10.ControlFontBold = False
            Me.XmlTextbox10.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox10.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox10.DesignLabelText = "Label1"
            Me.XmlTextbox10.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox10.ForceVisible = False
            Me.XmlTextbox10.LabelWidth = 180
            ' Row 4 starts at 75 + 24 = 99, under SaturationFlow.
            Me.XmlTextbox10.Location = New System.Drawing.Point(0, 99)
            Me.XmlTextbox10.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox10.Name = "XmlTextbox10"
            Me.XmlTextbox10.ShowUnits = True
            Me.XmlTextbox10.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox10.TabIndex = 89
            ' Over60 is row 4 here but row 5 on side 2.
            Me.XmlTextbox10.Tag = "LIST:LINK/Side[ID='1']/PedestrianOver60"
            '
            'XmlTextbox11
            '
            Me.XmlTextbox11.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox11.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox11.ControlFontBold = False
            Me.XmlTextbox11.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox11.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox11.DesignLabelText = "Label1"
            Me.XmlTextbox11.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox11.ForceVisible = False
            Me.XmlTextbox11.LabelWidth = 180
            ' Row 5 starts at 99 + 24 = 123.
            Me.XmlTextbox11.Location = New System.Drawing.Point(0, 123)
            Me.XmlTextbox11.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox11.Name = "XmlTextbox11"
            Me.XmlTextbox11.ShowUnits = True
            Me.XmlTextbox11.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox11.TabIndex = 90
            ' Impaired is row 5 here and row 6 on side 2.
            Me.XmlTextbox11.Tag = "LIST:LINK/Side[ID='1']/PedestrianImpaired"
            '
            'GroupBox9
            '
            Me.GroupBox9.AutoSize = True
            Me.GroupBox9.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.GroupBox9.Controls.Add(Me.tblSide1Modelling)
            ' Dock Top in column 1, across 634 - 328 = 306 px.
            Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Top
            Me.GroupBox9.Location = New System.Drawing.Point(328, 11)
            ' The 10 px left margin gives 318 + 10 = 328, the x set above.
            Me.GroupBox9.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
            Me.GroupBox9.Name = "GroupBox9"
            Me.GroupBox9.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
            ' 306 wide. 239 = 20 + 219, the table's top plus its height.
            Me.GroupBox9.Size = New System.Drawing.Size(306, 239)
            ' TabIndex 1, after the General group on the left.
            Me.GroupBox9.TabIndex = 1
            Me.GroupBox9.TabStop = False
            Me.GroupBox9.Text = "Modelling"
            '
            'tblSide1Modelling
            '
            Me.tblSide1Modelling.AutoSize = True
            Me.tblSide1Modelling.ColumnCount = 1
            ' Percent 100 makes the one column take the table's full 300 px, and the fields dock
            ' Top across it.
            Me.tblSide1Modelling.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' The nine rows stack with no empty rows: 24 + 25 + 24 + 25 + 24 + 24 + 25 + 24 + 24 =
            ' 219, the table height set below. Checkboxes are 25 px and text fields 24 px. This
            ' field is created first but placed in row 8, the last.
            Me.tblSide1Modelling.Controls.Add(Me.XmlTextbox14, 0, 8)
            Me.tblSide1Modelling.Controls.Add(Me.XmlTextbox12, 0, 0)
            Me.tblSide1Modelling.Controls.Add(Me.XmlCheckbox2, 0, 1)
            Me.tblSide1Modelling.Controls.Add(Me.XmlTextbox13, 0, 2)
            Me.tblSide1Modelling.Controls.Add(Me.XmlCheckbox5, 0, 3)
            Me.tblSide1Modelling.Controls.Add(Me.XmlTextbox5, 0, 4)
            Me.tblSide1Modelling.Controls.Add(Me.XmlTextbox6, 0, 5)
            Me.tblSide1Modelling.Controls.Add(Me.XmlCheckbox6, 0, 6)
            Me.tblSide1Modelling.Controls.Add(Me.XmlTextbox7, 0, 7)
            ' Dock Top keeps the table at its own 219 px height under the caption.
            Me.tblSide1Modelling.Dock = System.Windows.Forms.DockStyle.Top
            Me.tblSide1Modelling.Location = New System.Drawing.Point(3, 20)
            Me.tblSide1Modelling.Name = "tblSide1Modelling"
            Me.tblSide1Modelling.RowCount = 9
            Me.tblSide1Modelling.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide1Modelling.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide1Modelling.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide1Modelling.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide1Modelling.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide1Modelling.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide1Modelling.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide1Modelling.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide1Modelling.RowStyles.Add(New System.Windows.Forms.RowStyle())
            ' 300 = 306 - 3 - 3, the group's width less its side padding.
            Me.tblSide1Modelling.Size = New System.Drawing.Size(300, 219)
            Me.tblSide1Modelling.TabIndex = 1
            '
            'XmlTextbox14
            '
            Me.XmlTextbox14.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox14.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox14.ControlFontBold = False
            Me.XmlTextbox14.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox14.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox14.DesignLabelText = "Label1"
            Me.XmlTextbox14.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox14.ForceVisible = False
            ' LabelWidth 200 on all nine Modelling fields.
            Me.XmlTextbox14.LabelWidth = 200
            ' Row 8 starts at 171 + 24 = 195, where GapAcceptingLimit in row 7 ends.
            Me.XmlTextbox14.Location = New System.Drawing.Point(0, 195)
            Me.XmlTextbox14.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox14.Name = "XmlTextbox14"
            Me.XmlTextbox14.ShowUnits = True
            Me.XmlTextbox14.Size = New System.Drawing.Size(300, 24)
            ' TabIndex 100, the highest in this table, matching its place in the last row.
            Me.XmlTextbox14.TabIndex = 100
            ' Under the Modelling element of side 1. Its side 2 twin is XmlTextbox43, with the
            ' same path under Side[ID='2'].
            Me.XmlTextbox14.Tag = "LIST:LINK/Side[ID='1']/Modelling/ExcessGapAcceptingPenalty"
            '
            'XmlTextbox12
            '
            Me.XmlTextbox12.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox12.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox12.ControlFontBold = False
            Me.XmlTextbox12.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox12.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox12.DesignLabelText = "Label1"
            Me.XmlTextbox12.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox12.ForceVisible = False
            Me.XmlTextbox12.LabelWidth = 200
            Me.XmlTextbox12.Location = New System.Drawing.Point(0, 0)
            Me.XmlTextbox12.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox12.Name = "XmlTextbox12"
            Me.XmlTextbox12.ShowUnits = True
            Me.XmlTextbox12.Size = New System.Drawing.Size(300, 24)
            ' TabIndex runs 91 to 100 down the rows, with 95 unused, so keyboard order and screen
            ' order agree in this table.
            Me.XmlTextbox12.TabIndex = 91
            ' DelayWeighting is the first row of the Modelling group.
            Me.XmlTextbox12.Tag = "LIST:LINK/Side[ID='1']/Modelling/DelayWeighting"
            '
            'XmlCheckbox2
            '
            Me.XmlCheckbox2.BackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox2.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox2.ControlFontBold = False
            Me.XmlCheckbox2.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlCheckbox2.ControlForeColor = System.Drawing.Color.Black
            Me.XmlCheckbox2.DesignLabelText = "Label1"
            Me.XmlCheckbox2.Dock = System.Windows.Forms.DockStyle.Top
            ' The Modelling checkboxes set Tahoma Regular, while the Modelling text fields set
            ' Microsoft Sans Serif Regular.
            Me.XmlCheckbox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlCheckbox2.ForceVisible = False
            Me.XmlCheckbox2.LabelWidth = 200
            ' y 24 is the height of row 0's text field.
            Me.XmlCheckbox2.Location = New System.Drawing.Point(0, 24)
            Me.XmlCheckbox2.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlCheckbox2.Name = "XmlCheckbox2"
            Me.XmlCheckbox2.ShowUnits = True
            ' 300 by 25. The extra pixel over the text fields is why rows 2, 4 and 7 start at 49,
            ' 98 and 171.
            Me.XmlCheckbox2.Size = New System.Drawing.Size(300, 25)
            Me.XmlCheckbox2.TabIndex = 92
            ' Checkboxes on this screen are FrameworkGui.Controls.XmlFields.XmlCheckboxField and are 1 px taller than the
            ' text fields. Swapping one type for the other shifts every row below by that pixel.
            Me.XmlCheckbox2.Tag = "LIST:LINK/Side[ID='1']/Modelling/ExcludeFromResultsCalculation"
            '
            'XmlTextbox13
            '
            Me.XmlTextbox13.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox13.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox13.ControlFontBold = False
            Me.XmlTextbox13.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox13.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox13.DesignLabelText = "Label1"
            Me.XmlTextbox13.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox13.ForceVisible = False
            Me.XmlTextbox13.LabelWidth = 200
            ' 49 = 24 + 25.
            Me.XmlTextbox13.Location = New System.Drawing.Point(0, 49)
            Me.XmlTextbox13.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox13.Name = "XmlTextbox13"
            Me.XmlTextbox13.ShowUnits = True
            Me.XmlTextbox13.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox13.TabIndex = 93
            ' MaxQueueStorage is row 2.
            Me.XmlTextbox13.Tag = "LIST:LINK/Side[ID='1']/Modelling/MaxQueueStorage"
            '
            'XmlCheckbox5
            '
            Me.XmlCheckbox5.BackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox5.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox5.ControlFontBold = False
            Me.XmlCheckbox5.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlCheckbox5.ControlForeColor = System.Drawing.Color.Black
            Me.XmlCheckbox5.DesignLabelText = "Label1"
            Me.XmlCheckbox5.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlCheckbox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlCheckbox5.ForceVisible = False
            Me.XmlCheckbox5.LabelWidth = 200
            ' 73 = 49 + 24.
            Me.XmlCheckbox5.Location = New System.Drawing.Point(0, 73)
            Me.XmlCheckbox5.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlCheckbox5.Name = "XmlCheckbox5"
            Me.XmlCheckbox5.ShowUnits = True
            Me.XmlCheckbox5.Size = New System.Drawing.Size(300, 25)
            Me.XmlCheckbox5.TabIndex = 94
            ' HasQueueLimit sits directly above QueueLimit (row 4), and HasPedGapAcceptingPenalty
            ' above GapAcceptingLimit (row 7). Each flag is kept next to the value it pairs with
            ' by name.
            Me.XmlCheckbox5.Tag = "LIST:LINK/Side[ID='1']/Modelling/HasQueueLimit"
            '
            'XmlTextbox5
            '
            Me.XmlTextbox5.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox5.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox5.ControlFontBold = False
            Me.XmlTextbox5.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox5.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox5.DesignLabelText = "Label1"
            Me.XmlTextbox5.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox5.ForceVisible = False
            Me.XmlTextbox5.LabelWidth = 200
            ' 98 = 73 + 25, right under the HasQueueLimit checkbox.
            Me.XmlTextbox5.Location = New System.Drawing.Point(0, 98)
            Me.XmlTextbox5.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox5.Name = "XmlTextbox5"
            Me.XmlTextbox5.ShowUnits = True
            Me.XmlTextbox5.Size = New System.Drawing.Size(300, 24)
            ' TabIndex 96, after the checkbox's 94. No field in this table uses 95.
            Me.XmlTextbox5.TabIndex = 96
            ' QueueLimit under Modelling; its side 2 twin is XmlTextbox46.
            Me.XmlTextbox5.Tag = "LIST:LINK/Side[ID='1']/Modelling/QueueLimit"
            '
            'XmlTextbox6
            '
            Me.XmlTextbox6.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox6.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox6.ControlFontBold = False
            Me.XmlTextbox6.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox6.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox6.DesignLabelText = "Label1"
            Me.XmlTextbox6.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox6.ForceVisible = False
            Me.XmlTextbox6.LabelWidth = 200
            ' 122 = 98 + 24.
            Me.XmlTextbox6.Location = New System.Drawing.Point(0, 122)
            Me.XmlTextbox6.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox6.Name = "XmlTextbox6"
            Me.XmlTextbox6.ShowUnits = True
            Me.XmlTextbox6.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox6.TabIndex = 97
            ' ExcessQueuePenalty sits in row 5, between QueueLimit and HasPedGapAcceptingPenalty.
            Me.XmlTextbox6.Tag = "LIST:LINK/Side[ID='1']/Modelling/ExcessQueuePenalty"
            '
            'XmlCheckbox6
            '
            Me.XmlCheckbox6.BackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox6.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox6.ControlFontBold = False
            Me.XmlCheckbox6.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlCheckbox6.ControlForeColor = System.Drawing.Color.Black
            Me.XmlCheckbox6.DesignLabelText = "Label1"
            Me.XmlCheckbox6.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlCheckbox6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlCheckbox6.ForceVisible = False
            Me.XmlCheckbox6.LabelWidth = 200
            ' 146 = 122 + 24.
            Me.XmlCheckbox6.Location = New System.Drawing.Point(0, 146)
            Me.XmlCheckbox6.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlCheckbox6.Name = "XmlCheckbox6"
            Me.XmlCheckbox6.ShowUnits = True
            Me.XmlCheckbox6.Size = New System.Drawing.Size(300, 25)
            Me.XmlCheckbox6.TabIndex = 98
            Me.XmlCheckbox6.Tag = "LIST:LINK/Side[ID='1']/Modelling/HasPedGapAcceptingPenalty"
            '
            'XmlTextbox7
            '
            Me.XmlTextbox7.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox7.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox7.ControlFontBold = False
            Me.XmlTextbox7.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox7.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox7.DesignLabelText = "Label1"
            Me.XmlTextbox7.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox7.ForceVisible = False
            Me.XmlTextbox7.LabelWidth = 200
            ' 171 = 146 + 25.
            Me.XmlTextbox7.Location = New System.Drawing.Point(0, 171)
            Me.XmlTextbox7.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox7.Name = "XmlTextbox7"
            Me.XmlTextbox7.ShowUnits = True
            Me.XmlTextbox7.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox7.TabIndex = 99
            ' GapAcceptingLimit is row 7; ExcessGapAcceptingPenalty follows in row 8.
            Me.XmlTextbox7.Tag = "LIST:LINK/Side[ID='1']/Modelling/GapAcceptingLimit"
            '
            'tabSide2
            '
            Me.tabSide2.Controls.Add(Me.TableLayoutPanel2)
            Me.tabSide2.Location = New System.Drawing.Point(4, 28)
            Me.tabSide2.Name = "tabSide2"
            ' On this side the 8 px top gap is Padding on the TabPage. That is why
            ' TableLayoutPanel2 sits at y = 8 and is 253 - 8 = 245 high.
            Me.tabSide2.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
            Me.tabSide2.Size = New System.Drawing.Size(637, 253)
            Me.tabSide2.TabIndex = 14
            ' SelectPedestrianItem picks this page when the item's Side is not the first entry in
            ' its parent's Sides list.
            Me.tabSide2.Text = "Side 2"
            Me.tabSide2.UseVisualStyleBackColor = True
            '
            'TableLayoutPanel2
            '
            Me.TableLayoutPanel2.AutoSize = True
            Me.TableLayoutPanel2.ColumnCount = 2
            Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            ' General on the left in column 0 and Modelling on the right in column 1, as on side
            ' 1.
            Me.TableLayoutPanel2.Controls.Add(Me.GroupBox6, 0, 0)
            Me.TableLayoutPanel2.Controls.Add(Me.GroupBox7, 1, 0)
            Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
            ' Side 1's table sits at (0, 0) with the padding inside it. Here the padding is
            ' outside. Moving the padding from one place to the other without adjusting the group
            ' margins shifts the side 2 groups 8 px out of line with side 1.
            Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 8)
            Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
            ' One Percent row, as on side 1: the whole 245 px height goes to it.
            Me.TableLayoutPanel2.RowCount = 1
            Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            ' 245 = 253 - 8, the page height less its top padding.
            Me.TableLayoutPanel2.Size = New System.Drawing.Size(637, 245)
            Me.TableLayoutPanel2.TabIndex = 1
            '
            'GroupBox6
            '
            Me.GroupBox6.AutoSize = True
            Me.GroupBox6.Controls.Add(Me.TableLayoutPanel3)
            Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Top
            ' 3 px margin inside a table that starts at y = 8 puts this group at y = 11 on the
            ' page, level with GroupBox2 on side 1.
            Me.GroupBox6.Location = New System.Drawing.Point(3, 3)
            Me.GroupBox6.Name = "GroupBox6"
            Me.GroupBox6.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
            ' Same 312 by 190 as GroupBox2: 20 + 167 + 3 = 190.
            Me.GroupBox6.Size = New System.Drawing.Size(312, 190)
            Me.GroupBox6.TabIndex = 0
            Me.GroupBox6.TabStop = False
            Me.GroupBox6.Text = "General"
            '
            'TableLayoutPanel3
            '
            Me.TableLayoutPanel3.AutoSize = True
            Me.TableLayoutPanel3.ColumnCount = 1
            ' A fixed 306 px column, as on side 1.
            Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 306.0!))
            ' Rows here: PedestrianUnder18s row 4, PedestrianOver60 row 5, PedestrianImpaired row
            ' 6. Side 1 orders the same three as Over60, Impaired, Under18s.
            Me.TableLayoutPanel3.Controls.Add(Me.XmlTextbox25, 0, 3)
            Me.TableLayoutPanel3.Controls.Add(Me.XmlDropdown2, 0, 0)
            Me.TableLayoutPanel3.Controls.Add(Me.XmlDropdown5, 0, 1)
            Me.TableLayoutPanel3.Controls.Add(Me.XmlDropdown6, 0, 2)
            Me.TableLayoutPanel3.Controls.Add(Me.XmlTextbox40, 0, 4)
            Me.TableLayoutPanel3.Controls.Add(Me.XmlTextbox41, 0, 5)
            Me.TableLayoutPanel3.Controls.Add(Me.XmlTextbox42, 0, 6)
            Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 20)
            Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
            Me.TableLayoutPanel3.RowCount = 7
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.TableLayoutPanel3.Size = New System.Drawing.Size(306, 167)
            Me.TableLayoutPanel3.TabIndex = 83
            '
            'XmlTextbox25
            '
            Me.XmlTextbox25.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox25.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox25.ControlFontBold = False
            Me.XmlTextbox25.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox25.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox25.DesignLabelText = "Label1"
            Me.XmlTextbox25.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox25.ForceVisible = False
            Me.XmlTextbox25.LabelWidth = 180
            ' Row 3 at 75, below the three 25 px dropdowns, in the same place as XmlTextBox95 on
            ' side 1.
            Me.XmlTextbox25.Location = New System.Drawing.Point(0, 75)
            Me.XmlTextbox25.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox25.Name = "XmlTextbox25"
            Me.XmlTextbox25.ShowUnits = True
            Me.XmlTextbox25.Size = New System.Drawing.Size(306, 24)
            ' TabIndex 92, one more than XmlTextBox95's 91. It is still the highest in this table,
            ' so SaturationFlow is reached after the three text fields.
            Me.XmlTextbox25.TabIndex = 92
            ' Same path as XmlTextBox95 on side 1 except for Side[ID='2'].
            Me.XmlTextbox25.Tag = "LIST:LINK/Side[ID='2']/SaturationFlow"
            '
            'XmlDropdown2
            '
            Me.XmlDropdown2.BackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown2.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown2.ControlFontBold = False
            Me.XmlDropdown2.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlDropdown2.ControlForeColor = System.Drawing.Color.Black
            Me.XmlDropdown2.DesignLabelText = "Label1"
            Me.XmlDropdown2.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlDropdown2.ForceVisible = False
            Me.XmlDropdown2.LabelWidth = 180
            Me.XmlDropdown2.Location = New System.Drawing.Point(0, 0)
            Me.XmlDropdown2.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlDropdown2.Name = "XmlDropdown2"
            Me.XmlDropdown2.ShowUnits = True
            Me.XmlDropdown2.Size = New System.Drawing.Size(306, 25)
            ' Same 25, 26, 27 TabIndex run as side 1's dropdowns.
            Me.XmlDropdown2.TabIndex = 25
            ' This path differs from XmlDropdown1's only in Side[ID='2'].
            Me.XmlDropdown2.Tag = "LIST:LINK/Side[ID='2']/FirstVehicleDirection"
            '
            'XmlDropdown5
            '
            Me.XmlDropdown5.BackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown5.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown5.ControlFontBold = False
            Me.XmlDropdown5.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlDropdown5.ControlForeColor = System.Drawing.Color.Black
            Me.XmlDropdown5.DesignLabelText = "Label1"
            Me.XmlDropdown5.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlDropdown5.ForceVisible = False
            Me.XmlDropdown5.LabelWidth = 180
            Me.XmlDropdown5.Location = New System.Drawing.Point(0, 25)
            Me.XmlDropdown5.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlDropdown5.Name = "XmlDropdown5"
            Me.XmlDropdown5.ShowUnits = True
            Me.XmlDropdown5.Size = New System.Drawing.Size(306, 25)
            Me.XmlDropdown5.TabIndex = 26
            ' Twin of XmlDropdown3, under Side[ID='2'].
            Me.XmlDropdown5.Tag = "LIST:LINK/Side[ID='2']/PedestrianCrossingStyle"
            '
            'XmlDropdown6
            '
            Me.XmlDropdown6.BackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown6.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlDropdown6.ControlFontBold = False
            Me.XmlDropdown6.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlDropdown6.ControlForeColor = System.Drawing.Color.Black
            Me.XmlDropdown6.DesignLabelText = "Label1"
            Me.XmlDropdown6.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlDropdown6.ForceVisible = False
            Me.XmlDropdown6.LabelWidth = 180
            Me.XmlDropdown6.Location = New System.Drawing.Point(0, 50)
            Me.XmlDropdown6.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlDropdown6.Name = "XmlDropdown6"
            Me.XmlDropdown6.ShowUnits = True
            Me.XmlDropdown6.Size = New System.Drawing.Size(306, 25)
            Me.XmlDropdown6.TabIndex = 27
            ' Twin of XmlDropdown4, under Side[ID='2'].
            Me.XmlDropdown6.Tag = "LIST:LINK/Side[ID='2']/PedestrianLookDirection"
            '
            'XmlTextbox40
            '
            Me.XmlTextbox40.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox40.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox40.ControlFontBold = False
            Me.XmlTextbox40.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox40.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox40.DesignLabelText = "Label1"
            Me.XmlTextbox40.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox40.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox40.ForceVisible = False
            Me.XmlTextbox40.LabelWidth = 180
            ' Row 4 starts at 75 + 24 = 99. On side 1 this y holds Over60.
            Me.XmlTextbox40.Location = New System.Drawing.Point(0, 99)
            Me.XmlTextbox40.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox40.Name = "XmlTextbox40"
            Me.XmlTextbox40.ShowUnits = True
            Me.XmlTextbox40.Size = New System.Drawing.Size(306, 24)
            ' TabIndex 88, 89 and 90 follow rows 4, 5 and 6 here, so side 2's text fields are
            ' reached top to bottom before SaturationFlow.
            Me.XmlTextbox40.TabIndex = 88
            ' Under18s is row 4 here and row 6 on side 1.
            Me.XmlTextbox40.Tag = "LIST:LINK/Side[ID='2']/PedestrianUnder18s"
            '
            'XmlTextbox41
            '
            Me.XmlTextbox41.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox41.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox41.ControlFontBold = False
            Me.XmlTextbox41.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox41.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox41.DesignLabelText = "Label1"
            Me.XmlTextbox41.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox41.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox41.ForceVisible = False
            Me.XmlTextbox41.LabelWidth = 180
            ' Row 5 starts at 99 + 24 = 123.
            Me.XmlTextbox41.Location = New System.Drawing.Point(0, 123)
            Me.XmlTextbox41.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox41.Name = "XmlTextbox41"
            Me.XmlTextbox41.ShowUnits = True
            Me.XmlTextbox41.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox41.TabIndex = 89
            ' Over60 is row 5 here and row 4 on side 1.
            Me.XmlTextbox41.Tag = "LIST:LINK/Side[ID='2']/PedestrianOver60"
            '
            'XmlTextbox42
            '
            Me.XmlTextbox42.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox42.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox42.ControlFontBold = False
            Me.XmlTextbox42.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox42.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox42.DesignLabelText = "Label1"
            Me.XmlTextbox42.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox42.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox42.ForceVisible = False
            Me.XmlTextbox42.LabelWidth = 180
            ' Row 6 starts at 123 + 24 = 147.
            Me.XmlTextbox42.Location = New System.Drawing.Point(0, 147)
            Me.XmlTextbox42.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox42.Name = "XmlTextbox42"
            Me.XmlTextbox42.ShowUnits = True
            Me.XmlTextbox42.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox42.TabIndex = 90
            ' Impaired is row 6 here and row 5 on side 1.
            Me.XmlTextbox42.Tag = "LIST:LINK/Side[ID='2']/PedestrianImpaired"
            '
            'GroupBox7
            '
            Me.GroupBox7.AutoSize = True
            Me.GroupBox7.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.GroupBox7.Controls.Add(Me.TableLayoutPanel4)
            Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Top
            ' y 3 inside TableLayoutPanel2, which itself starts 8 px down the page, puts the group
            ' at 11 on the page, like GroupBox9.
            Me.GroupBox7.Location = New System.Drawing.Point(328, 3)
            Me.GroupBox7.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
            Me.GroupBox7.Name = "GroupBox7"
            Me.GroupBox7.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
            ' Same 306 by 239 as GroupBox9.
            Me.GroupBox7.Size = New System.Drawing.Size(306, 239)
            Me.GroupBox7.TabIndex = 1
            Me.GroupBox7.TabStop = False
            Me.GroupBox7.Text = "Modelling"
            '
            'TableLayoutPanel4
            '
            Me.TableLayoutPanel4.AutoSize = True
            Me.TableLayoutPanel4.ColumnCount = 1
            Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' Mirror of tblSide1Modelling: the same nine paths in the same rows, each under
            ' Side[ID='2']. Row heights and the 219 px total match side 1.
            Me.TableLayoutPanel4.Controls.Add(Me.XmlTextbox43, 0, 8)
            Me.TableLayoutPanel4.Controls.Add(Me.XmlTextbox44, 0, 0)
            Me.TableLayoutPanel4.Controls.Add(Me.XmlCheckbox3, 0, 1)
            Me.TableLayoutPanel4.Controls.Add(Me.XmlTextbox45, 0, 2)
            Me.TableLayoutPanel4.Controls.Add(Me.XmlCheckbox4, 0, 3)
            Me.TableLayoutPanel4.Controls.Add(Me.XmlTextbox46, 0, 4)
            Me.TableLayoutPanel4.Controls.Add(Me.XmlTextbox47, 0, 5)
            Me.TableLayoutPanel4.Controls.Add(Me.XmlCheckbox7, 0, 6)
            Me.TableLayoutPanel4.Controls.Add(Me.XmlTextbox48, 0, 7)
            Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Top
            Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 20)
            Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
            Me.TableLayoutPanel4.RowCount = 9
            Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
            ' Same 300 by 219 as tblSide1Modelling.
            Me.TableLayoutPanel4.Size = New System.Drawing.Size(300, 219)
            Me.TableLayoutPanel4.TabIndex = 1
            '
            'XmlTextbox43
            '
            Me.XmlTextbox43.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox43.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox43.ControlFontBold = False
            Me.XmlTextbox43.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox43.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox43.DesignLabelText = "Label1"
            Me.XmlTextbox43.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox43.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox43.ForceVisible = False
            Me.XmlTextbox43.LabelWidth = 200
            ' 195, the same row 8 position as XmlTextbox14.
            Me.XmlTextbox43.Location = New System.Drawing.Point(0, 195)
            Me.XmlTextbox43.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox43.Name = "XmlTextbox43"
            Me.XmlTextbox43.ShowUnits = True
            Me.XmlTextbox43.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox43.TabIndex = 100
            ' Side 2 twin of XmlTextbox14.
            Me.XmlTextbox43.Tag = "LIST:LINK/Side[ID='2']/Modelling/ExcessGapAcceptingPenalty"
            '
            'XmlTextbox44
            '
            Me.XmlTextbox44.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox44.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox44.ControlFontBold = False
            Me.XmlTextbox44.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox44.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox44.DesignLabelText = "Label1"
            Me.XmlTextbox44.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox44.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox44.ForceVisible = False
            Me.XmlTextbox44.LabelWidth = 200
            Me.XmlTextbox44.Location = New System.Drawing.Point(0, 0)
            Me.XmlTextbox44.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox44.Name = "XmlTextbox44"
            Me.XmlTextbox44.ShowUnits = True
            Me.XmlTextbox44.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox44.TabIndex = 91
            ' Side 2 twin of XmlTextbox12, in row 0.
            Me.XmlTextbox44.Tag = "LIST:LINK/Side[ID='2']/Modelling/DelayWeighting"
            '
            'XmlCheckbox3
            '
            Me.XmlCheckbox3.BackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox3.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox3.ControlFontBold = False
            Me.XmlCheckbox3.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlCheckbox3.ControlForeColor = System.Drawing.Color.Black
            Me.XmlCheckbox3.DesignLabelText = "Label1"
            Me.XmlCheckbox3.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlCheckbox3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlCheckbox3.ForceVisible = False
            Me.XmlCheckbox3.LabelWidth = 200
            ' Row 1 at 24, under row 0's text field.
            Me.XmlCheckbox3.Location = New System.Drawing.Point(0, 24)
            Me.XmlCheckbox3.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlCheckbox3.Name = "XmlCheckbox3"
            Me.XmlCheckbox3.ShowUnits = True
            Me.XmlCheckbox3.Size = New System.Drawing.Size(300, 25)
            Me.XmlCheckbox3.TabIndex = 92
            ' Side 2 twin of XmlCheckbox2.
            Me.XmlCheckbox3.Tag = "LIST:LINK/Side[ID='2']/Modelling/ExcludeFromResultsCalculation"
            '
            'XmlTextbox45
            '
            Me.XmlTextbox45.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox45.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox45.ControlFontBold = False
            Me.XmlTextbox45.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox45.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox45.DesignLabelText = "Label1"
            Me.XmlTextbox45.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox45.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox45.ForceVisible = False
            Me.XmlTextbox45.LabelWidth = 200
            ' 49 = 24 + 25.
            Me.XmlTextbox45.Location = New System.Drawing.Point(0, 49)
            Me.XmlTextbox45.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox45.Name = "XmlTextbox45"
            Me.XmlTextbox45.ShowUnits = True
            Me.XmlTextbox45.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox45.TabIndex = 93
            ' Side 2 twin of XmlTextbox13.
            Me.XmlTextbox45.Tag = "LIST:LINK/Side[ID='2']/Modelling/MaxQueueStorage"
            '
            'XmlCheckbox4
            '
            Me.XmlCheckbox4.BackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox4.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox4.ControlFontBold = False
            Me.XmlCheckbox4.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlCheckbox4.ControlForeColor = System.Drawing.Color.Black
            Me.XmlCheckbox4.DesignLabelText = "Label1"
            Me.XmlCheckbox4.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlCheckbox4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlCheckbox4.ForceVisible = False
            Me.XmlCheckbox4.LabelWidth = 200
            ' 73 = 49 + 24.
            Me.XmlCheckbox4.Location = New System.Drawing.Point(0, 73)
            Me.XmlCheckbox4.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlCheckbox4.Name = "XmlCheckbox4"
            Me.XmlCheckbox4.ShowUnits = True
            Me.XmlCheckbox4.Size = New System.Drawing.Size(300, 25)
            Me.XmlCheckbox4.TabIndex = 94
            ' Side 2 twin of XmlCheckbox5. It sits above QueueLimit in row 4.
            Me.XmlCheckbox4.Tag = "LIST:LINK/Side[ID='2']/Modelling/HasQueueLimit"
            '
            'XmlTextbox46
            '
            Me.XmlTextbox46.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox46.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox46.ControlFontBold = False
            Me.XmlTextbox46.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox46.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox46.DesignLabelText = "Label1"
            Me.XmlTextbox46.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox46.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox46.ForceVisible = False
            Me.XmlTextbox46.LabelWidth = 200
            ' 98 = 73 + 25.
            Me.XmlTextbox46.Location = New System.Drawing.Point(0, 98)
            Me.XmlTextbox46.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox46.Name = "XmlTextbox46"
            Me.XmlTextbox46.ShowUnits = True
            Me.XmlTextbox46.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox46.TabIndex = 96
            ' Side 2 twin of XmlTextbox5.
            Me.XmlTextbox46.Tag = "LIST:LINK/Side[ID='2']/Modelling/QueueLimit"
            '
            'XmlTextbox47
            '
            Me.XmlTextbox47.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox47.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox47.ControlFontBold = False
            Me.XmlTextbox47.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox47.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox47.DesignLabelText = "Label1"
            Me.XmlTextbox47.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox47.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox47.ForceVisible = False
            Me.XmlTextbox47.LabelWidth = 200
            ' 122 = 98 + 24.
            Me.XmlTextbox47.Location = New System.Drawing.Point(0, 122)
            Me.XmlTextbox47.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox47.Name = "XmlTextbox47"
            Me.XmlTextbox47.ShowUnits = True
            Me.XmlTextbox47.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox47.TabIndex = 97
            ' Side 2 twin of XmlTextbox6.
            Me.XmlTextbox47.Tag = "LIST:LINK/Side[ID='2']/Modelling/ExcessQueuePenalty"
            '
            'XmlCheckbox7
            '
            Me.XmlCheckbox7.BackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox7.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox7.ControlFontBold = False
            Me.XmlCheckbox7.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlCheckbox7.ControlForeColor = System.Drawing.Color.Black
            Me.XmlCheckbox7.DesignLabelText = "Label1"
            Me.XmlCheckbox7.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlCheckbox7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlCheckbox7.ForceVisible = False
            Me.XmlCheckbox7.LabelWidth = 200
            ' 146 = 122 + 24.
            Me.XmlCheckbox7.Location = New System.Drawing.Point(0, 146)
            Me.XmlCheckbox7.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlCheckbox7.Name = "XmlCheckbox7"
            Me.XmlCheckbox7.ShowUnits = True
            Me.XmlCheckbox7.Size = New System.Drawing.Size(300, 25)
            Me.XmlCheckbox7.TabIndex = 98
            ' Side 2 twin of XmlCheckbox6. It sits above GapAcceptingLimit in row 7.
            Me.XmlCheckbox7.Tag = "LIST:LINK/Side[ID='2']/Modelling/HasPedGapAcceptingPenalty"
            '
            'XmlTextbox48
            '
            Me.XmlTextbox48.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox48.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox48.ControlFontBold = False
            Me.XmlTextbox48.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox48.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox48.DesignLabelText = "Label1"
            Me.XmlTextbox48.Dock = System.Windows.Forms.DockStyle.Top
            Me.XmlTextbox48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox48.ForceVisible = False
            Me.XmlTextbox48.LabelWidth = 200
            ' 171 = 146 + 25.
            Me.XmlTextbox48.Location = New System.Drawing.Point(0, 171)
            Me.XmlTextbox48.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox48.Name = "XmlTextbox48"
            Me.XmlTextbox48.ShowUnits = True
            Me.XmlTextbox48.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox48.TabIndex = 99
            ' Side 2 twin of XmlTextbox7.
            Me.XmlTextbox48.Tag = "LIST:LINK/Side[ID='2']/Modelling/GapAcceptingLimit"
            '
            'tabSignals
            '
            Me.tabSignals.Controls.Add(Me.tblSignals)
            ' tblSignals and lblNotSignalled both dock Fill over the whole page. Whichever is
            ' higher in the z-order covers the other. Only one should be visible at a time, or the
            ' label hides the signal fields, or the reverse.
            Me.tabSignals.Controls.Add(Me.lblNotSignalled)
            Me.tabSignals.Location = New System.Drawing.Point(4, 28)
            Me.tabSignals.Name = "tabSignals"
            Me.tabSignals.Size = New System.Drawing.Size(637, 253)
            Me.tabSignals.TabIndex = 12
            ' SelectPedestrianItem opens this page for a PedestrianCrossingSignals item.
            Me.tabSignals.Text = "Signals"
            Me.tabSignals.UseVisualStyleBackColor = True
            '
            'tblSignals
            '
            Me.tblSignals.ColumnCount = 2
            ' Two 50% columns, but GroupBox8 is the one control placed, in column 0; column 1
            ' stays empty.
            Me.tblSignals.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tblSignals.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tblSignals.Controls.Add(Me.GroupBox8, 0, 0)
            ' tblSignals fills the page. It was added to tabSignals before lblNotSignalled, so it
            ' is in front of the label while both are visible.
            Me.tblSignals.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tblSignals.Location = New System.Drawing.Point(0, 0)
            ' Docked Fill, this 8 px margin has no effect; the 8 px padding set below is what
            ' moves the group.
            Me.tblSignals.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
            Me.tblSignals.Name = "tblSignals"
            ' 8 px padding plus GroupBox8's 3 px margin puts the group at y = 11, matching the
            ' other tabs' first group.
            Me.tblSignals.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
            ' Two AutoSize rows: row 0 holds GroupBox8 and row 1 nothing.
            Me.tblSignals.RowCount = 2
            Me.tblSignals.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSignals.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSignals.Size = New System.Drawing.Size(637, 253)
            Me.tblSignals.TabIndex = 1
            '
            'GroupBox8
            '
            Me.GroupBox8.AutoSize = True
            Me.GroupBox8.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.GroupBox8.Controls.Add(Me.tblGeneralSignals)
            ' Dock Top across column 0: 318 - 3 - 3 = 312.
            Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Top
            Me.GroupBox8.Location = New System.Drawing.Point(3, 11)
            Me.GroupBox8.Name = "GroupBox8"
            Me.GroupBox8.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
            ' 312 by 155: 20 + 132 + 3 = 155.
            Me.GroupBox8.Size = New System.Drawing.Size(312, 155)
            Me.GroupBox8.TabIndex = 103
            Me.GroupBox8.TabStop = False
            '
            'tblGeneralSignals
            '
            Me.tblGeneralSignals.AutoSize = True
            Me.tblGeneralSignals.ColumnCount = 1
            Me.tblGeneralSignals.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' Rows 1 to 5 are filled and row 0 is left empty, so it collapses. That is why
            ' XmlTextbox1, placed in row 1, sits at y = 0.
            Me.tblGeneralSignals.Controls.Add(Me.chkLinkPhase2, 0, 4)
            Me.tblGeneralSignals.Controls.Add(Me.btnViewControllerStream, 0, 5)
            Me.tblGeneralSignals.Controls.Add(Me.XmlTextbox1, 0, 1)
            Me.tblGeneralSignals.Controls.Add(Me.XmlCheckbox1, 0, 3)
            Me.tblGeneralSignals.Controls.Add(Me.XmlTextbox2, 0, 2)
            ' Dock Top keeps the table at its own 132 px height.
            Me.tblGeneralSignals.Dock = System.Windows.Forms.DockStyle.Top
            Me.tblGeneralSignals.Location = New System.Drawing.Point(3, 20)
            Me.tblGeneralSignals.Name = "tblGeneralSignals"
            ' RowCount 6 covers rows 0 to 5.
            Me.tblGeneralSignals.RowCount = 6
            Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle())
            ' 132 = 24 (row 1) + 24 (row 2) + 25 (checkbox, row 3) + 24 (row 4) + 35 (button row:
            ' 29 px button plus 3 px margins above and below).
            Me.tblGeneralSignals.Size = New System.Drawing.Size(306, 132)
            Me.tblGeneralSignals.TabIndex = 82
            '
            'chkLinkPhase2
            '
            Me.chkLinkPhase2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.chkLinkPhase2.BackColor = System.Drawing.Color.Transparent
            Me.chkLinkPhase2.ControlBackColor = System.Drawing.Color.Transparent
            Me.chkLinkPhase2.ControlFontBold = False
            Me.chkLinkPhase2.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.chkLinkPhase2.ControlForeColor = System.Drawing.Color.Black
            Me.chkLinkPhase2.DesignLabelText = "Label1"
            Me.chkLinkPhase2.ForceVisible = False
            Me.chkLinkPhase2.LabelWidth = 120
            ' Row 4 starts at 73 = 24 + 24 + 25.
            Me.chkLinkPhase2.Location = New System.Drawing.Point(0, 73)
            Me.chkLinkPhase2.Margin = New System.Windows.Forms.Padding(0)
            Me.chkLinkPhase2.Name = "chkLinkPhase2"
            Me.chkLinkPhase2.ShowUnits = True
            ' 306 wide, the full column of this table.
            Me.chkLinkPhase2.Size = New System.Drawing.Size(306, 24)
            ' TabIndex 7 is the lowest in this table, so this row 4 field is reached first.
            ' Keyboard order runs rows 4, 1, 2, 3, then the button.
            Me.chkLinkPhase2.TabIndex = 7
            ' Declared as FrameworkGui.Controls.XmlFields.XMLTextbox, not a checkbox type. Its Tag ties it to
            ' Signals/Phase2.
            Me.chkLinkPhase2.Tag = "LIST:LINK/Signals/Phase2"
            '
            'btnViewControllerStream
            '
            Me.btnViewControllerStream.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            ' The button image comes from the shared UiResources class, as the grid buttons' image
            ' does.
            Me.btnViewControllerStream.Image = GuiResources.UiResources.btn_Signals
            ' Anchored Bottom and Right in a 306 px column, the button sits at 306 - 3 (margin) -
            ' 101 (width) = 202. y = 100 is the row 5 start (97) plus its 3 px top margin.
            Me.btnViewControllerStream.Location = New System.Drawing.Point(202, 100)
            Me.btnViewControllerStream.Name = "btnViewControllerStream"
            ' 101 by 29. 100 + 29 + 3 = 132, the table's height.
            Me.btnViewControllerStream.Size = New System.Drawing.Size(101, 29)
            ' TabIndex 104 makes the button last in this table.
            Me.btnViewControllerStream.TabIndex = 104
            ' The leading spaces are part of the text. They push the words clear of the image
            ' drawn before them, so trimming them makes the text crowd the icon.
            Me.btnViewControllerStream.Text = "     Signals..."
            ' ImageBeforeText lays the image out to the left of the text instead of overlapping
            ' the two.
            Me.btnViewControllerStream.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
            Me.btnViewControllerStream.UseVisualStyleBackColor = True
            '
            'XmlTextbox1
            '
            Me.XmlTextbox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox1.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox1.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox1.ControlFontBold = False
            Me.XmlTextbox1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox1.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox1.DesignLabelText = "Label1"
            Me.XmlTextbox1.ForceVisible = False
            Me.XmlTextbox1.LabelWidth = 120
            ' Row 1 at y 0, because the empty row 0 collapses.
            Me.XmlTextbox1.Location = New System.Drawing.Point(0, 0)
            Me.XmlTextbox1.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox1.Name = "XmlTextbox1"
            Me.XmlTextbox1.ShowUnits = True
            Me.XmlTextbox1.Size = New System.Drawing.Size(306, 24)
            ' TabIndex 8: second in keyboard order, after Phase2 in row 4.
            Me.XmlTextbox1.TabIndex = 8
            ' OpenControllerStream shows selectedCrossing.Signals.ControllerStream.Value in its
            ' missing-stream message; this field carries the Signals/ControllerStream path.
            Me.XmlTextbox1.Tag = "LIST:LINK/Signals/ControllerStream"
            '
            'XmlCheckbox1
            '
            Me.XmlCheckbox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlCheckbox1.BackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox1.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlCheckbox1.ControlFontBold = False
            Me.XmlCheckbox1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlCheckbox1.ControlForeColor = System.Drawing.Color.Black
            Me.XmlCheckbox1.DesignLabelText = "Label1"
            ' Regular Tahoma here. The three text fields in this table set no Font and draw bold
            ' from tabControlMain through GroupBox8.
            Me.XmlCheckbox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlCheckbox1.ForceVisible = False
            Me.XmlCheckbox1.LabelWidth = 120
            ' Row 3 starts at 48 = 24 + 24.
            Me.XmlCheckbox1.Location = New System.Drawing.Point(0, 48)
            Me.XmlCheckbox1.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlCheckbox1.Name = "XmlCheckbox1"
            Me.XmlCheckbox1.ShowUnits = True
            ' 25 px, so row 4 starts at 73, not 72.
            Me.XmlCheckbox1.Size = New System.Drawing.Size(306, 25)
            Me.XmlCheckbox1.TabIndex = 10
            ' Phase2Enabled (checkbox, row 3) sits directly above Phase2 (row 4), so the flag and
            ' the value it names read together.
            Me.XmlCheckbox1.Tag = "LIST:LINK/Signals/Phase2Enabled"
            '
            'XmlTextbox2
            '
            Me.XmlTextbox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox2.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox2.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox2.ControlFontBold = False
            Me.XmlTextbox2.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox2.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox2.DesignLabelText = "Label1"
            Me.XmlTextbox2.ForceVisible = False
            Me.XmlTextbox2.LabelWidth = 120
            ' Row 2 at 24.
            Me.XmlTextbox2.Location = New System.Drawing.Point(0, 24)
            Me.XmlTextbox2.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox2.Name = "XmlTextbox2"
            Me.XmlTextbox2.ShowUnits = True
            Me.XmlTextbox2.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox2.TabIndex = 9
            ' Phase sits in row 2, above Phase2Enabled and Phase2.
            Me.XmlTextbox2.Tag = "LIST:LINK/Signals/Phase"
            '
            'lblNotSignalled
            '
            Me.lblNotSignalled.Dock = System.Windows.Forms.DockStyle.Fill
            ' With no GraphicsUnit given, the size is in points, the same unit the other fonts
            ' here state outright.
            Me.lblNotSignalled.Font = New System.Drawing.Font("Tahoma", 11.25!)
            Me.lblNotSignalled.Location = New System.Drawing.Point(0, 0)
            Me.lblNotSignalled.Name = "lblNotSignalled"
            ' 637 by 253 at design time; Fill resizes it with the page.
            Me.lblNotSignalled.Size = New System.Drawing.Size(637, 253)
            Me.lblNotSignalled.TabIndex = 0
            Me.lblNotSignalled.Text = "Link is not Signal Controlled"
            ' MiddleCenter centres the text on the whole page. Nothing in this method decides
            ' whether this label or tblSignals is the one in view.
            Me.lblNotSignalled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'tabConflicts
            '
            Me.tabConflicts.Controls.Add(Me.Panel5)
            Me.tabConflicts.Location = New System.Drawing.Point(4, 28)
            Me.tabConflicts.Name = "tabConflicts"
            Me.tabConflicts.Size = New System.Drawing.Size(637, 253)
            Me.tabConflicts.TabIndex = 10
            ' SelectPedestrianItem opens this page for a PedestrianCrossingConflicts or a
            ' ConflictsConflict item.
            Me.tabConflicts.Text = "Conflicts"
            Me.tabConflicts.UseVisualStyleBackColor = True
            '
            'Panel5
            '
            Me.Panel5.Controls.Add(Me.tblConflicts)
            ' As on the Signals page, tblConflicts and lblNotGiveWay2 both fill Panel5 and cover
            ' each other. Only one should be visible at a time.
            Me.Panel5.Controls.Add(Me.lblNotGiveWay2)
            ' Panel5 fills the page, and its two children both fill Panel5 in turn.
            Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Panel5.Location = New System.Drawing.Point(0, 0)
            Me.Panel5.Name = "Panel5"
            Me.Panel5.Size = New System.Drawing.Size(637, 253)
            Me.Panel5.TabIndex = 82
            '
            'tblConflicts
            '
            Me.tblConflicts.ColumnCount = 3
            ' Same geometry as tblConnectors. The percent columns share 637 - 237 = 400 px, so the
            ' delete button again lands at x = 185 + 3 = 188.
            Me.tblConflicts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.25!))
            Me.tblConflicts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 53.75!))
            Me.tblConflicts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 237.0!))
            ' The buttons take columns 0 and 1 of row 1, as on the connectors page.
            Me.tblConflicts.Controls.Add(Me.btnAddConflict, 0, 1)
            Me.tblConflicts.Controls.Add(Me.btnDelConflict, 1, 1)
            Me.tblConflicts.Controls.Add(Me.dgvConflicts, 0, 0)
            ' tblConflicts was added to Panel5 before lblNotGiveWay2, so it is in front of the
            ' label while both are visible.
            Me.tblConflicts.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tblConflicts.Location = New System.Drawing.Point(0, 0)
            Me.tblConflicts.Name = "tblConflicts"
            Me.tblConflicts.RowCount = 2
            ' Same 100% grid row over a fixed 34 px button row as tblConnectors.
            Me.tblConflicts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tblConflicts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
            Me.tblConflicts.Size = New System.Drawing.Size(637, 253)
            Me.tblConflicts.TabIndex = 63
            '
            'btnAddConflict
            '
            Me.btnAddConflict.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnAddConflict.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' Same shared image as the connector buttons.
            Me.btnAddConflict.Image = GuiResources.UiResources.AddTableHS
            Me.btnAddConflict.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            ' Row 1 starts at 219; adding the 3 px margin gives 222.
            Me.btnAddConflict.Location = New System.Drawing.Point(3, 222)
            Me.btnAddConflict.Name = "btnAddConflict"
            ' 121 px wide, 13 less than btnAddConnector's 134.
            Me.btnAddConflict.Size = New System.Drawing.Size(121, 28)
            Me.btnAddConflict.TabIndex = 74
            Me.btnAddConflict.Text = "Add New Conflict"
            Me.btnAddConflict.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            Me.btnAddConflict.UseVisualStyleBackColor = True
            '
            'btnDelConflict
            '
            Me.btnDelConflict.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnDelConflict.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnDelConflict.Image = GuiResources.UiResources.AddTableHS
            Me.btnDelConflict.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            ' x 188 = 185 + 3, as for btnDelConnector.
            Me.btnDelConflict.Location = New System.Drawing.Point(188, 222)
            Me.btnDelConflict.Name = "btnDelConflict"
            ' 153 wide: from x 188 to 341, inside column 1.
            Me.btnDelConflict.Size = New System.Drawing.Size(153, 28)
            Me.btnDelConflict.TabIndex = 75
            Me.btnDelConflict.Text = "Delete Selected Conflict"
            Me.btnDelConflict.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            Me.btnDelConflict.UseVisualStyleBackColor = True
            '
            'dgvConflicts
            '
            Me.dgvConflicts.AllowProgramUpdates = True
            Me.dgvConflicts.AllowShowTotalRow = True
            ' The grid spans all three columns of row 0. The buttons share row 1.
            Me.tblConflicts.SetColumnSpan(Me.dgvConflicts, 3)
            Me.dgvConflicts.DisplayBreadcrumb = True
            Me.dgvConflicts.DisplayBreadcrumbDepth = 0
            ' Fills row 0 across all three columns, less 3 px margins.
            Me.dgvConflicts.Dock = System.Windows.Forms.DockStyle.Fill
            Me.dgvConflicts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dgvConflicts.IncludeTotalsInCopyPaste = True
            Me.dgvConflicts.Location = New System.Drawing.Point(3, 3)
            Me.dgvConflicts.Name = "dgvConflicts"
            ' 631 by 213, the same as dgvConnectors.
            Me.dgvConflicts.Size = New System.Drawing.Size(631, 213)
            ' TabIndex 65, ahead of the buttons at 74 and 75.
            Me.dgvConflicts.TabIndex = 65
            Me.dgvConflicts.TableMode = False
            '
            'lblNotGiveWay2
            '
            Me.lblNotGiveWay2.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblNotGiveWay2.Font = New System.Drawing.Font("Tahoma", 11.25!)
            Me.lblNotGiveWay2.Location = New System.Drawing.Point(0, 0)
            Me.lblNotGiveWay2.Name = "lblNotGiveWay2"
            Me.lblNotGiveWay2.Size = New System.Drawing.Size(637, 253)
            Me.lblNotGiveWay2.TabIndex = 0
            Me.lblNotGiveWay2.Text = "Link is not Give Way"
            ' Centred like lblNotSignalled.
            Me.lblNotGiveWay2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'tabResults1
            '
            Me.tabResults1.Controls.Add(Me.tblSide1Results)
            Me.tabResults1.Location = New System.Drawing.Point(4, 28)
            Me.tabResults1.Name = "tabResults1"
            Me.tabResults1.Size = New System.Drawing.Size(637, 253)
            Me.tabResults1.TabIndex = 11
            ' SelectPedestrianItem picks this page for an item under a SideResults whose Side is
            ' first in its parent's Sides list.
            Me.tabResults1.Text = "Side 1 Results"
            Me.tabResults1.UseVisualStyleBackColor = True
            '
            'tblSide1Results
            '
            Me.tblSide1Results.ColumnCount = 2
            ' Two 50% columns of 318.5 px each at the default width.
            Me.tblSide1Results.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tblSide1Results.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            ' The group on the right is added first, in column 1. Screen position comes from the
            ' column argument, not the Add order.
            Me.tblSide1Results.Controls.Add(Me.grpSide1Results2, 1, 0)
            Me.tblSide1Results.Controls.Add(Me.grpSide1Results1, 0, 0)
            Me.tblSide1Results.Controls.Add(Me.TableLayoutPanel8, 0, 1)
            ' Fills the page. The Margin of 0 below has no effect while the table is docked Fill.
            Me.tblSide1Results.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tblSide1Results.Location = New System.Drawing.Point(0, 0)
            Me.tblSide1Results.Margin = New System.Windows.Forms.Padding(0)
            Me.tblSide1Results.Name = "tblSide1Results"
            ' The 8 px top padding lowers both groups. grpSide1Results1 starts at 8 + 6 = 14.
            Me.tblSide1Results.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
            Me.tblSide1Results.RowCount = 2
            ' Row 0 takes what the fixed 41 px link row leaves after the 8 px top padding: 253 - 8
            ' - 41 = 204. The links table therefore starts at 8 + 204 + 3 (margin) = 215 and is 41
            ' - 6 = 35 high.
            Me.tblSide1Results.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tblSide1Results.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 41.0!))
            Me.tblSide1Results.Size = New System.Drawing.Size(637, 253)
            Me.tblSide1Results.TabIndex = 5
            '
            'grpSide1Results2
            '
            Me.grpSide1Results2.AutoSize = True
            Me.grpSide1Results2.Controls.Add(Me.TableLayoutPanel6)
            ' Dock Top across column 1: 634 - 328 = 306.
            Me.grpSide1Results2.Dock = System.Windows.Forms.DockStyle.Top
            Me.grpSide1Results2.Location = New System.Drawing.Point(328, 14)
            ' x = 328 is the 318 px first column plus this 10 px left margin. y = 14 is the 8 px
            ' padding plus the 6 px top margin.
            Me.grpSide1Results2.Margin = New System.Windows.Forms.Padding(10, 6, 3, 3)
            Me.grpSide1Results2.Name = "grpSide1Results2"
            Me.grpSide1Results2.Size = New System.Drawing.Size(306, 116)
            ' TabIndex 1: the right group comes second in keyboard order.
            Me.grpSide1Results2.TabIndex = 1
            Me.grpSide1Results2.TabStop = False
            Me.grpSide1Results2.Text = "Results"
            '
            'TableLayoutPanel6
            '
            Me.TableLayoutPanel6.AutoSize = True
            Me.TableLayoutPanel6.ColumnCount = 1
            Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' Rows 1 to 4 are used and row 0 is left empty, so it collapses. MeanMaxQueue, placed
            ' in row 1, is at y = 0, and the table is 4 x 24 = 96 high.
            Me.TableLayoutPanel6.Controls.Add(Me.XmlTextbox15, 0, 4)
            Me.TableLayoutPanel6.Controls.Add(Me.XmlTextbox17, 0, 1)
            Me.TableLayoutPanel6.Controls.Add(Me.XmlTextbox18, 0, 2)
            Me.TableLayoutPanel6.Controls.Add(Me.XmlTextbox19, 0, 3)
            ' Dock Top holds the table at its own 96 px height.
            Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Top
            ' y 17: this group keeps the default 3 px padding, three less than the 6 px of the
            ' input groups, whose tables start at 20.
            Me.TableLayoutPanel6.Location = New System.Drawing.Point(3, 17)
            Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
            ' RowCount 5 covers rows 0 to 4.
            Me.TableLayoutPanel6.RowCount = 5
            Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
            ' 300 = 306 - 3 - 3.
            Me.TableLayoutPanel6.Size = New System.Drawing.Size(300, 96)
            Me.TableLayoutPanel6.TabIndex = 5
            '
            'XmlTextbox15
            '
            Me.XmlTextbox15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox15.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox15.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox15.ControlFontBold = False
            Me.XmlTextbox15.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox15.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox15.DesignLabelText = "Label1"
            ' Each side 1 results field sets Regular Tahoma.
            Me.XmlTextbox15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox15.ForceVisible = False
            ' LabelWidth 220 on every results field, the widest on this screen.
            Me.XmlTextbox15.LabelWidth = 220
            ' Row 4 at 72 = 3 x 24.
            Me.XmlTextbox15.Location = New System.Drawing.Point(0, 72)
            Me.XmlTextbox15.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox15.Name = "XmlTextbox15"
            Me.XmlTextbox15.ShowUnits = True
            Me.XmlTextbox15.Size = New System.Drawing.Size(300, 24)
            ' TabIndex 1 to 4 follow rows 1 to 4 in this table.
            Me.XmlTextbox15.TabIndex = 4
            ' The string is joined with & before use; the split in the source does not change the
            ' path. When editing it, the two halves must still join to the full name, here
            ' PerformanceIndex.
            Me.XmlTextbox15.Tag = "LIST:LINK/Side[ID='1']/Results[@TimeSegment='1']/PedestrianSummary/PerformanceIn" &
        "dex"
            '
            'XmlTextbox17
            '
            Me.XmlTextbox17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox17.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox17.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox17.ControlFontBold = False
            Me.XmlTextbox17.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox17.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox17.DesignLabelText = "Label1"
            Me.XmlTextbox17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox17.ForceVisible = False
            Me.XmlTextbox17.LabelWidth = 220
            ' Row 1 at y 0, with the empty row 0 above it taking no height.
            Me.XmlTextbox17.Location = New System.Drawing.Point(0, 0)
            Me.XmlTextbox17.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox17.Name = "XmlTextbox17"
            Me.XmlTextbox17.ShowUnits = True
            Me.XmlTextbox17.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox17.TabIndex = 1
            ' Every results field on both results tabs reads Results[@TimeSegment='1']. These tabs
            ' show that time segment alone.
            Me.XmlTextbox17.Tag = "LIST:LINK/Side[ID='1']/Results[@TimeSegment='1']/PedestrianSummary/MeanMaxQueue"
            '
            'XmlTextbox18
            '
            Me.XmlTextbox18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox18.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox18.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox18.ControlFontBold = False
            Me.XmlTextbox18.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox18.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox18.DesignLabelText = "Label1"
            Me.XmlTextbox18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox18.ForceVisible = False
            Me.XmlTextbox18.LabelWidth = 220
            ' Row 2 at 24.
            Me.XmlTextbox18.Location = New System.Drawing.Point(0, 24)
            Me.XmlTextbox18.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox18.Name = "XmlTextbox18"
            Me.XmlTextbox18.ShowUnits = True
            Me.XmlTextbox18.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox18.TabIndex = 2
            ' The two literals join to the path ending PedestrianSummary/FlowDuringGapAccepting.
            Me.XmlTextbox18.Tag = "LIST:LINK/Side[ID='1']/Results[@TimeSegment='1']/PedestrianSummary/FlowDuringGap" &
        "Accepting"
            '
            'XmlTextbox19
            '
            Me.XmlTextbox19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox19.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox19.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox19.ControlFontBold = False
            Me.XmlTextbox19.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox19.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox19.DesignLabelText = "Label1"
            Me.XmlTextbox19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox19.ForceVisible = False
            Me.XmlTextbox19.LabelWidth = 220
            ' Row 3 at 48.
            Me.XmlTextbox19.Location = New System.Drawing.Point(0, 48)
            Me.XmlTextbox19.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox19.Name = "XmlTextbox19"
            Me.XmlTextbox19.ShowUnits = True
            Me.XmlTextbox19.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox19.TabIndex = 3
            ' The two literals join to the path ending PedestrianSummary/WeightedCostOfDelay.
            Me.XmlTextbox19.Tag = "LIST:LINK/Side[ID='1']/Results[@TimeSegment='1']/PedestrianSummary/WeightedCostOf" &
        "Delay"
            '
            'grpSide1Results1
            '
            Me.grpSide1Results1.AutoSize = True
            Me.grpSide1Results1.Controls.Add(Me.TableLayoutPanel7)
            ' Dock Top across column 0: 318 - 3 - 3 = 312.
            Me.grpSide1Results1.Dock = System.Windows.Forms.DockStyle.Top
            ' (3, 14): a 3 px left margin; on top, the 8 px padding plus the 6 px top margin.
            Me.grpSide1Results1.Location = New System.Drawing.Point(3, 14)
            Me.grpSide1Results1.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.grpSide1Results1.Name = "grpSide1Results1"
            Me.grpSide1Results1.Size = New System.Drawing.Size(312, 140)
            ' TabIndex 0, so the left results group is visited first.
            Me.grpSide1Results1.TabIndex = 0
            Me.grpSide1Results1.TabStop = False
            Me.grpSide1Results1.Text = "Results"
            '
            'TableLayoutPanel7
            '
            Me.TableLayoutPanel7.AutoSize = True
            Me.TableLayoutPanel7.ColumnCount = 1
            Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' DegreeOfSaturation, CalculatedFlowEnteringLTS and CalculatedSatFlow fill rows 0 to 2
            ' in Add order.
            Me.TableLayoutPanel7.Controls.Add(Me.XmlTextbox20, 0, 0)
            Me.TableLayoutPanel7.Controls.Add(Me.XmlTextbox21, 0, 1)
            Me.TableLayoutPanel7.Controls.Add(Me.XmlTextbox22, 0, 2)
            ' MeanDelayPerPCU is placed in row 4 and ActualGreen in row 3, so ActualGreen appears
            ' above it despite being added after. The side 2 table places its two twins the same
            ' way.
            Me.TableLayoutPanel7.Controls.Add(Me.XmlTextbox23, 0, 4)
            Me.TableLayoutPanel7.Controls.Add(Me.XmlTextbox24, 0, 3)
            ' Dock Top at its own 120 px height.
            Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Top
            ' y 17, as in grpSide1Results2.
            Me.TableLayoutPanel7.Location = New System.Drawing.Point(3, 17)
            Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
            ' Seven rows are declared but only rows 0 to 4 are filled. Rows 5 and 6 collapse,
            ' giving 5 x 24 = 120.
            Me.TableLayoutPanel7.RowCount = 7
            Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
            ' 306 = 312 - 3 - 3.
            Me.TableLayoutPanel7.Size = New System.Drawing.Size(306, 120)
            Me.TableLayoutPanel7.TabIndex = 12
            '
            'XmlTextbox20
            '
            Me.XmlTextbox20.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox20.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox20.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox20.ControlFontBold = False
            Me.XmlTextbox20.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox20.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox20.DesignLabelText = "Label1"
            Me.XmlTextbox20.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox20.ForceVisible = False
            Me.XmlTextbox20.LabelWidth = 220
            ' Row 0 at y 0.
            Me.XmlTextbox20.Location = New System.Drawing.Point(0, 0)
            Me.XmlTextbox20.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox20.Name = "XmlTextbox20"
            Me.XmlTextbox20.ShowUnits = True
            ' 306 wide, the width of this group's table, not the 300 of the right-hand group's
            ' table.
            Me.XmlTextbox20.Size = New System.Drawing.Size(306, 24)
            ' TabIndex 5 to 9 follow rows 0 to 4, so keyboard order runs top to bottom here.
            Me.XmlTextbox20.TabIndex = 5
            ' The two literals join to the path ending PedestrianSummary/DegreeOfSaturation.
            Me.XmlTextbox20.Tag = "LIST:LINK/Side[ID='1']/Results[@TimeSegment='1']/PedestrianSummary/DegreeOfSatura" &
        "tion"
            '
            'XmlTextbox21
            '
            Me.XmlTextbox21.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox21.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox21.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox21.ControlFontBold = False
            Me.XmlTextbox21.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox21.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox21.DesignLabelText = "Label1"
            Me.XmlTextbox21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox21.ForceVisible = False
            Me.XmlTextbox21.LabelWidth = 220
            ' Row 1 at 24.
            Me.XmlTextbox21.Location = New System.Drawing.Point(0, 24)
            Me.XmlTextbox21.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox21.Name = "XmlTextbox21"
            Me.XmlTextbox21.ShowUnits = True
            Me.XmlTextbox21.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox21.TabIndex = 6
            ' The two literals join to the path ending CalculatedFlowEnteringLTS.
            Me.XmlTextbox21.Tag = "LIST:LINK/Side[ID='1']/Results[@TimeSegment='1']/PedestrianSummary/CalculatedFlow" &
        "EnteringLTS"
            '
            'XmlTextbox22
            '
            Me.XmlTextbox22.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox22.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox22.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox22.ControlFontBold = False
            Me.XmlTextbox22.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox22.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox22.DesignLabelText = "Label1"
            Me.XmlTextbox22.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox22.ForceVisible = False
            Me.XmlTextbox22.LabelWidth = 220
            ' Row 2 at 48.
            Me.XmlTextbox22.Location = New System.Drawing.Point(0, 48)
            Me.XmlTextbox22.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox22.Name = "XmlTextbox22"
            Me.XmlTextbox22.ShowUnits = True
            Me.XmlTextbox22.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox22.TabIndex = 7
            ' The two literals join to the path ending CalculatedSatFlow.
            Me.XmlTextbox22.Tag = "LIST:LINK/Side[ID='1']/Results[@TimeSegment='1']/PedestrianSummary/CalculatedSatF" &
        "low"
            '
            'XmlTextbox23
            '
            Me.XmlTextbox23.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox23.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox23.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox23.ControlFontBold = False
            Me.XmlTextbox23.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox23.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox23.DesignLabelText = "Label1"
            Me.XmlTextbox23.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox23.ForceVisible = False
            Me.XmlTextbox23.LabelWidth = 220
            ' Row 4 at 96 = 4 x 24.
            Me.XmlTextbox23.Location = New System.Drawing.Point(0, 96)
            Me.XmlTextbox23.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox23.Name = "XmlTextbox23"
            Me.XmlTextbox23.ShowUnits = True
            Me.XmlTextbox23.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox23.TabIndex = 9
            ' Again split only in the source; the path ends in MeanDelayPerPCU.
            Me.XmlTextbox23.Tag = "LIST:LINK/Side[ID='1']/Results[@TimeSegment='1']/PedestrianSummary/MeanDelayPerPC" &
        "U"
            '
            'XmlTextbox24
            '
            Me.XmlTextbox24.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox24.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox24.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox24.ControlFontBold = False
            Me.XmlTextbox24.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox24.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox24.DesignLabelText = "Label1"
            Me.XmlTextbox24.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.XmlTextbox24.ForceVisible = False
            Me.XmlTextbox24.LabelWidth = 220
            ' Row 3 at 72.
            Me.XmlTextbox24.Location = New System.Drawing.Point(0, 72)
            Me.XmlTextbox24.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox24.Name = "XmlTextbox24"
            Me.XmlTextbox24.ShowUnits = True
            Me.XmlTextbox24.Size = New System.Drawing.Size(306, 24)
            ' TabIndex 8 puts ActualGreen, in row 3, before MeanDelayPerPCU at 9 in row 4.
            Me.XmlTextbox24.TabIndex = 8
            ' The ActualGreen path fits in a single literal.
            Me.XmlTextbox24.Tag = "LIST:LINK/Side[ID='1']/Results[@TimeSegment='1']/PedestrianSummary/ActualGreen"
            '
            'TableLayoutPanel8
            '
            Me.TableLayoutPanel8.ColumnCount = 3
            ' Spans both columns of the results table, so the link block runs the full 631 px
            ' width under both groups.
            Me.tblSide1Results.SetColumnSpan(Me.TableLayoutPanel8, 2)
            ' 48.48485 and 51.51515 are 16/33 and 17/33 of 100, so they sum to exactly 100. They
            ' share 631 - 265 = 366 px, about 177 and 189, so column 1 starts near x = 177. The
            ' second-column links sit at 177 + 3 = 180.
            Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.48485!))
            ' 51.51515% of 366 is about 188.5 px. With the fixed 265 px column, the three columns
            ' fill the 631 px table.
            Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.51515!))
            ' The fixed 265 px third column holds only the Advanced link, in row 1.
            Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 265.0!))
            ' Row 0 holds FlowsAndSignals and QueuesAndBlocking. Row 1 holds StopsAndDelays,
            ' JourneyTimes and Advanced.
            Me.TableLayoutPanel8.Controls.Add(Me.lnkSide1FlowsAndSignals, 0, 0)
            Me.TableLayoutPanel8.Controls.Add(Me.lnkSide1StopsAndDelays, 0, 1)
            Me.TableLayoutPanel8.Controls.Add(Me.lnkSide1Advanced, 2, 1)
            Me.TableLayoutPanel8.Controls.Add(Me.lnkSide1JourneyTimes, 1, 1)
            Me.TableLayoutPanel8.Controls.Add(Me.lnkSide1QueuesAndBlocking, 1, 0)
            ' Fills row 1 of tblSide1Results across both columns, less 3 px margins.
            Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TableLayoutPanel8.Location = New System.Drawing.Point(3, 215)
            Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
            Me.TableLayoutPanel8.RowCount = 2
            ' The rows are fixed at 17 and 27 px, 44 in all, while the table is 35 high. The
            ' second row gets only the 18 px left over.
            Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
            Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
            ' 631 = 637 - 3 - 3, and 35 = 41 - 3 - 3.
            Me.TableLayoutPanel8.Size = New System.Drawing.Size(631, 35)
            Me.TableLayoutPanel8.TabIndex = 2
            '
            'lnkSide1FlowsAndSignals
            '
            Me.lnkSide1FlowsAndSignals.AutoSize = True
            ' (3, 0): the cell origin plus a label's default 3 px left margin; the default top
            ' margin is 0.
            Me.lnkSide1FlowsAndSignals.Location = New System.Drawing.Point(3, 0)
            Me.lnkSide1FlowsAndSignals.Name = "lnkSide1FlowsAndSignals"
            ' 106 by 13 in bold; the side 2 copy measures 92 in regular.
            Me.lnkSide1FlowsAndSignals.Size = New System.Drawing.Size(106, 13)
            ' TabIndex 38 to 43 with 41 unused gives the order FlowsAndSignals, StopsAndDelays,
            ' JourneyTimes, Advanced, then QueuesAndBlocking, which is reached last though it sits
            ' at the top.
            Me.lnkSide1FlowsAndSignals.TabIndex = 38
            Me.lnkSide1FlowsAndSignals.TabStop = True
            Me.lnkSide1FlowsAndSignals.Text = "Flows And Signals"
            '
            'lnkSide1StopsAndDelays
            '
            Me.lnkSide1StopsAndDelays.AutoSize = True
            ' y 17: row 1 begins after the 17 px row 0.
            Me.lnkSide1StopsAndDelays.Location = New System.Drawing.Point(3, 17)
            Me.lnkSide1StopsAndDelays.Name = "lnkSide1StopsAndDelays"
            Me.lnkSide1StopsAndDelays.Size = New System.Drawing.Size(105, 13)
            Me.lnkSide1StopsAndDelays.TabIndex = 39
            Me.lnkSide1StopsAndDelays.TabStop = True
            Me.lnkSide1StopsAndDelays.Text = "Stops And Delays"
            '
            'lnkSide1Advanced
            '
            Me.lnkSide1Advanced.AutoSize = True
            ' x 368: the two percent columns round to 177 and 188, so column 2 begins at 365; the
            ' 3 px margin adds the rest.
            Me.lnkSide1Advanced.Location = New System.Drawing.Point(368, 17)
            Me.lnkSide1Advanced.Name = "lnkSide1Advanced"
            Me.lnkSide1Advanced.Size = New System.Drawing.Size(63, 13)
            Me.lnkSide1Advanced.TabIndex = 42
            Me.lnkSide1Advanced.TabStop = True
            Me.lnkSide1Advanced.Text = "Advanced"
            '
            'lnkSide1JourneyTimes
            '
            Me.lnkSide1JourneyTimes.AutoSize = True
            ' x 180 = 177 + 3, column 1's start plus the margin.
            Me.lnkSide1JourneyTimes.Location = New System.Drawing.Point(180, 17)
            Me.lnkSide1JourneyTimes.Name = "lnkSide1JourneyTimes"
            Me.lnkSide1JourneyTimes.Size = New System.Drawing.Size(90, 13)
            Me.lnkSide1JourneyTimes.TabIndex = 40
            Me.lnkSide1JourneyTimes.TabStop = True
            Me.lnkSide1JourneyTimes.Text = "Journey Times"
            '
            'lnkSide1QueuesAndBlocking
            '
            Me.lnkSide1QueuesAndBlocking.AutoSize = True
            ' Same column as JourneyTimes, in row 0.
            Me.lnkSide1QueuesAndBlocking.Location = New System.Drawing.Point(180, 0)
            Me.lnkSide1QueuesAndBlocking.Name = "lnkSide1QueuesAndBlocking"
            Me.lnkSide1QueuesAndBlocking.Size = New System.Drawing.Size(124, 13)
            Me.lnkSide1QueuesAndBlocking.TabIndex = 43
            Me.lnkSide1QueuesAndBlocking.TabStop = True
            Me.lnkSide1QueuesAndBlocking.Text = "Queues And Blocking"
            '
            'tabResults2
            '
            Me.tabResults2.Controls.Add(Me.tblSide2Results)
            Me.tabResults2.Location = New System.Drawing.Point(4, 28)
            Me.tabResults2.Name = "tabResults2"
            Me.tabResults2.Size = New System.Drawing.Size(637, 253)
            Me.tabResults2.TabIndex = 15
            ' SelectPedestrianItem picks this page for results under a Side that is not first in
            ' its parent's Sides list.
            Me.tabResults2.Text = "Side 2 Results"
            Me.tabResults2.UseVisualStyleBackColor = True
            '
            'tblSide2Results
            '
            Me.tblSide2Results.ColumnCount = 2
            Me.tblSide2Results.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.tblSide2Results.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            ' grpSide2Results2 goes in column 1, on the right, as on side 1.
            Me.tblSide2Results.Controls.Add(Me.grpSide2Results2, 1, 0)
            Me.tblSide2Results.Controls.Add(Me.grpSide2Results1, 0, 0)
            ' Same structure as tblSide1Results: groups in columns 1 and 0 of row 0, the link
            ' table spanning both columns of the fixed 41 px row 1.
            Me.tblSide2Results.Controls.Add(Me.tblSide2ResultsLinks, 0, 1)
            Me.tblSide2Results.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tblSide2Results.Location = New System.Drawing.Point(0, 0)
            Me.tblSide2Results.Margin = New System.Windows.Forms.Padding(0)
            Me.tblSide2Results.Name = "tblSide2Results"
            ' Same 8 px top padding as tblSide1Results.
            Me.tblSide2Results.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
            Me.tblSide2Results.RowCount = 2
            Me.tblSide2Results.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.tblSide2Results.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 41.0!))
            Me.tblSide2Results.Size = New System.Drawing.Size(637, 253)
            Me.tblSide2Results.TabIndex = 4
            '
            'grpSide2Results2
            '
            Me.grpSide2Results2.AutoSize = True
            Me.grpSide2Results2.Controls.Add(Me.tblSide2Results2)
            Me.grpSide2Results2.Dock = System.Windows.Forms.DockStyle.Top
            ' (328, 14): x is 318 + 10, and y is 8 + 6.
            Me.grpSide2Results2.Location = New System.Drawing.Point(328, 14)
            Me.grpSide2Results2.Margin = New System.Windows.Forms.Padding(10, 6, 3, 3)
            Me.grpSide2Results2.Name = "grpSide2Results2"
            Me.grpSide2Results2.Size = New System.Drawing.Size(306, 116)
            Me.grpSide2Results2.TabIndex = 1
            Me.grpSide2Results2.TabStop = False
            Me.grpSide2Results2.Text = "Results"
            '
            'tblSide2Results2
            '
            Me.tblSide2Results2.AutoSize = True
            Me.tblSide2Results2.ColumnCount = 1
            Me.tblSide2Results2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' Same row placement as TableLayoutPanel6 on side 1: row 0 empty, then MeanMaxQueue,
            ' FlowDuringGapAccepting, WeightedCostOfDelay, PerformanceIndex.
            Me.tblSide2Results2.Controls.Add(Me.XmlTextbox16, 0, 4)
            Me.tblSide2Results2.Controls.Add(Me.XmlTextbox30, 0, 1)
            Me.tblSide2Results2.Controls.Add(Me.XmlTextbox31, 0, 2)
            Me.tblSide2Results2.Controls.Add(Me.XmlTextbox32, 0, 3)
            Me.tblSide2Results2.Dock = System.Windows.Forms.DockStyle.Top
            Me.tblSide2Results2.Location = New System.Drawing.Point(3, 17)
            Me.tblSide2Results2.Name = "tblSide2Results2"
            Me.tblSide2Results2.RowCount = 5
            Me.tblSide2Results2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results2.RowStyles.Add(New System.Windows.Forms.RowStyle())
            ' 300 wide and 96 high, the same as TableLayoutPanel6.
            Me.tblSide2Results2.Size = New System.Drawing.Size(300, 96)
            Me.tblSide2Results2.TabIndex = 5
            '
            'XmlTextbox16
            '
            Me.XmlTextbox16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox16.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox16.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox16.ControlFontBold = False
            Me.XmlTextbox16.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox16.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox16.DesignLabelText = "Label1"
            ' This field sets no Font, so it draws in the bold Tahoma inherited from
            ' tabControlMain. The side 1 results fields set Regular; the other side 2 results
            ' fields set no Font either.
            Me.XmlTextbox16.ForceVisible = False
            Me.XmlTextbox16.LabelWidth = 220
            ' Row 4 at 72.
            Me.XmlTextbox16.Location = New System.Drawing.Point(0, 72)
            Me.XmlTextbox16.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox16.Name = "XmlTextbox16"
            Me.XmlTextbox16.ShowUnits = True
            Me.XmlTextbox16.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox16.TabIndex = 4
            ' The two literals join to the path ending PerformanceIndex, under Side[ID='2'].
            Me.XmlTextbox16.Tag = "LIST:LINK/Side[ID='2']/Results[@TimeSegment='1']/PedestrianSummary/PerformanceInd" &
        "ex"
            '
            'XmlTextbox30
            '
            Me.XmlTextbox30.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox30.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox30.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox30.ControlFontBold = False
            Me.XmlTextbox30.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox30.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox30.DesignLabelText = "Label1"
            Me.XmlTextbox30.ForceVisible = False
            Me.XmlTextbox30.LabelWidth = 220
            ' Row 1 at y 0, with row 0 empty.
            Me.XmlTextbox30.Location = New System.Drawing.Point(0, 0)
            Me.XmlTextbox30.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox30.Name = "XmlTextbox30"
            Me.XmlTextbox30.ShowUnits = True
            Me.XmlTextbox30.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox30.TabIndex = 1
            ' MeanMaxQueue is the first visible row of the right-hand group on both sides.
            Me.XmlTextbox30.Tag = "LIST:LINK/Side[ID='2']/Results[@TimeSegment='1']/PedestrianSummary/MeanMaxQueue"
            '
            'XmlTextbox31
            '
            Me.XmlTextbox31.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox31.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox31.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox31.ControlFontBold = False
            Me.XmlTextbox31.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox31.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox31.DesignLabelText = "Label1"
            Me.XmlTextbox31.ForceVisible = False
            Me.XmlTextbox31.LabelWidth = 220
            ' Row 2 at 24.
            Me.XmlTextbox31.Location = New System.Drawing.Point(0, 24)
            Me.XmlTextbox31.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox31.Name = "XmlTextbox31"
            Me.XmlTextbox31.ShowUnits = True
            Me.XmlTextbox31.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox31.TabIndex = 2
            ' The two literals join to the path ending FlowDuringGapAccepting.
            Me.XmlTextbox31.Tag = "LIST:LINK/Side[ID='2']/Results[@TimeSegment='1']/PedestrianSummary/FlowDuringGapA" &
        "ccepting"
            '
            'XmlTextbox32
            '
            Me.XmlTextbox32.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox32.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox32.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox32.ControlFontBold = False
            Me.XmlTextbox32.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox32.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox32.DesignLabelText = "Label1"
            Me.XmlTextbox32.ForceVisible = False
            Me.XmlTextbox32.LabelWidth = 220
            ' Row 3 at 48.
            Me.XmlTextbox32.Location = New System.Drawing.Point(0, 48)
            Me.XmlTextbox32.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox32.Name = "XmlTextbox32"
            Me.XmlTextbox32.ShowUnits = True
            Me.XmlTextbox32.Size = New System.Drawing.Size(300, 24)
            Me.XmlTextbox32.TabIndex = 3
            ' The two literals join to the path ending WeightedCostOfDelay.
            Me.XmlTextbox32.Tag = "LIST:LINK/Side[ID='2']/Results[@TimeSegment='1']/PedestrianSummary/WeightedCostOf" &
        "Delay"
            '
            'grpSide2Results1
            '
            Me.grpSide2Results1.AutoSize = True
            Me.grpSide2Results1.Controls.Add(Me.tblSide2Results1)
            Me.grpSide2Results1.Dock = System.Windows.Forms.DockStyle.Top
            ' (3, 14), as on side 1.
            Me.grpSide2Results1.Location = New System.Drawing.Point(3, 14)
            Me.grpSide2Results1.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
            Me.grpSide2Results1.Name = "grpSide2Results1"
            ' 312 by 140: 17 + 120 + 3.
            Me.grpSide2Results1.Size = New System.Drawing.Size(312, 140)
            Me.grpSide2Results1.TabIndex = 0
            Me.grpSide2Results1.TabStop = False
            Me.grpSide2Results1.Text = "Results"
            '
            'tblSide2Results1
            '
            Me.tblSide2Results1.AutoSize = True
            Me.tblSide2Results1.ColumnCount = 1
            Me.tblSide2Results1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            ' Rows 0 to 2 hold DegreeOfSaturation, CalculatedFlowEnteringLTS and
            ' CalculatedSatFlow, as on side 1.
            Me.tblSide2Results1.Controls.Add(Me.XmlTextbox33, 0, 0)
            Me.tblSide2Results1.Controls.Add(Me.XmlTextbox35, 0, 1)
            Me.tblSide2Results1.Controls.Add(Me.XmlTextbox37, 0, 2)
            ' As on side 1, MeanDelayPerPCU is in row 4 and ActualGreen (XmlTextbox39) in row 3.
            Me.tblSide2Results1.Controls.Add(Me.XmlTextbox38, 0, 4)
            Me.tblSide2Results1.Controls.Add(Me.XmlTextbox39, 0, 3)
            Me.tblSide2Results1.Dock = System.Windows.Forms.DockStyle.Top
            Me.tblSide2Results1.Location = New System.Drawing.Point(3, 17)
            Me.tblSide2Results1.Name = "tblSide2Results1"
            ' Seven rows declared, five filled: 5 x 24 = 120.
            Me.tblSide2Results1.RowCount = 7
            Me.tblSide2Results1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            Me.tblSide2Results1.RowStyles.Add(New System.Windows.Forms.RowStyle())
            ' 306 by 120, as TableLayoutPanel7.
            Me.tblSide2Results1.Size = New System.Drawing.Size(306, 120)
            Me.tblSide2Results1.TabIndex = 12
            '
            'XmlTextbox33
            '
            Me.XmlTextbox33.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox33.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox33.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox33.ControlFontBold = False
            Me.XmlTextbox33.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox33.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox33.DesignLabelText = "Label1"
            Me.XmlTextbox33.ForceVisible = False
            Me.XmlTextbox33.LabelWidth = 220
            ' Row 0 at y 0.
            Me.XmlTextbox33.Location = New System.Drawing.Point(0, 0)
            Me.XmlTextbox33.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox33.Name = "XmlTextbox33"
            Me.XmlTextbox33.ShowUnits = True
            Me.XmlTextbox33.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox33.TabIndex = 5
            ' The two literals join to the path ending DegreeOfSaturation, under Side[ID='2'].
            Me.XmlTextbox33.Tag = "LIST:LINK/Side[ID='2']/Results[@TimeSegment='1']/PedestrianSummary/DegreeOfSatura" &
        "tion"
            '
            'XmlTextbox35
            '
            Me.XmlTextbox35.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox35.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox35.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox35.ControlFontBold = False
            Me.XmlTextbox35.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox35.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox35.DesignLabelText = "Label1"
            Me.XmlTextbox35.ForceVisible = False
            Me.XmlTextbox35.LabelWidth = 220
            ' Row 1 at 24.
            Me.XmlTextbox35.Location = New System.Drawing.Point(0, 24)
            Me.XmlTextbox35.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox35.Name = "XmlTextbox35"
            Me.XmlTextbox35.ShowUnits = True
            Me.XmlTextbox35.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox35.TabIndex = 6
            ' The two literals join to the path ending CalculatedFlowEnteringLTS.
            Me.XmlTextbox35.Tag = "LIST:LINK/Side[ID='2']/Results[@TimeSegment='1']/PedestrianSummary/CalculatedFlow" &
        "EnteringLTS"
            '
            'XmlTextbox37
            '
            Me.XmlTextbox37.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox37.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox37.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox37.ControlFontBold = False
            Me.XmlTextbox37.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox37.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox37.DesignLabelText = "Label1"
            Me.XmlTextbox37.ForceVisible = False
            Me.XmlTextbox37.LabelWidth = 220
            ' Row 2 at 48.
            Me.XmlTextbox37.Location = New System.Drawing.Point(0, 48)
            Me.XmlTextbox37.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox37.Name = "XmlTextbox37"
            Me.XmlTextbox37.ShowUnits = True
            Me.XmlTextbox37.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox37.TabIndex = 7
            ' The two literals join to the path ending CalculatedSatFlow.
            Me.XmlTextbox37.Tag = "LIST:LINK/Side[ID='2']/Results[@TimeSegment='1']/PedestrianSummary/CalculatedSatF" &
        "low"
            '
            'XmlTextbox38
            '
            Me.XmlTextbox38.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox38.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox38.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox38.ControlFontBold = False
            Me.XmlTextbox38.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox38.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox38.DesignLabelText = "Label1"
            Me.XmlTextbox38.ForceVisible = False
            Me.XmlTextbox38.LabelWidth = 220
            ' Row 4 at 96, below ActualGreen.
            Me.XmlTextbox38.Location = New System.Drawing.Point(0, 96)
            Me.XmlTextbox38.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox38.Name = "XmlTextbox38"
            Me.XmlTextbox38.ShowUnits = True
            Me.XmlTextbox38.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox38.TabIndex = 9
            ' The two literals join to the path ending MeanDelayPerPCU.
            Me.XmlTextbox38.Tag = "LIST:LINK/Side[ID='2']/Results[@TimeSegment='1']/PedestrianSummary/MeanDelayPerPC" &
        "U"
            '
            'XmlTextbox39
            '
            Me.XmlTextbox39.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.XmlTextbox39.BackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox39.ControlBackColor = System.Drawing.Color.Transparent
            Me.XmlTextbox39.ControlFontBold = False
            Me.XmlTextbox39.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
            Me.XmlTextbox39.ControlForeColor = System.Drawing.Color.Black
            Me.XmlTextbox39.DesignLabelText = "Label1"
            Me.XmlTextbox39.ForceVisible = False
            Me.XmlTextbox39.LabelWidth = 220
            ' Row 3 at 72.
            Me.XmlTextbox39.Location = New System.Drawing.Point(0, 72)
            Me.XmlTextbox39.Margin = New System.Windows.Forms.Padding(0)
            Me.XmlTextbox39.Name = "XmlTextbox39"
            Me.XmlTextbox39.ShowUnits = True
            Me.XmlTextbox39.Size = New System.Drawing.Size(306, 24)
            Me.XmlTextbox39.TabIndex = 8
            ' ActualGreen, the side 2 twin of XmlTextbox24.
            Me.XmlTextbox39.Tag = "LIST:LINK/Side[ID='2']/Results[@TimeSegment='1']/PedestrianSummary/ActualGreen"
            '
            'tblSide2ResultsLinks
            '
            Me.tblSide2ResultsLinks.ColumnCount = 3
            ' Same column split as TableLayoutPanel8: 16/33 and 17/33 of the 366 px left after the
            ' fixed 265 px column.
            Me.tblSide2Results.SetColumnSpan(Me.tblSide2ResultsLinks, 2)
            ' The 48.48485 percent column, as on side 1, which comes to about 177 px at the
            ' default width.
            Me.tblSide2ResultsLinks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.48485!))
            Me.tblSide2ResultsLinks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.51515!))
            ' Fixed 265 px third column, as on side 1.
            Me.tblSide2ResultsLinks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 265.0!))
            ' Same cell placement as TableLayoutPanel8: FlowsAndSignals and QueuesAndBlocking in
            ' row 0, the other three in row 1.
            Me.tblSide2ResultsLinks.Controls.Add(Me.lnkSide2FlowsAndSignals, 0, 0)
            Me.tblSide2ResultsLinks.Controls.Add(Me.lnkSide2StopsAndDelays, 0, 1)
            Me.tblSide2ResultsLinks.Controls.Add(Me.lnkSide2Advanced, 2, 1)
            Me.tblSide2ResultsLinks.Controls.Add(Me.lnkSide2JourneyTimes, 1, 1)
            Me.tblSide2ResultsLinks.Controls.Add(Me.lnkSide2QueuesAndBlocking, 1, 0)
            ' Fills row 1 across both columns.
            Me.tblSide2ResultsLinks.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tblSide2ResultsLinks.Location = New System.Drawing.Point(3, 215)
            Me.tblSide2ResultsLinks.Name = "tblSide2ResultsLinks"
            Me.tblSide2ResultsLinks.RowCount = 2
            Me.tblSide2ResultsLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
            Me.tblSide2ResultsLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
            ' 631 by 35, as on side 1.
            Me.tblSide2ResultsLinks.Size = New System.Drawing.Size(631, 35)
            Me.tblSide2ResultsLinks.TabIndex = 2
            '
            'lnkSide2FlowsAndSignals
            '
            Me.lnkSide2FlowsAndSignals.AutoSize = True
            ' Side 2's links set a regular font explicitly, so they render narrower than the bold
            ' side 1 links. Dropping this line would make them match side 1.
            Me.lnkSide2FlowsAndSignals.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' (3, 0), as on side 1.
            Me.lnkSide2FlowsAndSignals.Location = New System.Drawing.Point(3, 0)
            Me.lnkSide2FlowsAndSignals.Name = "lnkSide2FlowsAndSignals"
            ' 92 px wide in regular, against 106 in bold on side 1.
            Me.lnkSide2FlowsAndSignals.Size = New System.Drawing.Size(92, 13)
            Me.lnkSide2FlowsAndSignals.TabIndex = 38
            Me.lnkSide2FlowsAndSignals.TabStop = True
            Me.lnkSide2FlowsAndSignals.Text = "Flows And Signals"
            '
            'lnkSide2StopsAndDelays
            '
            Me.lnkSide2StopsAndDelays.AutoSize = True
            Me.lnkSide2StopsAndDelays.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' y 17, the start of row 1.
            Me.lnkSide2StopsAndDelays.Location = New System.Drawing.Point(3, 17)
            Me.lnkSide2StopsAndDelays.Name = "lnkSide2StopsAndDelays"
            ' 91 wide here, against 105 on side 1.
            Me.lnkSide2StopsAndDelays.Size = New System.Drawing.Size(91, 13)
            Me.lnkSide2StopsAndDelays.TabIndex = 39
            Me.lnkSide2StopsAndDelays.TabStop = True
            Me.lnkSide2StopsAndDelays.Text = "Stops And Delays"
            '
            'lnkSide2Advanced
            '
            Me.lnkSide2Advanced.AutoSize = True
            Me.lnkSide2Advanced.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' x 368, the same column 2 position as on side 1.
            Me.lnkSide2Advanced.Location = New System.Drawing.Point(368, 17)
            Me.lnkSide2Advanced.Name = "lnkSide2Advanced"
            ' 55 wide here, against 63 on side 1.
            Me.lnkSide2Advanced.Size = New System.Drawing.Size(55, 13)
            Me.lnkSide2Advanced.TabIndex = 42
            Me.lnkSide2Advanced.TabStop = True
            Me.lnkSide2Advanced.Text = "Advanced"
            '
            'lnkSide2JourneyTimes
            '
            Me.lnkSide2JourneyTimes.AutoSize = True
            Me.lnkSide2JourneyTimes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' x 180, column 1 plus the margin.
            Me.lnkSide2JourneyTimes.Location = New System.Drawing.Point(180, 17)
            Me.lnkSide2JourneyTimes.Name = "lnkSide2JourneyTimes"
            ' 76 wide here, against 90 on side 1.
            Me.lnkSide2JourneyTimes.Size = New System.Drawing.Size(76, 13)
            Me.lnkSide2JourneyTimes.TabIndex = 40
            Me.lnkSide2JourneyTimes.TabStop = True
            Me.lnkSide2JourneyTimes.Text = "Journey Times"
            '
            'lnkSide2QueuesAndBlocking
            '
            Me.lnkSide2QueuesAndBlocking.AutoSize = True
            Me.lnkSide2QueuesAndBlocking.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' x 180 in row 0, above JourneyTimes.
            Me.lnkSide2QueuesAndBlocking.Location = New System.Drawing.Point(180, 0)
            Me.lnkSide2QueuesAndBlocking.Name = "lnkSide2QueuesAndBlocking"
            ' 107 wide here, against 124 on side 1.
            Me.lnkSide2QueuesAndBlocking.Size = New System.Drawing.Size(107, 13)
            Me.lnkSide2QueuesAndBlocking.TabIndex = 43
            Me.lnkSide2QueuesAndBlocking.TabStop = True
            Me.lnkSide2QueuesAndBlocking.Text = "Queues And Blocking"
            '
            'Label14
            '
            Me.Label14.AutoSize = True
            ' Label14 sits on the form, outside tabControlMain, so this bold font is set on it
            ' directly rather than inherited from the tab control.
            Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            ' (12, 48) lies inside SplitContainer1's area, x 6 to 716 and y 9 to 294. The
            ' SetChildIndex calls below leave Label14 behind that container.
            Me.Label14.Location = New System.Drawing.Point(12, 48)
            Me.Label14.Name = "Label14"
            ' 0 by 13: AutoSize with no Text gives the label no width.
            Me.Label14.Size = New System.Drawing.Size(0, 13)
            Me.Label14.TabIndex = 54
            '
            'SplitContainer1
            '
            Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            ' Anchored on all four sides, the split area grows with the form. 9 + 285 = 294 leaves
            ' 6 px above fraTips at y = 300, and 6 + 710 = 716 leaves 4 px at the right of the 720
            ' px client area.
            Me.SplitContainer1.Location = New System.Drawing.Point(6, 9)
            Me.SplitContainer1.Name = "SplitContainer1"
            ' Docking is resolved from the end of the Controls collection back to the start.
            ' padlockCrossing, added second, claims its 32 px at the bottom first. lstCrossings
            ' then fills the 285 - 32 = 253 px left above it. Adding them in the other order would
            ' let the list fill the whole panel with the padlock drawn over it.
            Me.SplitContainer1.Panel1.Controls.Add(Me.lstCrossings)
            Me.SplitContainer1.Panel1.Controls.Add(Me.padlockCrossing)
            ' tabControlMain is added before lblNoLinks, so it is in front. Hiding it, as
            ' ShowNoCrossingState does, lets the label show.
            Me.SplitContainer1.Panel2.Controls.Add(Me.tabControlMain)
            ' Both fill Panel2. lblNoLinks starts hidden, so the tabs show until the label is made
            ' visible, and then it covers them.
            Me.SplitContainer1.Panel2.Controls.Add(Me.lblNoLinks)
            Me.SplitContainer1.Size = New System.Drawing.Size(710, 285)
            ' Panel1 is 61 px wide, which is why lstCrossings and padlockCrossing are both 61
            ' wide. Panel2 gets 710 - 61 - 4 = 645.
            Me.SplitContainer1.SplitterDistance = 61
            ' TabIndex 81 among the form's own children.
            Me.SplitContainer1.TabIndex = 81
            '
            'lstCrossings
            '
            Me.lstCrossings.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lstCrossings.Location = New System.Drawing.Point(0, 0)
            Me.lstCrossings.Name = "lstCrossings"
            Me.lstCrossings.Size = New System.Drawing.Size(61, 253)
            Me.lstCrossings.TabIndex = 107
            '
            'padlockCrossing
            '
            Me.padlockCrossing.BackColor = System.Drawing.SystemColors.Control
            ' Read by key from the form's resources. A key that is not there gives Nothing and the
            ' padlock draws without a background image. If the form has no resources at all under
            ' its type name, GetObject throws MissingManifestResourceException instead.
            Me.padlockCrossing.BackgroundImage = CType(resources.GetObject("padlockCrossing.BackgroundImage"), System.Drawing.Image)
            ' Center draws the image at its own size in the middle of the 61 by 32 control,
            ' without stretching it.
            Me.padlockCrossing.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
            ' The hand cursor shows the padlock can be clicked. A change of state raises
            ' StateChanged, which RefreshCrossings handles by calling OnRefreshData.
            Me.padlockCrossing.Cursor = System.Windows.Forms.Cursors.Hand
            ' Docked to the bottom at 32 px high: 253 + 32 = 285, the full panel height.
            Me.padlockCrossing.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.padlockCrossing.IconSize = PadlockControls.PadlockControl.PadlockIconSize.Medium
            Me.padlockCrossing.Location = New System.Drawing.Point(0, 253)
            ' While the padlock is locked, OnRefreshData disables lstCrossings and ShowCrossing
            ' titles the window Crossings - Locked to Crossing with the crossing's name.
            Me.padlockCrossing.LockedTooltip = "The screen is locked to the current item.  Click the padlock again to unlock it."
            Me.padlockCrossing.Name = "padlockCrossing"
            Me.padlockCrossing.Size = New System.Drawing.Size(61, 32)
            Me.padlockCrossing.TabIndex = 62
            Me.padlockCrossing.UnlockedTooltip = "Click the padlock to lock the screen to the current item."
            '
            'lblNoLinks
            '
            Me.lblNoLinks.Dock = System.Windows.Forms.DockStyle.Fill
            ' The point unit is given outright here. lblNotSignalled and lblNotGiveWay2 reach the
            ' same 11.25 point size through the shorter Font constructor.
            Me.lblNoLinks.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblNoLinks.Location = New System.Drawing.Point(0, 0)
            Me.lblNoLinks.Name = "lblNoLinks"
            ' 645 by 285, the whole of Panel2: the same area tabControlMain fills.
            Me.lblNoLinks.Size = New System.Drawing.Size(645, 285)
            Me.lblNoLinks.TabIndex = 77
            Me.lblNoLinks.Text = "No Pedestrian Crossings.  You can add one using the Network Diagram."
            Me.lblNoLinks.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            ' Hidden at start. While Visible is False, tabControlMain is what the right panel
            ' shows.
            Me.lblNoLinks.Visible = False
            '
            'frmPedestrianData
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            ' AutoScaleMode Font scales sizes and locations by the ratio of the run-time font's
            ' average character size to the 6 by 13 above. With a font measuring 12 by 26, the 720
            ' by 359 client area becomes 1440 by 718.
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            ' The inner area, excluding border and title bar. fraTips (y 300 to 353) and
            ' SplitContainer1 (y 9 to 294) both fit inside its 359 px height.
            Me.ClientSize = New System.Drawing.Size(720, 359)
            ' SplitContainer1 is added before Label14, so even before the SetChildIndex calls it
            ' sits in front of the label.
            Me.Controls.Add(Me.SplitContainer1)
            Me.Controls.Add(Me.Label14)
            ' MinimumSize limits the outer window size, border and title bar included. It cannot
            ' be compared directly with ClientSize, which excludes them.
            Me.MinimumSize = New System.Drawing.Size(713, 383)
            Me.Name = "frmPedestrianData"
            ' ShowCrossing and ShowNoCrossingState both replace this title with a Crossings -
            ' text, so it stays only until one of them runs.
            Me.Text = "Pedestrian Data"
            ' Each call moves a control to index 0, the top of the z-order, so the last call wins.
            ' The resulting order is fraTips, SplitContainer1, Label14, with fraTips drawn above
            ' the others.
            Me.Controls.SetChildIndex(Me.Label14, 0)
            Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
            ' fraTips has to be in Me.Controls already. SetChildIndex throws ArgumentException for
            ' a control that is not in the collection.
            Me.Controls.SetChildIndex(Me.fraTips, 0)
            ' ResumeLayout(False) only lifts the suspension and runs no pending layout. Containers
            ' holding AutoSize content are followed by PerformLayout so their sizes are
            ' recalculated. Everything else is laid out by the form's final PerformLayout.
            Me.tabControlMain.ResumeLayout(False)
            ' tabConnectors and tblConnectors get no PerformLayout. The grid and buttons have
            ' fixed or Fill sizes, and the form's final pass places them.
            Me.tabConnectors.ResumeLayout(False)
            Me.tblConnectors.ResumeLayout(False)
            Me.tabGeneral.ResumeLayout(False)
            Me.tblGeneral.ResumeLayout(False)
            ' tblGeneral holds the AutoSize GroupBox5, so it lays out again now that the group's
            ' size can be measured.
            Me.tblGeneral.PerformLayout()
            Me.GroupBox1.ResumeLayout(False)
            ' GroupBox1 holds the AutoSize tblLinkGeneral2, so it lays out again.
            Me.GroupBox1.PerformLayout()
            Me.tblLinkGeneral2.ResumeLayout(False)
            Me.GroupBox5.ResumeLayout(False)
            Me.GroupBox5.PerformLayout()
            Me.tblLinkGeneral.ResumeLayout(False)
            Me.tabSide1.ResumeLayout(False)
            ' tabSide1's child tblSide1 is AutoSize, so the page lays out again.
            Me.tabSide1.PerformLayout()
            Me.tblSide1.ResumeLayout(False)
            Me.tblSide1.PerformLayout()
            Me.GroupBox2.ResumeLayout(False)
            Me.GroupBox2.PerformLayout()
            Me.TableLayoutPanel1.ResumeLayout(False)
            Me.GroupBox9.ResumeLayout(False)
            Me.GroupBox9.PerformLayout()
            Me.tblSide1Modelling.ResumeLayout(False)
            Me.tabSide2.ResumeLayout(False)
            Me.tabSide2.PerformLayout()
            Me.TableLayoutPanel2.ResumeLayout(False)
            Me.TableLayoutPanel2.PerformLayout()
            Me.GroupBox6.ResumeLayout(False)
            Me.GroupBox6.PerformLayout()
            Me.TableLayoutPanel3.ResumeLayout(False)
            Me.GroupBox7.ResumeLayout(False)
            Me.GroupBox7.PerformLayout()
            Me.TableLayoutPanel4.ResumeLayout(False)
            ' tabSignals gets no PerformLayout of its own, because its child tblSignals is not
            ' AutoSize.
            Me.tabSignals.ResumeLayout(False)
            Me.tblSignals.ResumeLayout(False)
            Me.tblSignals.PerformLayout()
            Me.GroupBox8.ResumeLayout(False)
            Me.GroupBox8.PerformLayout()
            Me.tblGeneralSignals.ResumeLayout(False)
            ' The Conflicts page, Panel5 and tblConflicts hold nothing AutoSize and get no extra
            ' layout pass.
            Me.tabConflicts.ResumeLayout(False)
            Me.Panel5.ResumeLayout(False)
            Me.tblConflicts.ResumeLayout(False)
            Me.tabResults1.ResumeLayout(False)
            Me.tblSide1Results.ResumeLayout(False)
            Me.tblSide1Results.PerformLayout()
            Me.grpSide1Results2.ResumeLayout(False)
            Me.grpSide1Results2.PerformLayout()
            Me.TableLayoutPanel6.ResumeLayout(False)
            Me.grpSide1Results1.ResumeLayout(False)
            Me.grpSide1Results1.PerformLayout()
            Me.TableLayoutPanel7.ResumeLayout(False)
            Me.TableLayoutPanel8.ResumeLayout(False)
            ' TableLayoutPanel8 holds AutoSize link labels, so it lays out again.
            Me.TableLayoutPanel8.PerformLayout()
            Me.tabResults2.ResumeLayout(False)
            Me.tblSide2Results.ResumeLayout(False)
            Me.tblSide2Results.PerformLayout()
            Me.grpSide2Results2.ResumeLayout(False)
            Me.grpSide2Results2.PerformLayout()
            Me.tblSide2Results2.ResumeLayout(False)
            Me.grpSide2Results1.ResumeLayout(False)
            Me.grpSide2Results1.PerformLayout()
            Me.tblSide2Results1.ResumeLayout(False)
            Me.tblSide2ResultsLinks.ResumeLayout(False)
            Me.tblSide2ResultsLinks.PerformLayout()
            ' The SplitterPanels are resumed before EndInit and before SplitContainer1 itself.
            Me.SplitContainer1.Panel1.ResumeLayout(False)
            Me.SplitContainer1.Panel2.ResumeLayout(False)
            ' EndInit applies and checks the stored Size and SplitterDistance together. It comes
            ' before SplitContainer1.ResumeLayout so the split is in place when the container lays
            ' out its panels.
            CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.SplitContainer1.ResumeLayout(False)
            ' The form is resumed last, matching its SuspendLayout, which also came last.
            Me.ResumeLayout(False)
            ' The final pass lays out the whole form once, with every child container already
            ' resumed and every size in place.
            Me.PerformLayout()

        End Sub

    End Class
End Namespace
