' Exposes the form's general dataFile as a TRANSYT data file so callers can use TRANSYT-specific
' members.
Option Explicit On
Option Strict Off

Namespace TRANSYT_GUI.Forms.DataEntry
Partial Friend Class frmTrafficStreamData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    Public ReadOnly Property dataFileTransyt() As TRANSYT.DataFileNS.DataFileTransyt
        Get
            ' CType throws InvalidCastException if dataFile holds another type; Nothing comes back
            ' as Nothing.
            Return CType(dataFile, TRANSYT.DataFileNS.DataFileTransyt)
        End Get
    End Property
End Class
End Namespace
