Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserPreferences
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserPreferences))
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.OpenTempFolderLink = New System.Windows.Forms.LinkLabel()
        Me.OpenLogFolderLink = New System.Windows.Forms.LinkLabel()
        Me.ShowOpenGlDiagLink = New System.Windows.Forms.LinkLabel()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.ResetSuppressedMessagesLink = New System.Windows.Forms.LinkLabel()
        Me.OpenConfigFolderLink = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.SetColumnSpan(Me.PropertyGrid1, 6)
        Me.PropertyGrid1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PropertyGrid1.Location = New System.Drawing.Point(3, 3)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(596, 424)
        Me.PropertyGrid1.TabIndex = 0
        Me.PropertyGrid1.ToolbarVisible = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Image = CType(resources.GetObject("cmd_OK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(413, 433)
        Me.cmdOK.Name = "cmdOK"
        Me.TableLayoutPanel1.SetRowSpan(Me.cmdOK, 4)
        Me.cmdOK.Size = New System.Drawing.Size(90, 39)
        Me.cmdOK.TabIndex = 112
        Me.cmdOK.Text = "OK"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Image = CType(Global.FrameworkGui.Resources.pic_RedCross, System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(509, 433)
        Me.cmdCancel.Name = "cmdCancel"
        Me.TableLayoutPanel1.SetRowSpan(Me.cmdCancel, 4)
        Me.cmdCancel.Size = New System.Drawing.Size(90, 39)
        Me.cmdCancel.TabIndex = 111
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'OpenTempFolderLink
        '
        Me.OpenTempFolderLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OpenTempFolderLink.AutoSize = True
        Me.OpenTempFolderLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpenTempFolderLink.Location = New System.Drawing.Point(3, 436)
        Me.OpenTempFolderLink.Name = "openTempFolder"
        Me.OpenTempFolderLink.Size = New System.Drawing.Size(117, 13)
        Me.OpenTempFolderLink.TabIndex = 113
        Me.OpenTempFolderLink.TabStop = True
        Me.OpenTempFolderLink.Text = "Open temporary folder"
        '
        'OpenLogFolderLink
        '
        Me.OpenLogFolderLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OpenLogFolderLink.AutoSize = True
        Me.OpenLogFolderLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpenLogFolderLink.Location = New System.Drawing.Point(3, 449)
        Me.OpenLogFolderLink.Name = "openLogFolder"
        Me.OpenLogFolderLink.Size = New System.Drawing.Size(135, 13)
        Me.OpenLogFolderLink.TabIndex = 114
        Me.OpenLogFolderLink.TabStop = True
        Me.OpenLogFolderLink.Text = "Open application log folder"
        '
        'ShowOpenGlDiagLink
        '
        Me.ShowOpenGlDiagLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowOpenGlDiagLink.AutoSize = True
        Me.ShowOpenGlDiagLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShowOpenGlDiagLink.Location = New System.Drawing.Point(226, 449)
        Me.ShowOpenGlDiagLink.Name = "showOpenGlDiag"
        Me.ShowOpenGlDiagLink.Size = New System.Drawing.Size(61, 13)
        Me.ShowOpenGlDiagLink.TabIndex = 115
        Me.ShowOpenGlDiagLink.TabStop = True
        Me.ShowOpenGlDiagLink.Text = "Diagnostics"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDefaults.Image = CType(Global.FrameworkGui.Resources.pic_Reset, System.Drawing.Image)
        Me.cmdDefaults.Location = New System.Drawing.Point(317, 433)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.TableLayoutPanel1.SetRowSpan(Me.cmdDefaults, 4)
        Me.cmdDefaults.Size = New System.Drawing.Size(90, 39)
        Me.cmdDefaults.TabIndex = 116
        Me.cmdDefaults.Text = "Defaults"
        Me.cmdDefaults.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdDefaults.UseVisualStyleBackColor = True
        '
        'ResetSuppressedMessagesLink
        '
        Me.ResetSuppressedMessagesLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResetSuppressedMessagesLink.AutoSize = True
        Me.ResetSuppressedMessagesLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResetSuppressedMessagesLink.Location = New System.Drawing.Point(144, 462)
        Me.ResetSuppressedMessagesLink.Name = "resetSuppressedMessages"
        Me.ResetSuppressedMessagesLink.Size = New System.Drawing.Size(143, 13)
        Me.ResetSuppressedMessagesLink.TabIndex = 117
        Me.ResetSuppressedMessagesLink.TabStop = True
        Me.ResetSuppressedMessagesLink.Text = "Reset suppressed messages"
        '
        'OpenConfigFolderLink
        '
        Me.OpenConfigFolderLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OpenConfigFolderLink.AutoSize = True
        Me.OpenConfigFolderLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpenConfigFolderLink.Location = New System.Drawing.Point(3, 462)
        Me.OpenConfigFolderLink.Name = "openConfigFolder"
        Me.OpenConfigFolderLink.Size = New System.Drawing.Size(125, 13)
        Me.OpenConfigFolderLink.TabIndex = 118
        Me.OpenConfigFolderLink.TabStop = True
        Me.OpenConfigFolderLink.Text = "Open preferences folder"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.cmdDefaults, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PropertyGrid1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ResetSuppressedMessagesLink, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.OpenConfigFolderLink, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.ShowOpenGlDiagLink, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdOK, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 5, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.OpenTempFolderLink, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.OpenLogFolderLink, 0, 3)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 12)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(602, 475)
        Me.TableLayoutPanel1.TabIndex = 119
        '
        'frmUserPreferences
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(626, 499)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MinimumSize = New System.Drawing.Size(610, 296)
        Me.Name = "frmUserPreferences"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Preferences"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents OpenTempFolderLink As System.Windows.Forms.LinkLabel
    Friend WithEvents OpenLogFolderLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ShowOpenGlDiagLink As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents ResetSuppressedMessagesLink As System.Windows.Forms.LinkLabel
    Friend WithEvents OpenConfigFolderLink As System.Windows.Forms.LinkLabel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
End Class
End Namespace
