Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegistrationManager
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRegistrationManager))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.flwAdditionalProducts = New System.Windows.Forms.FlowLayoutPanel()
        Me.grpMainProduct = New System.Windows.Forms.GroupBox()
        Me.flwMainProduct = New System.Windows.Forms.FlowLayoutPanel()
        Me.grpAdditionalProducts = New System.Windows.Forms.GroupBox()
        Me.flwMain = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.grpMainProduct.SuspendLayout()
        Me.grpAdditionalProducts.SuspendLayout()
        Me.flwMain.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Image = Global.FrameworkGui.Resources.pic_OK
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(388, 7)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(3, 16, 3, 3)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(81, 30)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "OK"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'flwAdditionalProducts
        '
        Me.flwAdditionalProducts.AutoSize = True
        Me.flwAdditionalProducts.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ' Not docked: under Mono an auto-sized panel filling an auto-sized group box grows without end.
        Me.flwAdditionalProducts.Dock = System.Windows.Forms.DockStyle.None
        Me.flwAdditionalProducts.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flwAdditionalProducts.Location = New System.Drawing.Point(20, 22)
        Me.flwAdditionalProducts.Name = "flwAdditionalProducts"
        Me.flwAdditionalProducts.Size = New System.Drawing.Size(177, 15)
        Me.flwAdditionalProducts.TabIndex = 0
        '
        'grpMainProduct
        '
        Me.grpMainProduct.AutoSize = True
        Me.grpMainProduct.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpMainProduct.Controls.Add(Me.flwMainProduct)
        Me.grpMainProduct.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpMainProduct.Location = New System.Drawing.Point(12, 107)
        Me.grpMainProduct.MinimumSize = New System.Drawing.Size(200, 40)
        Me.grpMainProduct.Name = "grpMainProduct"
        Me.grpMainProduct.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.grpMainProduct.Size = New System.Drawing.Size(200, 40)
        Me.grpMainProduct.TabIndex = 1
        Me.grpMainProduct.TabStop = False
        Me.grpMainProduct.Text = "Main Product(s)"
        '
        'flwMainProduct
        '
        Me.flwMainProduct.AutoSize = True
        Me.flwMainProduct.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ' Not docked: under Mono an auto-sized panel filling an auto-sized group box grows without end.
        Me.flwMainProduct.Dock = System.Windows.Forms.DockStyle.None
        Me.flwMainProduct.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flwMainProduct.Location = New System.Drawing.Point(20, 22)
        Me.flwMainProduct.Name = "flwMainProduct"
        Me.flwMainProduct.Size = New System.Drawing.Size(177, 15)
        Me.flwMainProduct.TabIndex = 5
        '
        'grpAdditionalProducts
        '
        Me.grpAdditionalProducts.AutoSize = True
        Me.grpAdditionalProducts.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpAdditionalProducts.Controls.Add(Me.flwAdditionalProducts)
        Me.grpAdditionalProducts.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAdditionalProducts.Location = New System.Drawing.Point(12, 165)
        Me.grpAdditionalProducts.Margin = New System.Windows.Forms.Padding(3, 15, 3, 3)
        Me.grpAdditionalProducts.MinimumSize = New System.Drawing.Size(200, 40)
        Me.grpAdditionalProducts.Name = "grpAdditionalProducts"
        Me.grpAdditionalProducts.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.grpAdditionalProducts.Size = New System.Drawing.Size(200, 40)
        Me.grpAdditionalProducts.TabIndex = 2
        Me.grpAdditionalProducts.TabStop = False
        Me.grpAdditionalProducts.Text = "Additional Components"
        '
        'flwMain
        '
        Me.flwMain.AutoSize = True
        Me.flwMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flwMain.Controls.Add(Me.Label1)
        Me.flwMain.Controls.Add(Me.Label2)
        Me.flwMain.Controls.Add(Me.grpMainProduct)
        Me.flwMain.Controls.Add(Me.grpAdditionalProducts)
        Me.flwMain.Controls.Add(Me.Panel1)
        Me.flwMain.Cursor = System.Windows.Forms.Cursors.Default
        Me.flwMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flwMain.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flwMain.Location = New System.Drawing.Point(0, 0)
        Me.flwMain.Name = "flwMain"
        Me.flwMain.Padding = New System.Windows.Forms.Padding(9)
        Me.flwMain.Size = New System.Drawing.Size(618, 281)
        Me.flwMain.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(602, 59)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(9, 73)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(588, 31)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Any unregistered or disabled items will either run in demo mode or will be inacti" &
    "ve."
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Location = New System.Drawing.Point(12, 211)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(596, 40)
        Me.Panel1.TabIndex = 6
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Image = Global.FrameworkGui.Resources.pic_question_mark_shadow
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.Location = New System.Drawing.Point(484, 7)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(81, 30)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Help"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'frmRegistrationManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(618, 281)
        Me.Controls.Add(Me.flwMain)
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRegistrationManager"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Manage Licences"
        Me.grpMainProduct.ResumeLayout(False)
        Me.grpMainProduct.PerformLayout()
        Me.grpAdditionalProducts.ResumeLayout(False)
        Me.grpAdditionalProducts.PerformLayout()
        Me.flwMain.ResumeLayout(False)
        Me.flwMain.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents flwAdditionalProducts As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents grpMainProduct As System.Windows.Forms.GroupBox
    Friend WithEvents grpAdditionalProducts As System.Windows.Forms.GroupBox
    Friend WithEvents flwMainProduct As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents flwMain As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As Label
End Class
End Namespace
