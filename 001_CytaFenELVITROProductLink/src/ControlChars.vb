''' <summary>
''' Control characters of the link's byte stream, which Microsoft.VisualBasic.ControlChars lacks.
''' The server writes SOH as a keep-alive; each message ends with ETX.
''' </summary>
Public NotInheritable Class ControlChars

    Public Const SOH As Char = ChrW(1)
    Public Const ETX As Char = ChrW(3)

End Class
