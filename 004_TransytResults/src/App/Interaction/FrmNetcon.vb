Imports DiagramRendering
Imports InteractionEvents

Namespace App.Interaction
''' <summary>
''' Base form of a diagram window: the OpenGL control with its view data, the status strip, the
''' View, Tools, Copy, Export and Views menus and the mode buttons.
''' </summary>
Public Class FrmNetcon
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private _netconData As NetconDataBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal forceSoftwareMode As Boolean)
        MyBase.New(dataFileIn)
    End Sub

    Public ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property

    Protected Sub SetCommandStrategy(ByVal netconDataIn As NetconDataBase)
        _netconData = netconDataIn
    End Sub

End Class
End Namespace
