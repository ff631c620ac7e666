Namespace TRANSYT_GUI.Forms.DataEntry
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFuelParameters
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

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
        Me.components = New System.ComponentModel.Container
        Me.dgvFuelYear = New FrameworkGui.Controls.DataGrid.DataGrid
        Me.txtDescription = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.DataEditorCheckbox1 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.cmdExtrapolateFuelParameters = New System.Windows.Forms.Button
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTips
        '
        Me.fraTips.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraTips.Location = New System.Drawing.Point(0, 267)
        Me.fraTips.Size = New System.Drawing.Size(679, 60)
        '
        'dgvFuelYear
        '
        Me.dgvFuelYear.AllowProgramUpdates = True
        Me.dgvFuelYear.AutoSize = True
        Me.dgvFuelYear.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dgvFuelYear.DisplayBreadcrumb = True
        Me.dgvFuelYear.DisplayBreadcrumbDepth = 0
        Me.dgvFuelYear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFuelYear.IncludeTotalsInCopyPaste = True
        Me.dgvFuelYear.Location = New System.Drawing.Point(3, 82)
        Me.dgvFuelYear.MinimumSize = New System.Drawing.Size(100, 150)
        Me.dgvFuelYear.Name = "dgvFuelYear"
        Me.dgvFuelYear.Size = New System.Drawing.Size(673, 182)
        Me.dgvFuelYear.TabIndex = 506
        Me.dgvFuelYear.TableMode = False
        '
        'txtDescription
        '
        Me.txtDescription.AutoSize = True
        Me.txtDescription.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.txtDescription.BackColor = System.Drawing.Color.Transparent
        Me.txtDescription.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtDescription.ControlFontBold = False
        Me.txtDescription.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtDescription.ControlForeColor = System.Drawing.Color.Black
        Me.txtDescription.DesignLabelText = "[Description]"
        Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDescription.ForceVisible = False
        Me.txtDescription.LabelWidth = 80
        Me.txtDescription.Location = New System.Drawing.Point(3, 3)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ShowUnits = True
        Me.txtDescription.Size = New System.Drawing.Size(443, 24)
        Me.txtDescription.TabIndex = 31
        Me.txtDescription.Tag = "*/TRANSYTNetwork/NetworkOptions/FuelConsumption/FuelParameters/Description"
        '
        'DataEditorCheckbox1
        '
        Me.DataEditorCheckbox1.BackColor = System.Drawing.Color.Transparent
        Me.DataEditorCheckbox1.ControlBackColor = System.Drawing.Color.Transparent
        Me.DataEditorCheckbox1.ControlFontBold = True
        Me.DataEditorCheckbox1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.DataEditorCheckbox1.ControlForeColor = System.Drawing.Color.Black
        Me.DataEditorCheckbox1.DesignLabelText = "[Enable fuel consumption]"
        Me.DataEditorCheckbox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataEditorCheckbox1.ForceVisible = False
        Me.DataEditorCheckbox1.LabelWidth = 200
        Me.DataEditorCheckbox1.Location = New System.Drawing.Point(8, 8)
        Me.DataEditorCheckbox1.Margin = New System.Windows.Forms.Padding(8)
        Me.DataEditorCheckbox1.Name = "DataEditorCheckbox1"
        Me.DataEditorCheckbox1.ShowUnits = True
        Me.DataEditorCheckbox1.Size = New System.Drawing.Size(246, 23)
        Me.DataEditorCheckbox1.TabIndex = 30
        Me.DataEditorCheckbox1.Tag = "*/Options/ModelAndResults/EnableFuelConsumption"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel1, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.DataEditorCheckbox1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.dgvFuelYear, 0, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(679, 267)
        Me.TableLayoutPanel2.TabIndex = 31
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDescription, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdExtrapolateFuelParameters, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 42)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(673, 34)
        Me.TableLayoutPanel1.TabIndex = 508
        '
        'cmdExtrapolateFuelParameters
        '
        Me.cmdExtrapolateFuelParameters.AutoSize = True
        Me.cmdExtrapolateFuelParameters.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdExtrapolateFuelParameters.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdExtrapolateFuelParameters.Location = New System.Drawing.Point(452, 3)
        Me.cmdExtrapolateFuelParameters.Name = "cmdExtrapolateFuelParameters"
        Me.cmdExtrapolateFuelParameters.Size = New System.Drawing.Size(218, 28)
        Me.cmdExtrapolateFuelParameters.TabIndex = 32
        Me.cmdExtrapolateFuelParameters.Text = "Generate extrapolated fuel parameters..."
        Me.cmdExtrapolateFuelParameters.UseVisualStyleBackColor = True
        '
        'frmFuelParameters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(679, 327)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.MinimumSize = New System.Drawing.Size(50, 50)
        Me.Name = "frmFuelParameters"
        Me.Text = "Fuel Consumption Parameters"
        Me.Controls.SetChildIndex(Me.fraTips, 0)
        Me.Controls.SetChildIndex(Me.TableLayoutPanel2, 0)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataEditorCheckbox1 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents dgvFuelYear As FrameworkGui.Controls.DataGrid.DataGrid
    Friend WithEvents txtDescription As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdExtrapolateFuelParameters As System.Windows.Forms.Button
End Class
End Namespace
