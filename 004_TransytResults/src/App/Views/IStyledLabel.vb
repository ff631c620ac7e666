' Label text with a settable colour and a Double alpha for drawing.
Namespace App.Views
    Public Interface IStyledLabel
        Property Colour As App.Utilities.Colour
        Property Alpha As Double
        Property Text As String
    End Interface
End Namespace
