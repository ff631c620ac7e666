Namespace FrameworkGui.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProductRegistrationControl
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
        Me.components = New System.ComponentModel.Container()
        Me.comboLicenceType = New System.Windows.Forms.ComboBox()
        Me.tbMain = New System.Windows.Forms.TableLayoutPanel()
        Me.linkManageLicence = New System.Windows.Forms.LinkLabel()
        Me.labelStatus = New System.Windows.Forms.Label()
        Me.labelProduct = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'comboLicenceType
        '
        Me.comboLicenceType.DisplayMember = "Name"
        Me.comboLicenceType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.comboLicenceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboLicenceType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboLicenceType.FormattingEnabled = True
        Me.comboLicenceType.Items.AddRange(New Object() {"STANDALONE", "NETWORK", "DEMO"})
        Me.comboLicenceType.Location = New System.Drawing.Point(143, 3)
        Me.comboLicenceType.Name = "comboLicenceType"
        Me.comboLicenceType.Size = New System.Drawing.Size(94, 21)
        Me.comboLicenceType.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.comboLicenceType, "This is the type of licence (standalone or network licence).  Select 'Disabled' t" & _
                "o turn off licence checking.")
        Me.comboLicenceType.ValueMember = "Item"
        '
        'tbMain
        '
        Me.tbMain.AutoSize = True
        Me.tbMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tbMain.ColumnCount = 5
        Me.tbMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.tbMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tbMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tbMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tbMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.tbMain.Controls.Add(Me.linkManageLicence, 4, 0)
        Me.tbMain.Controls.Add(Me.labelStatus, 3, 0)
        Me.tbMain.Controls.Add(Me.labelProduct, 0, 0)
        Me.tbMain.Controls.Add(Me.comboLicenceType, 1, 0)
        Me.tbMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMain.Location = New System.Drawing.Point(0, 0)
        Me.tbMain.Name = "tbMain"
        Me.tbMain.RowCount = 1
        ' Sized to its contents: under Mono a percent row of an auto-sized table takes all the height its parent offers.
        Me.tbMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tbMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tbMain.Size = New System.Drawing.Size(560, 27)
        Me.tbMain.TabIndex = 1
        '
        'linkManageLicence
        '
        Me.linkManageLicence.AutoSize = True
        Me.linkManageLicence.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkManageLicence.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkManageLicence.Location = New System.Drawing.Point(403, 0)
        Me.linkManageLicence.Name = "linkManageLicence"
        Me.linkManageLicence.Size = New System.Drawing.Size(154, 27)
        Me.linkManageLicence.TabIndex = 6
        Me.linkManageLicence.TabStop = True
        Me.linkManageLicence.Text = "[Manage Licence]"
        Me.linkManageLicence.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.linkManageLicence, "Click here to enter an unlock code, setup a network licence, transfer a licence o" & _
                "r to update an existing leased licence.")
        '
        'labelStatus
        '
        Me.labelStatus.AutoSize = True
        Me.labelStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labelStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labelStatus.Location = New System.Drawing.Point(250, 3)
        Me.labelStatus.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.labelStatus.Name = "labelStatus"
        Me.labelStatus.Size = New System.Drawing.Size(147, 21)
        Me.labelStatus.TabIndex = 5
        Me.labelStatus.Text = "[STATUS]"
        Me.labelStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.labelStatus, "The current registration status. ")
        '
        'labelProduct
        '
        Me.labelProduct.AutoSize = True
        Me.labelProduct.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labelProduct.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelProduct.ForeColor = System.Drawing.Color.Navy
        Me.labelProduct.Location = New System.Drawing.Point(3, 3)
        Me.labelProduct.Margin = New System.Windows.Forms.Padding(3)
        Me.labelProduct.Name = "labelProduct"
        Me.labelProduct.Size = New System.Drawing.Size(134, 21)
        Me.labelProduct.TabIndex = 7
        Me.labelProduct.TabStop = True
        Me.labelProduct.Text = "[PRODUCT]"
        Me.labelProduct.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.labelProduct, "The name of the product or component")
        '
        'ProductRegistrationControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.tbMain)
        Me.Margin = New System.Windows.Forms.Padding(1)
        Me.Name = "ProductRegistrationControl"
        Me.Size = New System.Drawing.Size(560, 27)
        Me.tbMain.ResumeLayout(False)
        Me.tbMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents comboLicenceType As System.Windows.Forms.ComboBox
    Friend WithEvents tbMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents linkManageLicence As System.Windows.Forms.LinkLabel
    Friend WithEvents labelStatus As System.Windows.Forms.Label
    Friend WithEvents labelProduct As System.Windows.Forms.Label

End Class
End Namespace
