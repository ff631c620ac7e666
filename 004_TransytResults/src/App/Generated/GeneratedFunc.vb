' A generic delegate that takes no arguments and returns a value of type T. The debugger shows it
' as a generated method.
Namespace App.Generated
    <System.Diagnostics.DebuggerDisplay("<generated method>", Type:="<generated method>")> _
    Friend Delegate Function GeneratedFunc(Of T)() As T
End Namespace
