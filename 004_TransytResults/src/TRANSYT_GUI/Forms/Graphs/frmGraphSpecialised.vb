Imports Framework.DataFileNS
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports NetworkModel

Namespace TRANSYT_GUI.Forms.Graphs
''' <summary>
''' Base of the graph windows that plot one link or traffic stream of the last run: the selected
''' item (or the first link) is found in the run's model network, the subclass builds the series,
''' and the graph shows them with the item's signal and source bars. The report saves the same
''' picture through SaveGraphImage.
''' </summary>
Friend MustInherit Class frmGraphSpecialised
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Protected WithEvents ctlGraph As FlowGraphs.ctrGraphSpecialised
    ''' <summary>The strip above the graph that holds the subclass's choices.</summary>
    Protected pnlOptions As FlowLayoutPanel
    Private _element As Core.IModelObject
    Private _timeSegment As Integer

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(640, 440)
        ctlGraph = New FlowGraphs.ctrGraphSpecialised With {.Dock = DockStyle.Fill}
        pnlOptions = New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .WrapContents = True}
        Me.Controls.Add(ctlGraph)
        Me.Controls.Add(pnlOptions)
        _timeSegment = dataFileIn.TimeSegmentManager.CurrentTimeSegment
        UpdateSelection()
    End Sub

    Protected ReadOnly Property TransytFile As DataFileTransyt
        Get
            Return CType(dataFile, DataFileTransyt)
        End Get
    End Property

    ''' <summary>The link or traffic stream plotted.</summary>
    Protected ReadOnly Property GraphElement As Core.IModelObject
        Get
            Return _element
        End Get
    End Property

    Protected ReadOnly Property TimeSegment As Integer
        Get
            Return _timeSegment
        End Get
    End Property

    ''' <summary>
    ''' The series for graphObject, an Approach for a link or a CtmLink for a traffic stream.
    ''' </summary>
    Protected MustOverride Function BuildGraph(ByVal network As SignalizedNetwork, ByVal graphObject As Object) As Graphing.XYGraphSeriesList
    Protected MustOverride ReadOnly Property GraphName As String
    Protected MustOverride ReadOnly Property YAxisLabel As String

    Protected Overridable ReadOnly Property XAxisLabel As String
        Get
            Return Localisation.Translator.Translate("Time (s)")
        End Get
    End Property

    ''' <summary>
    ''' Draws the graph of the element for the time segment and saves it to fileName at size.
    ''' </summary>
    Public Sub SaveGraphImage(ByVal element As ActiveDataNavigation.ActiveElement, ByVal timeSegmentIn As Integer, ByVal fileName As String, ByVal format As Imaging.ImageFormat, ByVal size As Size)
        _element = FindPlottable(element.DataNode)
        _timeSegment = timeSegmentIn
        ctlGraph.Dock = DockStyle.None
        ctlGraph.Size = size
        RedrawGraph()
        ctlGraph.SaveImage(format, fileName, size)
    End Sub

    ''' <summary>
    ''' Rebuilds and shows the graph. Nothing is drawn until the file has been run.
    ''' </summary>
    Public Sub RedrawGraph()
        If _element Is Nothing OrElse ctlGraph.Width <= 0 OrElse ctlGraph.Height <= 0 Then Return
        Dim network As App.NetworkSimulation.INetwork = TransytFile(_timeSegment)
        If network Is Nothing Then Return
        Dim model As SignalizedNetwork = Nothing
        Dim graphObject As Object = FindGraphObject(network, model)
        If graphObject Is Nothing Then Return
        Dim sources As New List(Of LinkSource)
        If TypeOf graphObject Is Approach Then
            sources.AddRange(CType(graphObject, Approach).UpstreamSources)
        Else
            For Each approach As Approach In CType(graphObject, CtmLink).Links
                sources.AddRange(approach.UpstreamSources)
            Next
        End If
        ctlGraph.SetSource(model, graphObject, sources, _timeSegment)
        ctlGraph.UseEffectiveGreens = App.Startup.AppState.settings.UseEffectiveGreensInGraphs
        Dim title As String = String.Format("{0} - {1}", GraphName, ElementName())
        ctlGraph.RenderToImage(title, XAxisLabel, YAxisLabel, BuildGraph(model, graphObject), 0, 0, New Graphing.InfoBox, 1 / model.StepsPerSecond)
        SetTitle(title)
    End Sub

    Private Function ElementName() As String
        If TypeOf _element Is Link Then Return String.Format(Localisation.Translator.Translate("Link {0}"), CType(_element, Link).UniqueID.Value)
        Return String.Format(Localisation.Translator.Translate("Traffic Stream {0}"), App.TransytHelpers.ArmTrafficStreamId.BuildTrafficStreamId(_element, False))
    End Function

    ''' <summary>
    ''' The Approach of a link, or the CtmLink of a traffic stream, in whichever model network holds
    ''' it.
    ''' </summary>
    Private Function FindGraphObject(ByVal network As App.NetworkSimulation.INetwork, ByRef model As SignalizedNetwork) As Object
        For Each candidate As SignalizedNetwork In network.InputData.networks
            Dim found As Object = Nothing
            If TypeOf _element Is Link Then
                found = candidate.FindLink(CType(_element, Link))
            ElseIf TypeOf _element Is TrafficStream Then
                found = candidate.FindStoplineByStream(CType(_element, TrafficStream))
            End If
            If found IsNot Nothing Then
                model = candidate
                Return found
            End If
        Next
        Return Nothing
    End Function

    Private Shared Function FindPlottable(ByVal node As Core.IModelObject) As Core.IModelObject
        Dim current As Core.IModelObject = node
        While current IsNot Nothing
            If TypeOf current Is Link OrElse TypeOf current Is TrafficStream Then Return current
            current = current.Parent
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the selection to a link or traffic stream; with none selected yet, the first link, or
    ''' the first traffic stream of a network without links.
    ''' </summary>
    Private Sub UpdateSelection()
        For Each item As ActiveDataNavigation.ActiveElement In dataFile.SelectedItems.ActiveDataItems
            Dim plottable As Core.IModelObject = FindPlottable(item.DataNode)
            If plottable IsNot Nothing Then
                _element = plottable
                Return
            End If
        Next
        If _element Is Nothing Then _element = TransytFile.TransytData.Network.Links.Links.FirstOrDefault()
        If _element Is Nothing Then _element = TransytFile.TransytData.Network.GetAllTrafficStreams().FirstOrDefault()
    End Sub

    Protected Overrides Sub OnActiveItemsChanged(ByVal obj As Object)
        MyBase.OnActiveItemsChanged(obj)
        UpdateSelection()
        _timeSegment = dataFile.TimeSegmentManager.CurrentTimeSegment
        RedrawGraph()
    End Sub

    Protected Overrides Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object)
        MyBase.OnRefresh(shouldActivate, sender)
        _timeSegment = dataFile.TimeSegmentManager.CurrentTimeSegment
        RedrawGraph()
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        RedrawGraph()
    End Sub

    Public Overrides ReadOnly Property CanCopy() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function CopyData(Optional ByVal copyAllDemandSets As Boolean = False) As String
        ctlGraph.CopyToClipboard(Graphing.ctrGraphBase.ClipboardImageFormat.Bitmap)
        Return ""
    End Function

    Public Overrides ReadOnly Property CanPrint() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanPrintPreview() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub Print()
        AddHandler App.Common.AppState.PrintDocument.PrintPage, AddressOf OnPrintPage
        Try
            App.FileLoading.PrintHelper.PrintDirect()
        Finally
            RemoveHandler App.Common.AppState.PrintDocument.PrintPage, AddressOf OnPrintPage
        End Try
    End Sub

    Public Overrides Sub PrintPreview()
        AddHandler App.Common.AppState.PrintDocument.PrintPage, AddressOf OnPrintPage
        Try
            App.FileLoading.PrintHelper.PrintPreview()
        Finally
            RemoveHandler App.Common.AppState.PrintDocument.PrintPage, AddressOf OnPrintPage
        End Try
    End Sub

    Private Sub OnPrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)
        ' The heading and, below it, the graph are drawn within the margins, as a picture.
        App.FileLoading.PrintHelper.DrawAsPicture(e.Graphics, e.MarginBounds, Sub(gfx, bounds)
                                                                                  Dim graph As New Rectangle(0, 40, bounds.Width, bounds.Height - 40)
                                                                                  ctlGraph.RenderToArea(gfx, graph)
                                                                                  App.FileLoading.PrintHelper.DrawLogo(gfx, graph, dataFile, GraphName, ElementName())
                                                                              End Sub)
    End Sub

End Class
End Namespace
