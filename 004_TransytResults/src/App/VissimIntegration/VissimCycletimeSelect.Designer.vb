Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.IO

Namespace App.VissimIntegration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class VissimCycletimeSelect
    Inherits System.Windows.Forms.Form

    ' The system makes a call to DISPOSE to clean up the component list.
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

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VissimCycletimeSelect))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkListSignalGroups = New System.Windows.Forms.CheckedListBox()
        Me.drpCycleTime = New System.Windows.Forms.ComboBox()
        Me.lblCycleTime = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(91, 277)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(63, 28)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(212, 31)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Select the cycle time of the Signals Controllers to import from the VISSIM file"
        '
        'chkListSignalGroups
        '
        Me.chkListSignalGroups.CheckOnClick = True
        Me.chkListSignalGroups.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkListSignalGroups.FormattingEnabled = True
        Me.chkListSignalGroups.Location = New System.Drawing.Point(17, 87)
        Me.chkListSignalGroups.Name = "chkListSignalGroups"
        Me.chkListSignalGroups.Size = New System.Drawing.Size(206, 184)
        Me.chkListSignalGroups.TabIndex = 4
        '
        'drpCycleTime
        '
        Me.drpCycleTime.FormattingEnabled = True
        Me.drpCycleTime.Location = New System.Drawing.Point(85, 52)
        Me.drpCycleTime.Name = "drpCycleTime"
        Me.drpCycleTime.Size = New System.Drawing.Size(138, 21)
        Me.drpCycleTime.TabIndex = 5
        '
        'lblCycleTime
        '
        Me.lblCycleTime.AutoSize = True
        Me.lblCycleTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCycleTime.Location = New System.Drawing.Point(17, 55)
        Me.lblCycleTime.Name = "lblCycleTime"
        Me.lblCycleTime.Size = New System.Drawing.Size(62, 13)
        Me.lblCycleTime.TabIndex = 6
        Me.lblCycleTime.Text = "Cycle Time:"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(160, 277)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(63, 28)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'VissimCycletimeSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(230, 314)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblCycleTime)
        Me.Controls.Add(Me.drpCycleTime)
        Me.Controls.Add(Me.chkListSignalGroups)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "VissimCycletimeSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Cycle Time"
        ' After Text: Mono sizes a window whose border style is set with no control box and no title as having no title bar.
        Me.ControlBox = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkListSignalGroups As System.Windows.Forms.CheckedListBox
    Friend WithEvents drpCycleTime As System.Windows.Forms.ComboBox
    Friend WithEvents lblCycleTime As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
End Namespace
