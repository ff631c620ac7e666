Imports FrameworkGui.Utilities
Imports System.Text
Imports System.Security.Cryptography

Namespace App.Base
''' <summary>
''' Default tracker where every call does nothing and GetDefaultProperties returns Nothing, so
''' callers of the base type must allow a null dictionary.
''' </summary>
Public Class UsageTrackerBase


    Protected _enabledFlag As Boolean = False

    ''' <summary>
    ''' turn tracking on or off, used by child properties, but also by any other instances
    ''' (e.g. static methods).
    ''' </summary>
    ''' <value>Is Enabled</value>
    Public Property Enabled As Boolean
        Get
            Return _enabledFlag
        End Get
        Set(value As Boolean)
            _enabledFlag = value
        End Set
    End Property

    Protected Friend Sub New()
    End Sub

    ''' <summary>
    ''' One time initialisation options that may require some additional time.
    ''' </summary>
    Public Overridable Sub Start()
        Return
    End Sub

    ''' <summary>
    ''' Track an event.
    ''' </summary>
    Public Overridable Sub TrackEvent(name As String,
                                      Optional properties As IDictionary(Of TelemetryProperty, String) = Nothing,
                                      Optional metrics As IDictionary(Of String, Double) = Nothing)
        Return
    End Sub

    Public Overridable Sub TrackException(ex As Exception, commandLine As String)
        Return
    End Sub


    Public Overridable Sub Flush()
        Return
    End Sub


    Public Overridable Function GetDefaultProperties() As Dictionary(Of TelemetryProperty, String)
        Return Nothing
    End Function

    Protected Function ComputeUserGuid(value As String) As String
        Dim md5Hasher As MD5 = MD5.Create()
        ' MD5 gives exactly the 16 bytes the Guid constructor needs, so equal input strings always
        ' produce the same GUID string.
        Dim data() As Byte = md5Hasher.ComputeHash(Encoding.UTF8.GetBytes(value))
        Dim userGuid As Guid = New Guid(data)
        Return userGuid.ToString()
    End Function

End Class
End Namespace
