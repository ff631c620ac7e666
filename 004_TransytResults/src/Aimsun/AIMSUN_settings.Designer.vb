Namespace Aimsun
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AIMSUN_settings
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    'Form overrides dispose to clean up the component list.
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpRunSettings = New System.Windows.Forms.GroupBox()
        Me.xmlVisualisation = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.xmlSeeds = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.xmlResolution = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.grpCommonSettings = New System.Windows.Forms.GroupBox()
        Me.xmlOptimisationLevel = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.xmlOptimisationType = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.xmlCycletime = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.cmdDiscover = New System.Windows.Forms.Button()
        Me.cmdRunTRANSYT = New System.Windows.Forms.Button()
        Me.cmdExportSignalSettings = New System.Windows.Forms.Button()
        Me.dgResults = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.tabResults = New System.Windows.Forms.TabControl()
        Me.xmlEnableOptimisation = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.grpRunSettings.SuspendLayout()
        Me.grpCommonSettings.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpRunSettings
        '
        Me.grpRunSettings.Controls.Add(Me.xmlVisualisation)
        Me.grpRunSettings.Controls.Add(Me.xmlSeeds)
        Me.grpRunSettings.Controls.Add(Me.xmlResolution)
        Me.grpRunSettings.Location = New System.Drawing.Point(10, 97)
        Me.grpRunSettings.Name = "grpRunSettings"
        Me.grpRunSettings.Size = New System.Drawing.Size(272, 147)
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
        Me.xmlVisualisation.ControlForeColor = System.Drawing.Color.DarkBlue
        Me.xmlVisualisation.DesignLabelText = "Label1"
        Me.xmlVisualisation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xmlVisualisation.ForceVisible = False
        Me.xmlVisualisation.LabelWidth = 120
        Me.xmlVisualisation.Location = New System.Drawing.Point(6, 86)
        Me.xmlVisualisation.Name = "XmL_Visualisation"
        Me.xmlVisualisation.ShowUnits = True
        Me.xmlVisualisation.Size = New System.Drawing.Size(260, 25)
        Me.xmlVisualisation.TabIndex = 3
        '
        'xmlSeeds
        '
        Me.xmlSeeds.BackColor = System.Drawing.Color.Transparent
        Me.xmlSeeds.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlSeeds.ControlFontBold = True
        Me.xmlSeeds.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlSeeds.ControlForeColor = System.Drawing.Color.DarkBlue
        Me.xmlSeeds.DesignLabelText = "Label1"
        Me.xmlSeeds.ForceVisible = False
        Me.xmlSeeds.LabelWidth = 120
        Me.xmlSeeds.Location = New System.Drawing.Point(6, 53)
        Me.xmlSeeds.Name = "XmL_Seeds"
        Me.xmlSeeds.ShowUnits = True
        Me.xmlSeeds.Size = New System.Drawing.Size(260, 25)
        Me.xmlSeeds.TabIndex = 2
        '
        'xmlResolution
        '
        Me.xmlResolution.BackColor = System.Drawing.Color.Transparent
        Me.xmlResolution.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlResolution.ControlFontBold = True
        Me.xmlResolution.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlResolution.ControlForeColor = System.Drawing.Color.DarkBlue
        Me.xmlResolution.DesignLabelText = "Label1"
        Me.xmlResolution.ForceVisible = False
        Me.xmlResolution.LabelWidth = 120
        Me.xmlResolution.Location = New System.Drawing.Point(6, 20)
        Me.xmlResolution.Name = "XmL_Resolution"
        Me.xmlResolution.ShowUnits = True
        Me.xmlResolution.Size = New System.Drawing.Size(260, 25)
        Me.xmlResolution.TabIndex = 0
        '
        'grpCommonSettings
        '
        Me.grpCommonSettings.Controls.Add(Me.xmlEnableOptimisation)
        Me.grpCommonSettings.Controls.Add(Me.xmlOptimisationLevel)
        Me.grpCommonSettings.Controls.Add(Me.xmlOptimisationType)
        Me.grpCommonSettings.Controls.Add(Me.xmlCycletime)
        Me.grpCommonSettings.Location = New System.Drawing.Point(10, 12)
        Me.grpCommonSettings.Name = "grpCommonSettings"
        Me.grpCommonSettings.Size = New System.Drawing.Size(550, 79)
        Me.grpCommonSettings.TabIndex = 6
        Me.grpCommonSettings.TabStop = False
        Me.grpCommonSettings.Text = "Common Settings"
        '
        'xmlOptimisationLevel
        '
        Me.xmlOptimisationLevel.BackColor = System.Drawing.Color.Transparent
        Me.xmlOptimisationLevel.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlOptimisationLevel.ControlFontBold = True
        Me.xmlOptimisationLevel.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlOptimisationLevel.ControlForeColor = System.Drawing.Color.DarkBlue
        Me.xmlOptimisationLevel.DesignLabelText = "Label1"
        Me.xmlOptimisationLevel.ForceVisible = False
        Me.xmlOptimisationLevel.LabelWidth = 115
        Me.xmlOptimisationLevel.Location = New System.Drawing.Point(272, 47)
        Me.xmlOptimisationLevel.Name = "XmL_Optimisation_Level"
        Me.xmlOptimisationLevel.ShowUnits = True
        Me.xmlOptimisationLevel.Size = New System.Drawing.Size(272, 26)
        Me.xmlOptimisationLevel.TabIndex = 9
        '
        'xmlOptimisationType
        '
        Me.xmlOptimisationType.BackColor = System.Drawing.Color.Transparent
        Me.xmlOptimisationType.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlOptimisationType.ControlFontBold = True
        Me.xmlOptimisationType.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlOptimisationType.ControlForeColor = System.Drawing.Color.DarkBlue
        Me.xmlOptimisationType.DesignLabelText = "Label1"
        Me.xmlOptimisationType.ForceVisible = False
        Me.xmlOptimisationType.LabelWidth = 115
        Me.xmlOptimisationType.Location = New System.Drawing.Point(272, 15)
        Me.xmlOptimisationType.Name = "XmL_Optimisation_Type"
        Me.xmlOptimisationType.ShowUnits = True
        Me.xmlOptimisationType.Size = New System.Drawing.Size(272, 26)
        Me.xmlOptimisationType.TabIndex = 8
        '
        'xmlCycletime
        '
        Me.xmlCycletime.BackColor = System.Drawing.Color.Transparent
        Me.xmlCycletime.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlCycletime.ControlFontBold = True
        Me.xmlCycletime.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlCycletime.ControlForeColor = System.Drawing.Color.DarkBlue
        Me.xmlCycletime.DesignLabelText = "Label1"
        Me.xmlCycletime.ForceVisible = False
        Me.xmlCycletime.LabelWidth = 175
        Me.xmlCycletime.Location = New System.Drawing.Point(6, 15)
        Me.xmlCycletime.Name = "XmL_Cycletime"
        Me.xmlCycletime.ShowUnits = True
        Me.xmlCycletime.Size = New System.Drawing.Size(260, 25)
        Me.xmlCycletime.TabIndex = 6
        '
        'cmdDiscover
        '
        Me.cmdDiscover.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.cmdDiscover.Image = GuiResources.UiResources.pic_Zoom
        Me.cmdDiscover.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDiscover.Location = New System.Drawing.Point(6, 96)
        Me.cmdDiscover.Name = "cmdDiscover"
        Me.cmdDiscover.Size = New System.Drawing.Size(260, 35)
        Me.cmdDiscover.TabIndex = 9
        Me.cmdDiscover.Text = "Discover Aimsun Result Items"
        Me.cmdDiscover.UseVisualStyleBackColor = True
        '
        'cmdRunTRANSYT
        '
        Me.cmdRunTRANSYT.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdRunTRANSYT.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRunTRANSYT.Image = GuiResources.UiResources.pic_run
        Me.cmdRunTRANSYT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdRunTRANSYT.Location = New System.Drawing.Point(6, 58)
        Me.cmdRunTRANSYT.Name = "cmdRunTRANSYT"
        Me.cmdRunTRANSYT.Size = New System.Drawing.Size(260, 32)
        Me.cmdRunTRANSYT.TabIndex = 10
        Me.cmdRunTRANSYT.Text = "Run TRANSYT "
        Me.cmdRunTRANSYT.UseVisualStyleBackColor = True
        '
        'cmdExportSignalSettings
        '
        Me.cmdExportSignalSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExportSignalSettings.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExportSignalSettings.Image = GuiResources.UiResources.pic_goto
        Me.cmdExportSignalSettings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExportSignalSettings.Location = New System.Drawing.Point(6, 20)
        Me.cmdExportSignalSettings.Name = "cmdExportSignalSettings"
        Me.cmdExportSignalSettings.Size = New System.Drawing.Size(260, 32)
        Me.cmdExportSignalSettings.TabIndex = 11
        Me.cmdExportSignalSettings.Text = "Export signal timings to Aimsun"
        Me.cmdExportSignalSettings.UseVisualStyleBackColor = True
        '
        'dgResults
        '
        Me.dgResults.AllowProgramUpdates = True
        Me.dgResults.AllowShowTotalRow = True
        Me.dgResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgResults.DisplayBreadcrumb = True
        Me.dgResults.DisplayBreadcrumbDepth = 0
        Me.dgResults.Location = New System.Drawing.Point(14, 285)
        Me.dgResults.Name = "dgResults"
        Me.dgResults.Size = New System.Drawing.Size(540, 216)
        Me.dgResults.TabIndex = 25
        Me.dgResults.TableMode = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdExportSignalSettings)
        Me.GroupBox1.Controls.Add(Me.cmdRunTRANSYT)
        Me.GroupBox1.Controls.Add(Me.cmdDiscover)
        Me.GroupBox1.Location = New System.Drawing.Point(288, 97)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(272, 147)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        '
        'tabResults
        '
        Me.tabResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabResults.Location = New System.Drawing.Point(10, 250)
        Me.tabResults.Name = "tabResults"
        Me.tabResults.SelectedIndex = 0
        Me.tabResults.Size = New System.Drawing.Size(550, 29)
        Me.tabResults.TabIndex = 22
        '
        'xmlEnableOptimisation
        '
        Me.xmlEnableOptimisation.BackColor = System.Drawing.Color.Transparent
        Me.xmlEnableOptimisation.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlEnableOptimisation.ControlFontBold = True
        Me.xmlEnableOptimisation.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlEnableOptimisation.ControlForeColor = System.Drawing.Color.DarkBlue
        Me.xmlEnableOptimisation.DesignLabelText = "[enable optimisation]"
        Me.xmlEnableOptimisation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xmlEnableOptimisation.ForceVisible = False
        Me.xmlEnableOptimisation.LabelWidth = 180
        Me.xmlEnableOptimisation.Location = New System.Drawing.Point(6, 46)
        Me.xmlEnableOptimisation.Name = "Xml_enable_optimisation"
        Me.xmlEnableOptimisation.ShowUnits = True
        Me.xmlEnableOptimisation.Size = New System.Drawing.Size(260, 25)
        Me.xmlEnableOptimisation.TabIndex = 10
        '
        'AIMSUN_settings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 513)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.dgResults)
        Me.Controls.Add(Me.tabResults)
        Me.Controls.Add(Me.grpCommonSettings)
        Me.Controls.Add(Me.grpRunSettings)
        Me.MinimumSize = New System.Drawing.Size(578, 400)
        Me.Name = "AIMSUN_settings"
        Me.Text = "Aimsun Settings"
        Me.grpRunSettings.ResumeLayout(False)
        Me.grpCommonSettings.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpRunSettings As System.Windows.Forms.GroupBox
    Friend WithEvents xmlSeeds As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlResolution As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlVisualisation As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents grpCommonSettings As System.Windows.Forms.GroupBox
    Friend WithEvents xmlOptimisationType As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents xmlCycletime As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents cmdDiscover As System.Windows.Forms.Button
    Friend WithEvents cmdRunTRANSYT As System.Windows.Forms.Button
    Friend WithEvents cmdExportSignalSettings As System.Windows.Forms.Button
    Friend WithEvents dgResults As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tabResults As System.Windows.Forms.TabControl
    Friend WithEvents xmlOptimisationLevel As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents xmlEnableOptimisation As FrameworkGui.Controls.XmlFields.XmlCheckboxField
End Class
End Namespace
