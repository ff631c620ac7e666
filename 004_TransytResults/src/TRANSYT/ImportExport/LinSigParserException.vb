' Defines the exception type for parser errors, with a message constructor and the protected
' constructor that rebuilds it from serialized data.
Option Strict On
Namespace TRANSYT.ImportExport
''' <summary>
''' Custom exception classes to handle parser errors
''' </summary>
<Serializable()> Public Class LinSigParserException
    Inherits Exception
    Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' The runtime calls this constructor when deserializing the exception.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
End Namespace
