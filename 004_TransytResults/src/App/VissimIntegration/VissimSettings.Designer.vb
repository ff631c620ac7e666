Namespace App.VissimIntegration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VissimSettings
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.grpRunSettings = New System.Windows.Forms.GroupBox
        Me.xmlVisualisation = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.xmlSeeds = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.xmlSpeed = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.xmlResolution = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.xmlTimePeriod = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.grpPostRunSettings = New System.Windows.Forms.GroupBox
        Me.xmlPVisualisation = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.xmlPSeed = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.xmlPSpeed = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.xmlPResolution = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.xmlPTimePeriod = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.grpCommonSettings = New System.Windows.Forms.GroupBox
        Me.xChkEnableOptimisation = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.xmlOptimisationLevel = New FrameworkGui.Controls.XmlFields.XMLDropdown
        Me.xmlOptimisationType = New FrameworkGui.Controls.XmlFields.XMLDropdown
        Me.xmlCycletime = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.cmdDiscover = New System.Windows.Forms.Button
        Me.cmdRunTRANSYT = New System.Windows.Forms.Button
        Me.cmdExportSignalSettings = New System.Windows.Forms.Button
        Me.tabResults = New System.Windows.Forms.TabControl
        Me.xmlResFilePresent = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.xmlResFilename = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.dgResults = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
        Me.grpGridContainer = New System.Windows.Forms.GroupBox
        Me.grpRunSettings.SuspendLayout()
        Me.grpPostRunSettings.SuspendLayout()
        Me.grpCommonSettings.SuspendLayout()
        Me.grpGridContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpRunSettings
        '
        Me.grpRunSettings.Controls.Add(Me.xmlVisualisation)
        Me.grpRunSettings.Controls.Add(Me.xmlSeeds)
        Me.grpRunSettings.Controls.Add(Me.xmlSpeed)
        Me.grpRunSettings.Controls.Add(Me.xmlResolution)
        Me.grpRunSettings.Controls.Add(Me.xmlTimePeriod)
        Me.grpRunSettings.Location = New System.Drawing.Point(10, 87)
        Me.grpRunSettings.Name = "grpRunSettings"
        Me.grpRunSettings.Size = New System.Drawing.Size(278, 157)
        Me.grpRunSettings.TabIndex = 0
        Me.grpRunSettings.TabStop = False
        Me.grpRunSettings.Text = "Run Settings"
        '
        'xmlVisualisation
        '
        Me.xmlVisualisation.BackColor = System.Drawing.Color.Transparent
        Me.xmlVisualisation.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlVisualisation.ControlFontBold = True
        Me.xmlVisualisation.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlVisualisation.ControlForeColor = System.Drawing.Color.Black
        Me.xmlVisualisation.DesignLabelText = "Label1"
        Me.xmlVisualisation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xmlVisualisation.ForceVisible = False
        Me.xmlVisualisation.LabelWidth = 120
        Me.xmlVisualisation.Location = New System.Drawing.Point(6, 124)
        Me.xmlVisualisation.Name = "xmlVisualisation"
        Me.xmlVisualisation.ShowUnits = True
        Me.xmlVisualisation.Size = New System.Drawing.Size(260, 27)
        Me.xmlVisualisation.TabIndex = 3
        '
        'xmlSeeds
        '
        Me.xmlSeeds.BackColor = System.Drawing.Color.Transparent
        Me.xmlSeeds.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlSeeds.ControlFontBold = True
        Me.xmlSeeds.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlSeeds.ControlForeColor = System.Drawing.Color.Black
        Me.xmlSeeds.DesignLabelText = "Label1"
        Me.xmlSeeds.ForceVisible = False
        Me.xmlSeeds.LabelWidth = 120
        Me.xmlSeeds.Location = New System.Drawing.Point(6, 98)
        Me.xmlSeeds.Name = "xmlSeeds"
        Me.xmlSeeds.ShowUnits = True
        Me.xmlSeeds.Size = New System.Drawing.Size(260, 24)
        Me.xmlSeeds.TabIndex = 2
        '
        'xmlSpeed
        '
        Me.xmlSpeed.BackColor = System.Drawing.Color.Transparent
        Me.xmlSpeed.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlSpeed.ControlFontBold = True
        Me.xmlSpeed.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlSpeed.ControlForeColor = System.Drawing.Color.Black
        Me.xmlSpeed.DesignLabelText = "Label1"
        Me.xmlSpeed.ForceVisible = False
        Me.xmlSpeed.LabelWidth = 120
        Me.xmlSpeed.Location = New System.Drawing.Point(6, 72)
        Me.xmlSpeed.Name = "xmlSpeed"
        Me.xmlSpeed.ShowUnits = True
        Me.xmlSpeed.Size = New System.Drawing.Size(260, 24)
        Me.xmlSpeed.TabIndex = 1
        '
        'xmlResolution
        '
        Me.xmlResolution.BackColor = System.Drawing.Color.Transparent
        Me.xmlResolution.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlResolution.ControlFontBold = True
        Me.xmlResolution.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlResolution.ControlForeColor = System.Drawing.Color.Black
        Me.xmlResolution.DesignLabelText = "Label1"
        Me.xmlResolution.ForceVisible = False
        Me.xmlResolution.LabelWidth = 120
        Me.xmlResolution.Location = New System.Drawing.Point(6, 46)
        Me.xmlResolution.Name = "xmlResolution"
        Me.xmlResolution.ShowUnits = True
        Me.xmlResolution.Size = New System.Drawing.Size(260, 24)
        Me.xmlResolution.TabIndex = 0
        '
        'xmlTimePeriod
        '
        Me.xmlTimePeriod.BackColor = System.Drawing.Color.Transparent
        Me.xmlTimePeriod.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlTimePeriod.ControlFontBold = True
        Me.xmlTimePeriod.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlTimePeriod.ControlForeColor = System.Drawing.Color.Black
        Me.xmlTimePeriod.DesignLabelText = "Label1"
        Me.xmlTimePeriod.ForceVisible = False
        Me.xmlTimePeriod.LabelWidth = 120
        Me.xmlTimePeriod.Location = New System.Drawing.Point(6, 20)
        Me.xmlTimePeriod.Name = "xmlTimePeriod"
        Me.xmlTimePeriod.ShowUnits = True
        Me.xmlTimePeriod.Size = New System.Drawing.Size(260, 24)
        Me.xmlTimePeriod.TabIndex = 4
        '
        'grpPostRunSettings
        '
        Me.grpPostRunSettings.Controls.Add(Me.xmlPVisualisation)
        Me.grpPostRunSettings.Controls.Add(Me.xmlPSeed)
        Me.grpPostRunSettings.Controls.Add(Me.xmlPSpeed)
        Me.grpPostRunSettings.Controls.Add(Me.xmlPResolution)
        Me.grpPostRunSettings.Controls.Add(Me.xmlPTimePeriod)
        Me.grpPostRunSettings.Location = New System.Drawing.Point(294, 87)
        Me.grpPostRunSettings.Name = "grpPostRunSettings"
        Me.grpPostRunSettings.Size = New System.Drawing.Size(288, 157)
        Me.grpPostRunSettings.TabIndex = 1
        Me.grpPostRunSettings.TabStop = False
        Me.grpPostRunSettings.Text = "Post Run Settings"
        '
        'xmlPVisualisation
        '
        Me.xmlPVisualisation.BackColor = System.Drawing.Color.Transparent
        Me.xmlPVisualisation.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlPVisualisation.ControlFontBold = True
        Me.xmlPVisualisation.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlPVisualisation.ControlForeColor = System.Drawing.Color.Black
        Me.xmlPVisualisation.DesignLabelText = "Label1"
        Me.xmlPVisualisation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xmlPVisualisation.ForceVisible = False
        Me.xmlPVisualisation.LabelWidth = 120
        Me.xmlPVisualisation.Location = New System.Drawing.Point(6, 124)
        Me.xmlPVisualisation.Name = "xmlPVisualisation"
        Me.xmlPVisualisation.ShowUnits = True
        Me.xmlPVisualisation.Size = New System.Drawing.Size(260, 27)
        Me.xmlPVisualisation.TabIndex = 7
        '
        'xmlPSeed
        '
        Me.xmlPSeed.BackColor = System.Drawing.Color.Transparent
        Me.xmlPSeed.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlPSeed.ControlFontBold = True
        Me.xmlPSeed.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlPSeed.ControlForeColor = System.Drawing.Color.Black
        Me.xmlPSeed.DesignLabelText = "Label1"
        Me.xmlPSeed.ForceVisible = False
        Me.xmlPSeed.LabelWidth = 120
        Me.xmlPSeed.Location = New System.Drawing.Point(6, 98)
        Me.xmlPSeed.Name = "xmlPSeed"
        Me.xmlPSeed.ShowUnits = True
        Me.xmlPSeed.Size = New System.Drawing.Size(260, 24)
        Me.xmlPSeed.TabIndex = 6
        '
        'xmlPSpeed
        '
        Me.xmlPSpeed.BackColor = System.Drawing.Color.Transparent
        Me.xmlPSpeed.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlPSpeed.ControlFontBold = True
        Me.xmlPSpeed.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlPSpeed.ControlForeColor = System.Drawing.Color.Black
        Me.xmlPSpeed.DesignLabelText = "Label1"
        Me.xmlPSpeed.ForceVisible = False
        Me.xmlPSpeed.LabelWidth = 120
        Me.xmlPSpeed.Location = New System.Drawing.Point(6, 72)
        Me.xmlPSpeed.Name = "xmlPSpeed"
        Me.xmlPSpeed.ShowUnits = True
        Me.xmlPSpeed.Size = New System.Drawing.Size(260, 24)
        Me.xmlPSpeed.TabIndex = 5
        '
        'xmlPResolution
        '
        Me.xmlPResolution.BackColor = System.Drawing.Color.Transparent
        Me.xmlPResolution.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlPResolution.ControlFontBold = True
        Me.xmlPResolution.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlPResolution.ControlForeColor = System.Drawing.Color.Black
        Me.xmlPResolution.DesignLabelText = "Label1"
        Me.xmlPResolution.ForceVisible = False
        Me.xmlPResolution.LabelWidth = 120
        Me.xmlPResolution.Location = New System.Drawing.Point(6, 46)
        Me.xmlPResolution.Name = "xmlPResolution"
        Me.xmlPResolution.ShowUnits = True
        Me.xmlPResolution.Size = New System.Drawing.Size(260, 24)
        Me.xmlPResolution.TabIndex = 4
        '
        'xmlPTimePeriod
        '
        Me.xmlPTimePeriod.BackColor = System.Drawing.Color.Transparent
        Me.xmlPTimePeriod.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlPTimePeriod.ControlFontBold = True
        Me.xmlPTimePeriod.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlPTimePeriod.ControlForeColor = System.Drawing.Color.Black
        Me.xmlPTimePeriod.DesignLabelText = "Label1"
        Me.xmlPTimePeriod.ForceVisible = False
        Me.xmlPTimePeriod.LabelWidth = 120
        Me.xmlPTimePeriod.Location = New System.Drawing.Point(6, 20)
        Me.xmlPTimePeriod.Name = "xmlPTimePeriod"
        Me.xmlPTimePeriod.ShowUnits = True
        Me.xmlPTimePeriod.Size = New System.Drawing.Size(260, 24)
        Me.xmlPTimePeriod.TabIndex = 8
        '
        'grpCommonSettings
        '
        Me.grpCommonSettings.Controls.Add(Me.xChkEnableOptimisation)
        Me.grpCommonSettings.Controls.Add(Me.xmlOptimisationLevel)
        Me.grpCommonSettings.Controls.Add(Me.xmlOptimisationType)
        Me.grpCommonSettings.Controls.Add(Me.xmlCycletime)
        Me.grpCommonSettings.Location = New System.Drawing.Point(10, 12)
        Me.grpCommonSettings.Name = "grpCommonSettings"
        Me.grpCommonSettings.Size = New System.Drawing.Size(572, 69)
        Me.grpCommonSettings.TabIndex = 6
        Me.grpCommonSettings.TabStop = False
        Me.grpCommonSettings.Text = "Common Settings"
        '
        'xChkEnableOptimisation
        '
        Me.xChkEnableOptimisation.BackColor = System.Drawing.Color.Transparent
        Me.xChkEnableOptimisation.ControlBackColor = System.Drawing.Color.Transparent
        Me.xChkEnableOptimisation.ControlFontBold = True
        Me.xChkEnableOptimisation.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xChkEnableOptimisation.ControlForeColor = System.Drawing.Color.Black
        Me.xChkEnableOptimisation.DesignLabelText = "Label1"
        Me.xChkEnableOptimisation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xChkEnableOptimisation.ForceVisible = False
        Me.xChkEnableOptimisation.LabelWidth = 175
        Me.xChkEnableOptimisation.Location = New System.Drawing.Point(6, 40)
        Me.xChkEnableOptimisation.Name = "xChkEnableOptimisation"
        Me.xChkEnableOptimisation.ShowUnits = True
        Me.xChkEnableOptimisation.Size = New System.Drawing.Size(260, 27)
        Me.xChkEnableOptimisation.TabIndex = 10
        '
        'xmlOptimisationLevel
        '
        Me.xmlOptimisationLevel.BackColor = System.Drawing.Color.Transparent
        Me.xmlOptimisationLevel.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlOptimisationLevel.ControlFontBold = True
        Me.xmlOptimisationLevel.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlOptimisationLevel.ControlForeColor = System.Drawing.Color.Black
        Me.xmlOptimisationLevel.DesignLabelText = "Label1"
        Me.xmlOptimisationLevel.ForceVisible = False
        Me.xmlOptimisationLevel.LabelWidth = 115
        Me.xmlOptimisationLevel.Location = New System.Drawing.Point(272, 40)
        Me.xmlOptimisationLevel.Name = "xmlOptimisationLevel"
        Me.xmlOptimisationLevel.ShowUnits = True
        Me.xmlOptimisationLevel.Size = New System.Drawing.Size(294, 22)
        Me.xmlOptimisationLevel.TabIndex = 9
        '
        'xmlOptimisationType
        '
        Me.xmlOptimisationType.BackColor = System.Drawing.Color.Transparent
        Me.xmlOptimisationType.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlOptimisationType.ControlFontBold = True
        Me.xmlOptimisationType.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlOptimisationType.ControlForeColor = System.Drawing.Color.Black
        Me.xmlOptimisationType.DesignLabelText = "Label1"
        Me.xmlOptimisationType.ForceVisible = False
        Me.xmlOptimisationType.LabelWidth = 115
        Me.xmlOptimisationType.Location = New System.Drawing.Point(272, 15)
        Me.xmlOptimisationType.Name = "xmlOptimisationType"
        Me.xmlOptimisationType.ShowUnits = True
        Me.xmlOptimisationType.Size = New System.Drawing.Size(294, 24)
        Me.xmlOptimisationType.TabIndex = 8
        '
        'xmlCycletime
        '
        Me.xmlCycletime.BackColor = System.Drawing.Color.Transparent
        Me.xmlCycletime.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlCycletime.ControlFontBold = True
        Me.xmlCycletime.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlCycletime.ControlForeColor = System.Drawing.Color.Black
        Me.xmlCycletime.DesignLabelText = "Label1"
        Me.xmlCycletime.ForceVisible = False
        Me.xmlCycletime.LabelWidth = 175
        Me.xmlCycletime.Location = New System.Drawing.Point(6, 15)
        Me.xmlCycletime.Name = "xmlCycletime"
        Me.xmlCycletime.ShowUnits = True
        Me.xmlCycletime.Size = New System.Drawing.Size(260, 24)
        Me.xmlCycletime.TabIndex = 6
        '
        'cmdDiscover
        '
        Me.cmdDiscover.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDiscover.Image = CType(GuiResources.UiResources.pic_Zoom, System.Drawing.Image)
        Me.cmdDiscover.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDiscover.Location = New System.Drawing.Point(10, 254)
        Me.cmdDiscover.Name = "cmdDiscover"
        Me.cmdDiscover.Size = New System.Drawing.Size(227, 24)
        Me.cmdDiscover.TabIndex = 9
        Me.cmdDiscover.Text = "Discover VISSIM Result Items"
        Me.cmdDiscover.UseVisualStyleBackColor = True
        '
        'cmdRunTRANSYT
        '
        Me.cmdRunTRANSYT.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdRunTRANSYT.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRunTRANSYT.Image = CType(GuiResources.UiResources.pic_run, System.Drawing.Image)
        Me.cmdRunTRANSYT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdRunTRANSYT.Location = New System.Drawing.Point(10, 539)
        Me.cmdRunTRANSYT.Name = "cmdRunTRANSYT"
        Me.cmdRunTRANSYT.Size = New System.Drawing.Size(163, 32)
        Me.cmdRunTRANSYT.TabIndex = 10
        Me.cmdRunTRANSYT.Text = "Run TRANSYT "
        Me.cmdRunTRANSYT.UseVisualStyleBackColor = True
        '
        'cmdExportSignalSettings
        '
        Me.cmdExportSignalSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExportSignalSettings.Image = CType(GuiResources.UiResources.pic_goto, System.Drawing.Image)
        Me.cmdExportSignalSettings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExportSignalSettings.Location = New System.Drawing.Point(397, 539)
        Me.cmdExportSignalSettings.Name = "cmdExportSignalSettings"
        Me.cmdExportSignalSettings.Size = New System.Drawing.Size(185, 32)
        Me.cmdExportSignalSettings.TabIndex = 11
        Me.cmdExportSignalSettings.Text = "Export signal timings to VISSIM"
        Me.cmdExportSignalSettings.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdExportSignalSettings.UseVisualStyleBackColor = True
        '
        'tabResults
        '
        Me.tabResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabResults.Location = New System.Drawing.Point(10, 283)
        Me.tabResults.Name = "tabResults"
        Me.tabResults.SelectedIndex = 0
        Me.tabResults.Size = New System.Drawing.Size(572, 22)
        Me.tabResults.TabIndex = 22
        '
        'xmlResFilePresent
        '
        Me.xmlResFilePresent.BackColor = System.Drawing.Color.Transparent
        Me.xmlResFilePresent.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlResFilePresent.ControlFontBold = True
        Me.xmlResFilePresent.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlResFilePresent.ControlForeColor = System.Drawing.Color.Black
        Me.xmlResFilePresent.DesignLabelText = "Label1"
        Me.xmlResFilePresent.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xmlResFilePresent.ForceVisible = False
        Me.xmlResFilePresent.LabelWidth = 100
        Me.xmlResFilePresent.Location = New System.Drawing.Point(10, 334)
        Me.xmlResFilePresent.Name = "xmlResFilePresent"
        Me.xmlResFilePresent.ShowUnits = True
        Me.xmlResFilePresent.Size = New System.Drawing.Size(570, 20)
        Me.xmlResFilePresent.TabIndex = 23
        '
        'xmlResFilename
        '
        Me.xmlResFilename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xmlResFilename.BackColor = System.Drawing.Color.Transparent
        Me.xmlResFilename.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlResFilename.ControlFontBold = True
        Me.xmlResFilename.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlResFilename.ControlForeColor = System.Drawing.Color.Black
        Me.xmlResFilename.DesignLabelText = "Label1"
        Me.xmlResFilename.ForceVisible = False
        Me.xmlResFilename.LabelWidth = 60
        Me.xmlResFilename.Location = New System.Drawing.Point(10, 311)
        Me.xmlResFilename.Name = "xmlResFilename"
        Me.xmlResFilename.ShowUnits = True
        Me.xmlResFilename.Size = New System.Drawing.Size(572, 24)
        Me.xmlResFilename.TabIndex = 24
        '
        'dgResults
        '
        Me.dgResults.AllowProgramUpdates = True
        Me.dgResults.AllowShowTotalRow = True
        Me.dgResults.DisplayBreadcrumb = True
        Me.dgResults.DisplayBreadcrumbDepth = 0
        Me.dgResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgResults.IncludeTotalsInCopyPaste = True
        Me.dgResults.Location = New System.Drawing.Point(3, 17)
        Me.dgResults.Name = "dgResults"
        Me.dgResults.Size = New System.Drawing.Size(566, 153)
        Me.dgResults.TabIndex = 25
        Me.dgResults.TableMode = False
        '
        'grpGridContainer
        '
        Me.grpGridContainer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpGridContainer.Controls.Add(Me.dgResults)
        Me.grpGridContainer.Location = New System.Drawing.Point(10, 360)
        Me.grpGridContainer.Name = "grpGridContainer"
        Me.grpGridContainer.Size = New System.Drawing.Size(572, 173)
        Me.grpGridContainer.TabIndex = 26
        Me.grpGridContainer.TabStop = False
        '
        'VissimSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 583)
        Me.Controls.Add(Me.grpGridContainer)
        Me.Controls.Add(Me.xmlResFilename)
        Me.Controls.Add(Me.xmlResFilePresent)
        Me.Controls.Add(Me.tabResults)
        Me.Controls.Add(Me.cmdExportSignalSettings)
        Me.Controls.Add(Me.cmdRunTRANSYT)
        Me.Controls.Add(Me.cmdDiscover)
        Me.Controls.Add(Me.grpCommonSettings)
        Me.Controls.Add(Me.grpPostRunSettings)
        Me.Controls.Add(Me.grpRunSettings)
        Me.MinimumSize = New System.Drawing.Size(578, 400)
        Me.Name = "VissimSettings"
        Me.Text = "VISSIM Settings"
        Me.grpRunSettings.ResumeLayout(False)
        Me.grpPostRunSettings.ResumeLayout(False)
        Me.grpCommonSettings.ResumeLayout(False)
        Me.grpGridContainer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpRunSettings As System.Windows.Forms.GroupBox
    Friend WithEvents grpPostRunSettings As System.Windows.Forms.GroupBox
    Friend WithEvents xmlSeeds As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlSpeed As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlResolution As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlVisualisation As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents xmlPVisualisation As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents xmlPSeed As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlPSpeed As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlPResolution As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents grpCommonSettings As System.Windows.Forms.GroupBox
    Friend WithEvents xmlOptimisationType As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents xmlCycletime As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents cmdDiscover As System.Windows.Forms.Button
    Friend WithEvents cmdRunTRANSYT As System.Windows.Forms.Button
    Friend WithEvents cmdExportSignalSettings As System.Windows.Forms.Button
    Friend WithEvents tabResults As System.Windows.Forms.TabControl
    Friend WithEvents xmlResFilePresent As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents xmlResFilename As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents dgResults As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents xmlTimePeriod As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlPTimePeriod As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlOptimisationLevel As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents xChkEnableOptimisation As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents grpGridContainer As System.Windows.Forms.GroupBox
End Class
End Namespace
