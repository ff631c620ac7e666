Namespace FlowGraphs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrGraphSpecialised
    Inherits Graphing.ctrGraphBase

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer


    'NOTE: Its OK for this to be edited using the designer we just need to ensure that the following methods are not overridden
    'and are called in the New sub of the custom class
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ctrGraphSpecialised
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ctrGraphSpecialised"
        Me.Size = New System.Drawing.Size(451, 222)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
