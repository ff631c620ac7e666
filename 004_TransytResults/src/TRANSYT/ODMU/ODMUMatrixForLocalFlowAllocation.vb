Imports FRL = FrameworkModelUnits.Flow
Imports TFA = TransytFlowAllocation.AllocationNetwork
Imports TModel = TRANSYTDataModel.TRANSYTData
Imports Util = TRANSYTDataModel.Utilities

Namespace TRANSYT.ODMU
Partial Public Class ODMUMatrixForLocalFlowAllocation
    Implements FlowAllocation.ILinkFlowSource

    'Private Variables
    Private dataFileTransyt As DataFileNS.DataFileTransyt
    Private odmatrix As TFA.ODMatrix                                            'allocation matrix
    Private odmatrix_TransytNetwork As TModel.ODMatrix                          'UI ODMatrix
    Private localPathIds As List(Of String)

    'Properties
    ''' <summary>
    ''' Link Flow Ratios
    ''' </summary>
    Private _linkFlowRatios As Dictionary(Of String, Single)
    ''' <summary>
    ''' Current Link Flows'
    ''' </summary>
    Private _linkFlows As Dictionary(Of String, FRL.UnitFlowPCU)
    ''' <summary>
    ''' Path used to define flows
    ''' </summary>
    Private _pathItemsWithObservedFlows As List(Of String)
    Private _flowValues As List(Of List(Of Single))
    ''' <summary>
    ''' Get Flow proportion from origin to destination
    ''' </summary>
    ''' <param name="origin"></param>
    ''' <param name="dest"></param>
    ''' <returns></returns>
    Default Public ReadOnly Property GetLinkFlowProportionFor(origin As String, dest As String) As Dictionary(Of String, Single) Implements FlowAllocation.ILinkFlowSource.LinkFlowProportions
        Get
            ' Both keys go through CInt, so a non-numeric origin or destination throws
            ' InvalidCastException, and an unknown pair throws KeyNotFoundException.
            Return Me.linkFlowProportion(CInt(origin))(CInt(dest))
        End Get
    End Property
    ''' <summary>
    ''' Dictionary containing flow proportions. grouped by origin and destination 
    ''' </summary>
    Private linkFlowProportion As Dictionary(Of Integer, Dictionary(Of Integer, Dictionary(Of String, Single)))

#Region "Public Accessors"
    ''' <summary>
    ''' Returns the list itself, not a copy, so callers share it with this class.
    ''' </summary>
    Public ReadOnly Property PathItemsWithObservedFlows As List(Of String) Implements FlowAllocation.ILinkFlowSource.PathItemsWithObservedFlows
        Get
            Return _pathItemsWithObservedFlows
        End Get
    End Property
    Public ReadOnly Property FlowValues() As List(Of System.Collections.Generic.List(Of Single)) Implements FlowAllocation.ILinkFlowSource.FlowValues
        Get
            Return _flowValues
        End Get
    End Property
    Public ReadOnly Property LinkFlowRatios As Dictionary(Of String, Single) Implements FlowAllocation.ILinkFlowSource.LinkFlowRatios
        Get
            Return _linkFlowRatios
        End Get
    End Property
    Public ReadOnly Property LinkFlows As Dictionary(Of String, FRL.UnitFlowPCU) Implements FlowAllocation.ILinkFlowSource.LinkFlows
        Get
            Return _linkFlows
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Updates Local Flow Options
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateLocalFlowOptions()


        ' Order matters: GetLinkFlows reads path item flows after allocation, and
        ' CalculateLinkFlowRatio needs both the observed path list and the link flows.
        GetPathsWithObservedFlows()                                             'Get a list of the paths with observed flows 
        FlowAllocation.OdMatrixAllocator.DispatchAllocation(Me.odmatrix, dataFileTransyt.TimeSegmentManager.CurrentTimeSegment)                                                    'Allocate the odmatrix
        CalculateDownStreamPathFlows()                                    'Calculate the downstream path flows for each path with flows
        GetLinkFlows()                                              'Get Linkflows
        CalculateLinkFlowRatio()                            'Calculate the flow ratio for each link
        CalculateLinkFlowProportions()

    End Sub

#Region "ODMatrix for Local Pathnetwork"

    Private Sub CalculateLinkFlowRatio()
        'Declare new link flow ratio
        _linkFlowRatios = New Dictionary(Of String, Single)
        Dim observedFlows = odmatrix_TransytNetwork.ObservedFlows.ObservedFlowss
        'For each path with an observed flow
        For Each pathID As String In Me._pathItemsWithObservedFlows


            ' Each observed traffic stream must appear exactly once, because Single throws
            ' InvalidOperationException when two observed flows share a stream.
            If Not _linkFlowRatios.Keys.Contains(pathID) Then
                'Create Flows
                Dim locallinkflowobserved = From item In observedFlows Where item.TrafficStream.Value = pathID Select item.FlowValue.Value.hour
                Dim locallinkflow As Double = locallinkflowobserved.Single
                ' Throws KeyNotFoundException if an observed stream is not an item on any
                ' allocated path.
                Dim localnodehours As Double = Me._linkFlows(pathID).hour

                ' Observed over allocated flow, e.g. 300 observed against 600 allocated gives 0.5;
                ' zero allocated gives 0 rather than dividing by zero.
                Dim flow As Single = If(localnodehours = 0, 0, locallinkflow / localnodehours)
                _linkFlowRatios.Add(pathID, flow)
            End If


        Next
    End Sub
    ''' <summary>
    ''' Get the Observed Flows which are present in the current odmatrix
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetPathsWithObservedFlows()
        ' Rebuilt on every call so streams dropped from the observed flows do not carry over.
        Me._pathItemsWithObservedFlows = New List(Of String)
        For Each flowObserved In odmatrix_TransytNetwork.ObservedFlows.ObservedFlowss
            Dim streamId As String = flowObserved.TrafficStream.Value
            If odmatrix.Paths.Any(Function(p) p.PathItems.Any(Function(i) i.Id = streamId)) Then
                Me._pathItemsWithObservedFlows.Add(streamId)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Get Link Flows for the current odMatrix
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetLinkFlows()
        'Returns LinkIDS with Appropriate Flows
        _linkFlows = New Dictionary(Of String, FRL.UnitFlowPCU)

        'Loop Paths and Nodes
        For Each pathResult In odmatrix.Paths
            For Each pathitem In pathResult.PathItems
                ' When several paths share a link, the first path's flow is kept and later ones
                ' are ignored, not summed.
                If Not _linkFlows.Keys.Contains(pathitem.Id) Then
                    ' Only vehicle kind Kind0 is read, in PCU.
                    _linkFlows.Add(pathitem.Id, pathitem.Flow(Util.VehicleType.Kind0).pcu)
                End If
            Next
        Next

    End Sub

#End Region

End Class
End Namespace
