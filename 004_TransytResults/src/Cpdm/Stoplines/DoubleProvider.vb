' A parameterless function that returns a Double.
Namespace Cpdm.Stoplines
    Public Delegate Function DoubleProvider() As Double
End Namespace
