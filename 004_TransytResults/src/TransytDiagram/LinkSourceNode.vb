' Diagram node for one source on a link. It wraps the model source object and gives a read/write
' position and a name, both taken straight from that model. A rebuild of this node is passed on as
' a recalculation of the parent link.
Imports Core
Imports DiagramNodes

Namespace TransytDiagram

    ''' <summary>
    ''' X-linked to LINK SOURCES source
    ''' </summary>
    ''' <remarks></remarks>
    Public Class LinkSourceNode
        Inherits DiagramNode

#Region "Backing Fields"
        Private _diagramData As TransytDiagramData
        Private _parentLink As DiagramLink
        Private _xSource As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
#End Region

#Region "Constructor"
        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As DiagramLink, ByVal xsourceIn As TRANSYTDataModel.TRANSYTData.LinkSourcesSource)
            _diagramData = diagramDataIn
            _parentLink = parentIn
            _xSource = xsourceIn
        End Sub
#End Region

#Region "Public Properties"

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return DiagramDataTransyt
            End Get
        End Property

        Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return ParentLink
            End Get
        End Property

        Public ReadOnly Property ParentLink As DiagramLink
            Get
                Return _parentLink
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Return _xSource
            End Get
        End Property

        Public ReadOnly Property xDataNodeItemSource As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
            Get
                Return _xSource
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the model's Netcon UFS value directly, with no local copy, so a new
        ''' value is visible in the model at once.
        ''' </summary>
        Public Property Position As Double
            Get
                Return xDataNodeItemSource.Netcon.UFS.Value
            End Get
            Set(ByVal value As Double)
                xDataNodeItemSource.Netcon.UFS.Value = value
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return xDataNodeItemSource.SourceUniformFlowName.Value
            End Get
        End Property

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Only references are dropped; the parent link and the model source are not disposed here.
        ''' </summary>
        Protected Overrides Sub OnDisposing()
            _diagramData = Nothing
            _parentLink = Nothing
            _xSource = Nothing

        End Sub

        Protected Overrides Sub OnRebuilt()
            ' A rebuild of this source becomes a recalculation of its parent link.
            Me.ParentLink.Recalculate()
        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub

        Protected Overrides Sub OnRecalculated()
        End Sub

#End Region

    End Class

End Namespace
