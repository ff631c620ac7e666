Imports Framework.DataFileNS

Namespace ns28
Public Class frmCommonTemplate
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Public Sub New()
    End Sub

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
    End Sub
End Class
End Namespace
