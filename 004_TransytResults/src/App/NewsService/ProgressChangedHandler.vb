' Handler signature receiving a sender and the arguments of a completed news request.
Namespace App.NewsService
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.7.3062.0")>
    Public Delegate Sub ProgressChangedHandler(ByVal sender As Object, ByVal e As GalvoRixEvents.GetNewsCompletedEventArgs)
End Namespace
