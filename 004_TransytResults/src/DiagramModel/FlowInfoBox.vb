' An abstract diagram node attached to a LocalLocation that owns a list of FlowInfoArrow.
' Subclasses fill the list in BuildArrows, and the constructor calls it once after storing the
' diagram data and location. On recalculation the box rebuilds every arrow, and on disposal it
' disposes them all.
Imports ArrowStyling
Imports Core
Imports DiagramNodes
Imports TransytDiagram

Namespace DiagramModel

    Public MustInherit Class FlowInfoBox
        Inherits DiagramNode

#Region "Members"

        Protected DiagramData3 As TransytDiagramData = Nothing
        Protected LocalLocation As LocalLocation = Nothing
        Protected LayoutCache As New BoundingQuad
        ''' <summary>
        ''' Subclasses may replace this list entirely in BuildArrows, and FlowInfoArrows returns
        ''' whichever list is current.
        ''' </summary>
        Protected Arrows As New List(Of FlowInfoArrow)

#End Region

        Protected MustOverride Sub BuildArrows()

#Region "Properties"

        Public ReadOnly Property DiagramObjectLocalLocation As LocalLocation
            Get
                Return LocalLocation
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return LocalLocation
            End Get
        End Property

        Public ReadOnly Property FlowInfoArrows As List(Of FlowInfoArrow)
            Get
                Return Arrows
            End Get
        End Property

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return DiagramData3
            End Get
        End Property

#End Region

        Protected Overrides Sub OnPreRaise()

        End Sub

        Public Sub New(ByVal netconDataIn As TransytDiagramData, ByVal localLocationIn As LocalLocation)

            DiagramData3 = netconDataIn
            LocalLocation = localLocationIn

            ' DiagramData3 and LocalLocation are assigned first so that BuildArrows can use them.
            ' BuildArrows runs before any subclass constructor body or subclass field initialiser.
            BuildArrows()

        End Sub

        Protected Overrides Sub OnDisposing()
            For Each arrow In Arrows
                ' The box owns its arrows, so it disposes each one before dropping the list.
                arrow.Dispose()
            Next

            DiagramData3 = Nothing
            LocalLocation = Nothing
            Arrows = Nothing
        End Sub

        Protected Overrides Sub OnRebuilt()

        End Sub

        Protected Overrides Sub OnRecalculated()
            ' Each arrow is rebuilt whenever the box recalculates.
            For Each arrow In FlowInfoArrows
                arrow.Rebuild()
            Next
        End Sub

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                ' A flow info box has no model item of its own, so asking for one always throws.
                Throw New Exception("No item assigned")
            End Get
        End Property

    End Class

End Namespace
