' Diagram item that ties an assignment matrix location to the LocalLocation of the OD matrix that
' location names. AssignmentLocation creates and disposes it. It requires a location and, when
' disposed, disposes that LocalLocation too.
Imports Core
Imports DiagramNodes

Namespace TransytDiagram

    ''' <summary>
    ''' X-LINKED TO: ASSIGNMENT MATRIX LOCATIONS LOCATION
    ''' </summary>
    Public Class WideAreaLocalLocation
        Inherits DiagramItemBase

#Region "Backing Fields"
        Private _diagramData As TransytDiagramData
        Private _parentLocation As AssignmentLocation
        Private _location As LocalLocation
#End Region

#Region "Constructor"
        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As AssignmentLocation, ByVal locationIn As LocalLocation)
            _diagramData = diagramDataIn
            _parentLocation = parentIn
            _location = locationIn

            ' A missing location is rejected at construction, so Location is non-null until
            ' disposal.
            If _location Is Nothing Then Throw New Exception("Missing Location!")
        End Sub
#End Region

#Region "Public Properties"
        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return _parentLocation
            End Get
        End Property

        Public ReadOnly Property ParentWideAreaLocation As AssignmentLocation
            Get
                Return _parentLocation
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                ' This item has no model object of its own, so reading this property always
                ' throws.
                Throw New NotSupportedException
            End Get
        End Property

        Public ReadOnly Property Location As LocalLocation
            Get
                Return _location
            End Get
        End Property
#End Region

#Region "Overrides"

#Region "IDisposable Support"
        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing
            _parentLocation = Nothing

            ' Disposes the referenced LocalLocation as well as releasing it, so disposing an
            ' assignment location also tears down the OD location it points at.
            If Not _location Is Nothing Then _location.Dispose()

            _location = Nothing
        End Sub

#End Region

        Protected Overrides Sub OnRebuilt()
        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub

        Protected Overrides Sub OnRecalculated()
        End Sub

#End Region

    End Class

End Namespace
