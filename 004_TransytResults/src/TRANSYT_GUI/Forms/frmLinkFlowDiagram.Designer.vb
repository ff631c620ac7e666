Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLinkFlowDiagram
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
        Me.FlowDiagram1 = New Diagrams.LinkFlowDiagram
        Me.SuspendLayout()
        '
        'FlowDiagram1
        '
        Me.FlowDiagram1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowDiagram1.Location = New System.Drawing.Point(0, 0)
        Me.FlowDiagram1.Name = "LinkFlowDiagram1"
        Me.FlowDiagram1.Size = New System.Drawing.Size(571, 100)
        Me.FlowDiagram1.TabIndex = 0
        '
        'frmLinkFlowDiagram
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(571, 100)
        Me.Controls.Add(Me.FlowDiagram1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmLinkFlowDiagram"
        Me.Text = "frmLinkFlowDiagram"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowDiagram1 As Diagrams.LinkFlowDiagram

End Class
End Namespace
