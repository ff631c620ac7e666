' Diagram context for a TRANSYT data file. It creates the route renderer and views manager when
' constructed, and ResetWorld creates the network sheet and drawing style settings. Diagram nodes
' reach the data file and the network through it, for example to resolve link and stream IDs
' through WorldTransyt. WorldTransyt and GraphicsOptionsFile therefore stay Nothing until
' ResetWorld has run.
Option Strict On

Namespace TransytDiagram

#Region "TRANSYT Diagram Data Implementation"

    ''' <summary>
    '''     Holds the diagram data of the TRANSYT Model.
    ''' </summary>
    Public Class TransytDiagramData
        Inherits DiagramNodes.DiagramContext

        Private _dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt

        Private _worldTransyt As TransytNetwork

        Private _graphicsOptionsFileTransyt As SimulationSettings.DrawingStyleSettings


#Region " Diagram Objects for TRANSYT"

        Private _shapesManager As RouteDrawing.RouteRenderer

        Protected _viewsManager As Framework.Netcon.ViewsManager

#End Region


#Region " Getter methods to access TRANSYT data and other instances of classes"

        Public Overrides ReadOnly Property ShapesManager As RouteDrawing.RouteRenderer
            Get
                Return _shapesManager
            End Get
        End Property

        Public Overrides ReadOnly Property ViewManager As Framework.Netcon.ViewsManager
            Get
                Return _viewsManager
            End Get
        End Property

        ''' <summary>
        '''     Returns a reference to the transyt data file.
        ''' </summary>
        Public Overrides ReadOnly Property DataFile() As Framework.DataFileNS.DataFile
            Get
                Return _dataFileTransyt
            End Get
        End Property

        Public ReadOnly Property DataFileTransyt() As TRANSYT.DataFileNS.DataFileTransyt
            Get
                Return _dataFileTransyt
            End Get
        End Property

        Public Overrides ReadOnly Property World As DiagramNodes.DiagramSheet
            Get
                Return _worldTransyt
            End Get
        End Property

        Public ReadOnly Property WorldTransyt As TransytNetwork
            Get
                Return _worldTransyt
            End Get
        End Property

        Public Overrides ReadOnly Property GraphicsOptionsFile() As Rendering.OverlaySettings
            Get
                Return _graphicsOptionsFileTransyt
            End Get
        End Property


        Public ReadOnly Property GraphicsOptionsFileTransyt() As SimulationSettings.DrawingStyleSettings
            Get
                Return _graphicsOptionsFileTransyt
            End Get
        End Property


#End Region


        Public Overrides Sub ResetWorld()
            ' Settings are created before the network, so they are already assigned when the
            ' network is built with this context. Each call replaces both with new instances and
            ' drops the references to the earlier ones.
            _graphicsOptionsFileTransyt = New SimulationSettings.DrawingStyleSettings(Me, DataFileTransyt.TransytData.Netcon.Settings)
            _worldTransyt = New TransytNetwork(Me, DataFileTransyt.TransytData)
        End Sub

        Public Sub New(ByRef dataFileIn As TRANSYT.DataFileNS.DataFileTransyt)
            Me._dataFileTransyt = dataFileIn

            _shapesManager = New RouteDrawing.RouteRenderer()

            ' Views are taken from the data file's own Netcon views collection.
            _viewsManager = New Framework.Netcon.ViewsManager(dataFileIn, dataFileIn.Data.Netcon.Views)

        End Sub

        ''' <summary>
        ''' Base disposal runs first, then the renderer is disposed; the views manager, settings and
        ''' network are only dereferenced.
        ''' </summary>
        Public Overrides Sub Dispose()
            'Remember to call first Dispose() of the parent in the overriden method....
            MyBase.Dispose()

            _shapesManager.Dispose()
            _shapesManager = Nothing

            _viewsManager = Nothing

            _graphicsOptionsFileTransyt = Nothing
            _worldTransyt = Nothing
        End Sub

        Public Sub ApplyModification(ByVal bend As DiagramNodes.BendLineBend)
            ' Removes the bend's model item from the data file through the generic modification
            ' utility.
            Utilities.DataModelUtilities.UtilDataModelGenericModification.RemoveNode(DataFile, bend.XDataNodeItem, True)
        End Sub

        Public Sub ApplyLineChange(ByVal segment As DiagramNodes.Segment)
            ' Hands off to the segment's parent line to insert a bend into that segment.
            segment.ParentLine.InsertBendInSegment(segment)
        End Sub


    End Class

#End Region


End Namespace
