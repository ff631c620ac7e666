Namespace LaneSimulationUi
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MergePositionButtonGrid
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.chkTopLeft = New System.Windows.Forms.CheckBox()
        Me.chkMiddleLeft = New System.Windows.Forms.CheckBox()
        Me.chkBottomLeft = New System.Windows.Forms.CheckBox()
        Me.chkCentre = New System.Windows.Forms.CheckBox()
        Me.chkBottomCentre = New System.Windows.Forms.CheckBox()
        Me.chkTopCentre = New System.Windows.Forms.CheckBox()
        Me.chkTopRight = New System.Windows.Forms.CheckBox()
        Me.chkMiddleRight = New System.Windows.Forms.CheckBox()
        Me.chkBottomRight = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout
        '
        'chkTopLeft
        '
        Me.chkTopLeft.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.chkTopLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.chkTopLeft.Name = "chkTopLeft"
        Me.chkTopLeft.Size = New System.Drawing.Size(30, 25)
        Me.chkTopLeft.TabIndex = 0
        Me.chkTopLeft.UseVisualStyleBackColor = true
        '
        'chkMiddleLeft
        '
        Me.chkMiddleLeft.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkMiddleLeft.Location = New System.Drawing.Point(0, 25)
        Me.chkMiddleLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.chkMiddleLeft.Name = "chkMiddleLeft"
        Me.chkMiddleLeft.Size = New System.Drawing.Size(30, 25)
        Me.chkMiddleLeft.TabIndex = 1
        Me.chkMiddleLeft.UseVisualStyleBackColor = true
        '
        'chkBottomLeft
        '
        Me.chkBottomLeft.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkBottomLeft.Location = New System.Drawing.Point(0, 50)
        Me.chkBottomLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.chkBottomLeft.Name = "chkBottomLeft"
        Me.chkBottomLeft.Size = New System.Drawing.Size(30, 25)
        Me.chkBottomLeft.TabIndex = 2
        Me.chkBottomLeft.UseVisualStyleBackColor = true
        '
        'chkCentre
        '
        Me.chkCentre.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkCentre.Location = New System.Drawing.Point(30, 25)
        Me.chkCentre.Margin = New System.Windows.Forms.Padding(0)
        Me.chkCentre.Name = "chkCentre"
        Me.chkCentre.Size = New System.Drawing.Size(30, 25)
        Me.chkCentre.TabIndex = 3
        Me.chkCentre.UseVisualStyleBackColor = true
        '
        'chkBottomCentre
        '
        Me.chkBottomCentre.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkBottomCentre.Location = New System.Drawing.Point(30, 50)
        Me.chkBottomCentre.Margin = New System.Windows.Forms.Padding(0)
        Me.chkBottomCentre.Name = "chkBottomCentre"
        Me.chkBottomCentre.Size = New System.Drawing.Size(30, 25)
        Me.chkBottomCentre.TabIndex = 4
        Me.chkBottomCentre.UseVisualStyleBackColor = true
        '
        'chkTopCentre
        '
        Me.chkTopCentre.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkTopCentre.Location = New System.Drawing.Point(30, 0)
        Me.chkTopCentre.Margin = New System.Windows.Forms.Padding(0)
        Me.chkTopCentre.Name = "chkTopCentre"
        Me.chkTopCentre.Size = New System.Drawing.Size(30, 25)
        Me.chkTopCentre.TabIndex = 5
        Me.chkTopCentre.UseVisualStyleBackColor = true
        '
        'chkTopRight
        '
        Me.chkTopRight.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkTopRight.Location = New System.Drawing.Point(60, 0)
        Me.chkTopRight.Margin = New System.Windows.Forms.Padding(0)
        Me.chkTopRight.Name = "chkTopRight"
        Me.chkTopRight.Size = New System.Drawing.Size(30, 25)
        Me.chkTopRight.TabIndex = 6
        Me.chkTopRight.UseVisualStyleBackColor = true
        '
        'chkMiddleRight
        '
        Me.chkMiddleRight.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkMiddleRight.Checked = true
        Me.chkMiddleRight.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMiddleRight.Location = New System.Drawing.Point(60, 25)
        Me.chkMiddleRight.Margin = New System.Windows.Forms.Padding(0)
        Me.chkMiddleRight.Name = "chkMiddleRight"
        Me.chkMiddleRight.Size = New System.Drawing.Size(30, 25)
        Me.chkMiddleRight.TabIndex = 7
        Me.chkMiddleRight.UseVisualStyleBackColor = true
        '
        'chkBottomRight
        '
        Me.chkBottomRight.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkBottomRight.Location = New System.Drawing.Point(60, 50)
        Me.chkBottomRight.Margin = New System.Windows.Forms.Padding(0)
        Me.chkBottomRight.Name = "chkBottomRight"
        Me.chkBottomRight.Size = New System.Drawing.Size(30, 25)
        Me.chkBottomRight.TabIndex = 8
        Me.chkBottomRight.UseVisualStyleBackColor = true
        '
        'MergePositionButtonGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkBottomRight)
        Me.Controls.Add(Me.chkMiddleRight)
        Me.Controls.Add(Me.chkTopRight)
        Me.Controls.Add(Me.chkTopCentre)
        Me.Controls.Add(Me.chkBottomCentre)
        Me.Controls.Add(Me.chkCentre)
        Me.Controls.Add(Me.chkBottomLeft)
        Me.Controls.Add(Me.chkMiddleLeft)
        Me.Controls.Add(Me.chkTopLeft)
        Me.Name = "MergePositionButtonGrid"
        Me.Size = New System.Drawing.Size(90, 75)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents chkTopLeft As System.Windows.Forms.CheckBox
    Friend WithEvents chkMiddleLeft As System.Windows.Forms.CheckBox
    Friend WithEvents chkBottomLeft As System.Windows.Forms.CheckBox
    Friend WithEvents chkCentre As System.Windows.Forms.CheckBox
    Friend WithEvents chkBottomCentre As System.Windows.Forms.CheckBox
    Friend WithEvents chkTopCentre As System.Windows.Forms.CheckBox
    Friend WithEvents chkTopRight As System.Windows.Forms.CheckBox
    Friend WithEvents chkMiddleRight As System.Windows.Forms.CheckBox
    Friend WithEvents chkBottomRight As System.Windows.Forms.CheckBox

End Class
End Namespace
