' Exposes the file's diagram context read-only; the field is filled when loading finishes and
' released on disposal.
Namespace TRANSYT.DataFileNS
Partial Public Class DataFileTransyt
    Inherits Framework.DataFileNS.DataFile

#Region "Diagrams"
    Private _diagramData As DiagramNodes.DiagramContext
    Public ReadOnly Property DiagramData As DiagramNodes.DiagramContext
        Get
            Return _diagramData
        End Get
    End Property
#End Region

End Class
End Namespace
