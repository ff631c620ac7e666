Namespace FlowOverlay
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFlowOptions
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
        Me.cmbLocalMatrix = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbFrom = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbTo = New System.Windows.Forms.ComboBox()
        Me.optColourOrigin = New System.Windows.Forms.RadioButton()
        Me.optColourDest = New System.Windows.Forms.RadioButton()
        Me.optWide = New System.Windows.Forms.RadioButton()
        Me.optLocal = New System.Windows.Forms.RadioButton()
        Me.optBandwidth = New System.Windows.Forms.RadioButton()
        Me.optBoxes = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.optColourNone = New System.Windows.Forms.RadioButton()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.optDemandScaled = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.optLost = New System.Windows.Forms.RadioButton()
        Me.optNone = New System.Windows.Forms.RadioButton()
        Me.optActual = New System.Windows.Forms.RadioButton()
        Me.optDemand = New System.Windows.Forms.RadioButton()
        Me.chkUseFilters = New System.Windows.Forms.CheckBox()
        Me.lblWAMatrix = New System.Windows.Forms.Label()
        Me.cmbWAMatrix = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbToWA = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbFromWA = New System.Windows.Forms.ComboBox()
        Me.sldOverlayBoxWidth = New FrameworkGui.Controls.AdvancedSlider()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.pnlFilterLocal = New System.Windows.Forms.Panel()
        Me.pnlFilterWA = New System.Windows.Forms.Panel()
        Me.pnlDemandByPath = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.pnlFilters.SuspendLayout()
        Me.pnlFilterLocal.SuspendLayout()
        Me.pnlFilterWA.SuspendLayout()
        Me.pnlDemandByPath.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbLocalMatrix
        '
        Me.cmbLocalMatrix.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLocalMatrix.FormattingEnabled = True
        Me.cmbLocalMatrix.Location = New System.Drawing.Point(12, 23)
        Me.cmbLocalMatrix.Name = "cmbLocalMatrix"
        Me.cmbLocalMatrix.Size = New System.Drawing.Size(94, 21)
        Me.cmbLocalMatrix.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Local Matrix"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(124, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "From"
        '
        'cmbFrom
        '
        Me.cmbFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrom.FormattingEnabled = True
        Me.cmbFrom.Location = New System.Drawing.Point(127, 23)
        Me.cmbFrom.Name = "cmbFrom"
        Me.cmbFrom.Size = New System.Drawing.Size(94, 21)
        Me.cmbFrom.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(237, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(19, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "To"
        '
        'cmbTo
        '
        Me.cmbTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTo.FormattingEnabled = True
        Me.cmbTo.Location = New System.Drawing.Point(240, 23)
        Me.cmbTo.Name = "cmbTo"
        Me.cmbTo.Size = New System.Drawing.Size(94, 21)
        Me.cmbTo.TabIndex = 6
        '
        'optColourOrigin
        '
        Me.optColourOrigin.AutoSize = True
        Me.optColourOrigin.Location = New System.Drawing.Point(10, 37)
        Me.optColourOrigin.Name = "optColourOrigin"
        Me.optColourOrigin.Size = New System.Drawing.Size(66, 17)
        Me.optColourOrigin.TabIndex = 12
        Me.optColourOrigin.TabStop = True
        Me.optColourOrigin.Text = "By origin"
        Me.optColourOrigin.UseVisualStyleBackColor = True
        '
        'optColourDest
        '
        Me.optColourDest.AutoSize = True
        Me.optColourDest.Location = New System.Drawing.Point(10, 55)
        Me.optColourDest.Name = "optColourDest"
        Me.optColourDest.Size = New System.Drawing.Size(93, 17)
        Me.optColourDest.TabIndex = 13
        Me.optColourDest.TabStop = True
        Me.optColourDest.Text = "By destination"
        Me.optColourDest.UseVisualStyleBackColor = True
        '
        'optWide
        '
        Me.optWide.AutoSize = True
        Me.optWide.Location = New System.Drawing.Point(6, 38)
        Me.optWide.Name = "optWide"
        Me.optWide.Size = New System.Drawing.Size(118, 17)
        Me.optWide.TabIndex = 15
        Me.optWide.TabStop = True
        Me.optWide.Text = "Wide-area matrices"
        Me.optWide.UseVisualStyleBackColor = True
        '
        'optLocal
        '
        Me.optLocal.AutoSize = True
        Me.optLocal.Location = New System.Drawing.Point(6, 19)
        Me.optLocal.Name = "optLocal"
        Me.optLocal.Size = New System.Drawing.Size(92, 17)
        Me.optLocal.TabIndex = 14
        Me.optLocal.TabStop = True
        Me.optLocal.Text = "Local Matrices"
        Me.optLocal.UseVisualStyleBackColor = True
        '
        'optBandwidth
        '
        Me.optBandwidth.AutoSize = True
        Me.optBandwidth.Location = New System.Drawing.Point(7, 38)
        Me.optBandwidth.Name = "optBandwidth"
        Me.optBandwidth.Size = New System.Drawing.Size(75, 17)
        Me.optBandwidth.TabIndex = 17
        Me.optBandwidth.TabStop = True
        Me.optBandwidth.Text = "Bandwidth"
        Me.optBandwidth.UseVisualStyleBackColor = True
        '
        'optBoxes
        '
        Me.optBoxes.AutoSize = True
        Me.optBoxes.Location = New System.Drawing.Point(7, 19)
        Me.optBoxes.Name = "optBoxes"
        Me.optBoxes.Size = New System.Drawing.Size(54, 17)
        Me.optBoxes.TabIndex = 16
        Me.optBoxes.TabStop = True
        Me.optBoxes.Text = "Boxes"
        Me.optBoxes.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.optLocal)
        Me.Panel1.Controls.Add(Me.optWide)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(136, 82)
        Me.Panel1.TabIndex = 18
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(23, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 11)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "(requires assignment run)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(3, 3)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Matrix type"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.optColourNone)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.optColourOrigin)
        Me.Panel2.Controls.Add(Me.optColourDest)
        Me.Panel2.Location = New System.Drawing.Point(142, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(111, 82)
        Me.Panel2.TabIndex = 19
        '
        'optColourNone
        '
        Me.optColourNone.AutoSize = True
        Me.optColourNone.Location = New System.Drawing.Point(10, 19)
        Me.optColourNone.Name = "optColourNone"
        Me.optColourNone.Size = New System.Drawing.Size(50, 17)
        Me.optColourNone.TabIndex = 18
        Me.optColourNone.TabStop = True
        Me.optColourNone.Text = "None"
        Me.optColourNone.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(3, 3)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(83, 13)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Colour coding"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label9)
        Me.Panel3.Controls.Add(Me.optBoxes)
        Me.Panel3.Controls.Add(Me.optBandwidth)
        Me.Panel3.Location = New System.Drawing.Point(261, 81)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(88, 64)
        Me.Panel3.TabIndex = 20
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(3, 3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(79, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Display style"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.optDemandScaled)
        Me.Panel4.Controls.Add(Me.optLost)
        Me.Panel4.Controls.Add(Me.optNone)
        Me.Panel4.Controls.Add(Me.optActual)
        Me.Panel4.Controls.Add(Me.optDemand)
        Me.Panel4.Location = New System.Drawing.Point(0, 19)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(357, 56)
        Me.Panel4.TabIndex = 21
        '
        'optDemandScaled
        '
        Me.optDemandScaled.AutoSize = True
        Me.optDemandScaled.Location = New System.Drawing.Point(217, 5)
        Me.optDemandScaled.Name = "optDemandScaled"
        Me.optDemandScaled.Size = New System.Drawing.Size(105, 17)
        Me.optDemandScaled.TabIndex = 6
        Me.optDemandScaled.TabStop = True
        Me.optDemandScaled.Text = "Demand (scaled)"
        Me.optDemandScaled.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(259, 5)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(90, 11)
        Me.Label10.TabIndex = 5
        Me.Label10.Text = "* requires model run"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'optLost
        '
        Me.optLost.AutoSize = True
        Me.optLost.Location = New System.Drawing.Point(110, 26)
        Me.optLost.Name = "optLost"
        Me.optLost.Size = New System.Drawing.Size(242, 17)
        Me.optLost.TabIndex = 4
        Me.optLost.TabStop = True
        Me.optLost.Text = "Lost flow* (Demand (scaled) minus Achieved)"
        Me.optLost.UseVisualStyleBackColor = True
        '
        'optNone
        '
        Me.optNone.AutoSize = True
        Me.optNone.Location = New System.Drawing.Point(6, 5)
        Me.optNone.Name = "optNone"
        Me.optNone.Size = New System.Drawing.Size(50, 17)
        Me.optNone.TabIndex = 3
        Me.optNone.TabStop = True
        Me.optNone.Text = "None"
        Me.optNone.UseVisualStyleBackColor = True
        '
        'optActual
        '
        Me.optActual.AutoSize = True
        Me.optActual.Location = New System.Drawing.Point(6, 26)
        Me.optActual.Name = "optActual"
        Me.optActual.Size = New System.Drawing.Size(98, 17)
        Me.optActual.TabIndex = 1
        Me.optActual.TabStop = True
        Me.optActual.Text = "Achieved flow*"
        Me.optActual.UseVisualStyleBackColor = True
        '
        'optDemand
        '
        Me.optDemand.AutoSize = True
        Me.optDemand.Location = New System.Drawing.Point(110, 5)
        Me.optDemand.Name = "optDemand"
        Me.optDemand.Size = New System.Drawing.Size(64, 17)
        Me.optDemand.TabIndex = 0
        Me.optDemand.TabStop = True
        Me.optDemand.Text = "Demand"
        Me.optDemand.UseVisualStyleBackColor = True
        '
        'chkUseFilters
        '
        Me.chkUseFilters.AutoSize = True
        Me.chkUseFilters.Location = New System.Drawing.Point(6, 174)
        Me.chkUseFilters.Name = "chkUseFilters"
        Me.chkUseFilters.Size = New System.Drawing.Size(76, 17)
        Me.chkUseFilters.TabIndex = 22
        Me.chkUseFilters.Text = "Use Filters"
        Me.chkUseFilters.UseVisualStyleBackColor = True
        '
        'lblWAMatrix
        '
        Me.lblWAMatrix.AutoSize = True
        Me.lblWAMatrix.Location = New System.Drawing.Point(9, 64)
        Me.lblWAMatrix.Name = "lblWAMatrix"
        Me.lblWAMatrix.Size = New System.Drawing.Size(90, 13)
        Me.lblWAMatrix.TabIndex = 24
        Me.lblWAMatrix.Text = "Wide-area Matrix"
        '
        'cmbWAMatrix
        '
        Me.cmbWAMatrix.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWAMatrix.FormattingEnabled = True
        Me.cmbWAMatrix.Location = New System.Drawing.Point(12, 80)
        Me.cmbWAMatrix.Name = "cmbWAMatrix"
        Me.cmbWAMatrix.Size = New System.Drawing.Size(94, 21)
        Me.cmbWAMatrix.TabIndex = 23
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(246, 64)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(19, 13)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "To"
        '
        'cmbToWA
        '
        Me.cmbToWA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbToWA.FormattingEnabled = True
        Me.cmbToWA.Location = New System.Drawing.Point(240, 80)
        Me.cmbToWA.Name = "cmbToWA"
        Me.cmbToWA.Size = New System.Drawing.Size(94, 21)
        Me.cmbToWA.TabIndex = 27
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(129, 64)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(31, 13)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "From"
        '
        'cmbFromWA
        '
        Me.cmbFromWA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFromWA.FormattingEnabled = True
        Me.cmbFromWA.Location = New System.Drawing.Point(127, 80)
        Me.cmbFromWA.Name = "cmbFromWA"
        Me.cmbFromWA.Size = New System.Drawing.Size(94, 21)
        Me.cmbFromWA.TabIndex = 25
        '
        'sldOverlayBoxWidth
        '
        Me.sldOverlayBoxWidth.Caption = "Overlays Width Scaler"
        Me.sldOverlayBoxWidth.LabelWidth = 150
        Me.sldOverlayBoxWidth.Location = New System.Drawing.Point(0, 310)
        Me.sldOverlayBoxWidth.Margin = New System.Windows.Forms.Padding(4)
        Me.sldOverlayBoxWidth.Max = 10.0R
        Me.sldOverlayBoxWidth.Min = 0.1R
        Me.sldOverlayBoxWidth.Name = "sldOverlayBoxWidth"
        Me.sldOverlayBoxWidth.Scaler = 100
        Me.sldOverlayBoxWidth.Size = New System.Drawing.Size(357, 28)
        Me.sldOverlayBoxWidth.TabIndex = 125
        Me.sldOverlayBoxWidth.ValueIn = 0.496R
        Me.sldOverlayBoxWidth.ValueLabelVisible = False
        '
        'pnlFilters
        '
        Me.pnlFilters.Controls.Add(Me.pnlFilterLocal)
        Me.pnlFilters.Controls.Add(Me.pnlFilterWA)
        Me.pnlFilters.Location = New System.Drawing.Point(0, 197)
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(349, 106)
        Me.pnlFilters.TabIndex = 126
        '
        'pnlFilterLocal
        '
        Me.pnlFilterLocal.Controls.Add(Me.Label3)
        Me.pnlFilterLocal.Controls.Add(Me.cmbTo)
        Me.pnlFilterLocal.Controls.Add(Me.cmbFrom)
        Me.pnlFilterLocal.Controls.Add(Me.Label2)
        Me.pnlFilterLocal.Controls.Add(Me.cmbLocalMatrix)
        Me.pnlFilterLocal.Controls.Add(Me.Label1)
        Me.pnlFilterLocal.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilterLocal.Location = New System.Drawing.Point(0, 0)
        Me.pnlFilterLocal.Name = "pnlFilterLocal"
        Me.pnlFilterLocal.Size = New System.Drawing.Size(349, 51)
        Me.pnlFilterLocal.TabIndex = 30
        '
        'pnlFilterWA
        '
        Me.pnlFilterWA.Controls.Add(Me.Label5)
        Me.pnlFilterWA.Controls.Add(Me.cmbWAMatrix)
        Me.pnlFilterWA.Controls.Add(Me.lblWAMatrix)
        Me.pnlFilterWA.Controls.Add(Me.cmbFromWA)
        Me.pnlFilterWA.Controls.Add(Me.Label6)
        Me.pnlFilterWA.Controls.Add(Me.cmbToWA)
        Me.pnlFilterWA.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFilterWA.Location = New System.Drawing.Point(0, -8)
        Me.pnlFilterWA.Name = "pnlFilterWA"
        Me.pnlFilterWA.Size = New System.Drawing.Size(349, 114)
        Me.pnlFilterWA.TabIndex = 29
        '
        'pnlDemandByPath
        '
        Me.pnlDemandByPath.Controls.Add(Me.Panel1)
        Me.pnlDemandByPath.Controls.Add(Me.Panel2)
        Me.pnlDemandByPath.Location = New System.Drawing.Point(0, 81)
        Me.pnlDemandByPath.Name = "pnlDemandByPath"
        Me.pnlDemandByPath.Size = New System.Drawing.Size(349, 87)
        Me.pnlDemandByPath.TabIndex = 127
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(3, 6)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(61, 13)
        Me.Label11.TabIndex = 128
        Me.Label11.Text = "Flow type"
        '
        'frmFlowOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(365, 340)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlDemandByPath)
        Me.Controls.Add(Me.pnlFilters)
        Me.Controls.Add(Me.sldOverlayBoxWidth)
        Me.Controls.Add(Me.chkUseFilters)
        Me.Controls.Add(Me.Panel4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmFlowOptions"
        Me.Text = "Flow Overlay"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilterLocal.ResumeLayout(False)
        Me.pnlFilterLocal.PerformLayout()
        Me.pnlFilterWA.ResumeLayout(False)
        Me.pnlFilterWA.PerformLayout()
        Me.pnlDemandByPath.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbLocalMatrix As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbFrom As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbTo As System.Windows.Forms.ComboBox
    Friend WithEvents optColourOrigin As System.Windows.Forms.RadioButton
    Friend WithEvents optColourDest As System.Windows.Forms.RadioButton
    Friend WithEvents optWide As System.Windows.Forms.RadioButton
    Friend WithEvents optLocal As System.Windows.Forms.RadioButton
    Friend WithEvents optBandwidth As System.Windows.Forms.RadioButton
    Friend WithEvents optBoxes As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents optActual As System.Windows.Forms.RadioButton
    Friend WithEvents optDemand As System.Windows.Forms.RadioButton
    Friend WithEvents chkUseFilters As System.Windows.Forms.CheckBox
    Friend WithEvents optNone As System.Windows.Forms.RadioButton
    Friend WithEvents lblWAMatrix As System.Windows.Forms.Label
    Friend WithEvents cmbWAMatrix As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbToWA As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbFromWA As System.Windows.Forms.ComboBox
    Friend WithEvents sldOverlayBoxWidth As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents pnlFilters As System.Windows.Forms.Panel
    Friend WithEvents pnlDemandByPath As System.Windows.Forms.Panel
    Friend WithEvents pnlFilterLocal As System.Windows.Forms.Panel
    Friend WithEvents pnlFilterWA As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents optColourNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents optLost As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents optDemandScaled As System.Windows.Forms.RadioButton
End Class
End Namespace
