Namespace NewsUpdates
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateInfo
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._WBUpdateInfo = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        '_WBUpdateInfo
        '
        Me._WBUpdateInfo.AllowWebBrowserDrop = False
        Me._WBUpdateInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me._WBUpdateInfo.Location = New System.Drawing.Point(0, 0)
        Me._WBUpdateInfo.MinimumSize = New System.Drawing.Size(20, 20)
        Me._WBUpdateInfo.Name = "_WBUpdateInfo"
        Me._WBUpdateInfo.Size = New System.Drawing.Size(467, 159)
        Me._WBUpdateInfo.TabIndex = 0
        Me._WBUpdateInfo.WebBrowserShortcutsEnabled = False
        '
        'UpdateInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._WBUpdateInfo)
        Me.Name = "UpdateInfo"
        Me.Size = New System.Drawing.Size(467, 159)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _WBUpdateInfo As System.Windows.Forms.WebBrowser


End Class
End Namespace
