' Represents one network link as a path item in the flow allocation network, adding up allocated
' flows in a FlowSet and writing them onto the underlying Link data. SetFlow adds flows together
' until Clear resets them, and SetIndex copies the current total into the link's flow object for
' one time-segment index. The displayed total is in the units chosen by the file's traffic-units
' option. SetUniformFlow instead manages a single uniform-type source on the link, using
' GetUniformSources to trim or create sources so that exactly zero or one remains.
Namespace FlowAllocation.Paths
Friend Class LinkPathItem
    Inherits TransytFlowAllocation.AllocationNetwork.ODMatrixPathItem

    Public Overrides ReadOnly Property Flow As FlowAllocation.Paths.FlowSet
        Get
            Return _flow
        End Get
    End Property

    ''' <summary>
    ''' Running total of flows allocated to this link; replaced by a combined set on each SetFlow
    ''' and by an empty set on Clear.
    ''' </summary>
    Private _flow As FlowAllocation.Paths.FlowSet

    Public Sub New(ByVal linkIn As TRANSYTDataModel.TRANSYTData.Link, ByVal saturationFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU, ByVal capacityIn As FrameworkModelUnits.Flow.UnitFlowPCU, ByVal isConstrainedEntryIn As Boolean, ByVal lengthIn As FrameworkModelUnits.UnitDistance, ByVal cruiseSpeedIn As Cpdm.Units.Speed, ByVal randomnessIn As Double, ByVal vehicleInServiceIn As Boolean, ByVal idIn As String, ByVal trafficNodeIn As TRANSYTDataModel.TRANSYTData.TrafficNode)
        ' The link's assignment delay weighting is stored as a percentage and handed to the base
        ' as a fraction, so a weighting of 50 becomes 0.5 in AssignmentDelayWeight.
        MyBase.New(saturationFlowIn, capacityIn, isConstrainedEntryIn, lengthIn, cruiseSpeedIn, randomnessIn, vehicleInServiceIn, idIn, trafficNodeIn, linkIn.Modelling.AssignmentDelayWeighting.Value / 100)
        If linkIn Is Nothing Then
            Throw New ArgumentNullException("linkIn")
        End If
        Me._link = linkIn
    End Sub
    Public Overrides Sub SetFlow(ByVal flowIn As FlowAllocation.Paths.FlowSet)
        ' Adds the incoming flows to what is already allocated rather than replacing it, so
        ' allocations along several paths add up on this link.
        _flow = FlowSet.Combine(_flow, flowIn)

    End Sub

    'calls set item value on the relevant link object!!
    Public Overrides Sub SetUniformFlow(flowIn As Cpdm.Units.FlowRate, index As Integer, flowName As String)

        ' Only the hourly pcu value decides whether a uniform source is kept; the vehicle value is
        ' written as given.
        Dim pcuFlow As FrameworkModelUnits.Flow.UnitFlowPCU = flowIn.pcu

        ' Zero flow or a link with no upstream connections removes every uniform source from the
        ' link, so no uniform entry keeps a stale value.
        If pcuFlow.hour = 0 Or Me.Upstreams.Count = 0 Then
            Me.GetUniformSources(0)
            Return
        Else
            ' GetUniformSources(1) guarantees exactly one uniform source, keeping the last
            ' existing one or creating a new one, and that source receives the values below.
            Dim source As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = Me.GetUniformSources(1)(0)


            ' The source may not yet hold an element for this time segment, so the aligner is
            ' asked to create the items before the index is written.
            If source(index) Is Nothing Then
                Animation.TimeSegmentAligner.SyncTimeSegmentItems(Of TransytResults.FlowsElement)(source, index, True, False)
            End If
            source.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.Uniform

            source.SourceUniformFlowName.Value = flowName

            source(index).TotalFlowPCU.Value = flowIn.pcu
            source(index).TotalFlowVeh.Value = flowIn.veh

            ' The total shown to the user follows the input-units option found three parents up
            ' from the link; a unit value other than these two leaves TotalFlow unchanged.
            Select Case _link.Parent.Parent.Parent.Options.Units.TrafficUnitsInput.Value
                Case TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
                    source(index).TotalFlow.Value = New Cpdm.Units.FlowValue(source(index).TotalFlowVeh.Value.hour, Cpdm.Units.Kind.Hours)
                Case TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
                    source(index).TotalFlow.Value = New Cpdm.Units.FlowValue(source(index).TotalFlowPCU.Value.hour, Cpdm.Units.Kind.Hours)
            End Select

        End If
    End Sub

    'make sure we always get elements of the source type uniform flow
    'helper function that extracts sources of uniform type, removes any excess and adds a new one if there aren't enough
    Private Function GetUniformSources(count As Integer) As List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource)
        Dim sources As New List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource)
        For Each source As TRANSYTDataModel.TRANSYTData.LinkSourcesSource In _link.Sources.Sources
            If source.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.Uniform Then
                sources.Add(source)
            End If
        Next

        'remove excess
        While sources.Count > count
            _link.Sources.Sources.Remove(sources(0))
            sources.Remove(sources(0))
        End While

        'add missing
        If sources.Count < count Then
            Dim newsource As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = New TRANSYTDataModel.TRANSYTData.LinkSourcesSource(_link.Sources)

            _link.Sources.Sources.Add(newsource)
            sources.Add(newsource)
        End If
        Return sources
    End Function


    Private _link As TRANSYTDataModel.TRANSYTData.Link

    Public Overrides Sub Clear()
        _flow = New FlowSet
    End Sub

    Public Overrides Sub SetIndex(index As Integer)
        ' The pcu, vehicle and PCU factor values all come from the same accumulated TotalFlow and
        ' go into the link's flow object for the given time segment.
        _link.Flows.getFlowsObj(index).TotalFlowPCU.Value = Me._flow.TotalFlow.pcu
        _link.Flows.getFlowsObj(index).TotalFlowVeh.Value = Me._flow.TotalFlow.veh
        _link.Flows.getFlowsObj(index).PCUFactor.Value = Me._flow.TotalFlow.PcuFactor

        Select Case _link.Parent.Parent.Parent.Options.Units.TrafficUnitsInput.Value
            Case TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
                _link.Flows.getFlowsObj(index).TotalFlow.Value = New Cpdm.Units.FlowValue(Me._flow.TotalFlow.veh.hour, Cpdm.Units.Kind.Hours)
            Case TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
                _link.Flows.getFlowsObj(index).TotalFlow.Value = New Cpdm.Units.FlowValue(Me._flow.TotalFlow.pcu.hour, Cpdm.Units.Kind.Hours)
        End Select


    End Sub


End Class
End Namespace
