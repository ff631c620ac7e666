' Wraps a System.Version and treats a version whose Revision is 0 as a development build, marking
' it as such in ToString.
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace App.Utilities
Class AppVersion
    Private ReadOnly _version As System.Version

    ''' <summary>
    ''' Leaves the wrapped version Nothing, so IsValid is False and the number properties and
    ''' VersionText would throw on dereferencing it.
    ''' </summary>
    Public Sub New()

    End Sub
    Sub New(ByVal versionIn As System.Version)
        _version = versionIn
    End Sub

    ''' <summary>
    ''' System.Version throws here on text it cannot parse; Parse is the non-throwing alternative
    ''' that returns Nothing.
    ''' </summary>
    Sub New(ByVal v As String)
        _version = New System.Version(v)
    End Sub

    ''' <summary>
    ''' Returns a plain System.Version, copied by round-tripping through its text.
    ''' </summary>
    Function Clone() As System.Version
        Return New System.Version(_version.ToString())
    End Function
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return _version IsNot Nothing AndAlso _version.Revision <> 0
        End Get
    End Property

    Public ReadOnly Property Major() As Integer
        Get
            Return _version.Major
        End Get
    End Property
    Public ReadOnly Property Minor() As Integer
        Get
            Return _version.Minor
        End Get
    End Property

    Public ReadOnly Property Build() As Integer
        Get
            Return _version.Build
        End Get
    End Property

    Public ReadOnly Property Revision() As Integer
        Get
            Return _version.Revision
        End Get
    End Property

    Shared Function Parse(ByVal text As String) As AppVersion
        Dim v As System.Version = Nothing

        If System.Version.TryParse(text, v) Then
            Return New AppVersion(v)

        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function ToString() As String
        If Me.IsValid Then
            Return VersionText()
        Else
            Return VersionText() & "  *DEV BUILD*"

        End If
    End Function

    Public Function VersionText() As String
        Return _version.ToString()
    End Function
End Class
End Namespace
