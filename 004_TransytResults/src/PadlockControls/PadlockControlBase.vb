Namespace PadlockControls
''' <summary>
''' Base of the padlock controls, so a screen's selection lookup can take either kind of padlock.
''' </summary>
Public Class PadlockControlBase
    Inherits System.Windows.Forms.UserControl

End Class
End Namespace
