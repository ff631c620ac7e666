' Handler signature for a completed news request, given the sender and its arguments.
Namespace GalvoRixEvents
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.7.3062.0")>
    Public Delegate Sub ValueChangedHandler(ByVal sender As Object, ByVal e As GetNewsCompletedEventArgs)
End Namespace
