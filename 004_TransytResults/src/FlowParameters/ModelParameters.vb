' Unit-flow calculators that supply the per-element values used when building path items:
' capacity, saturation flow, a randomness factor and a vehicle-in-service flag. The link and
' traffic stream calculators keep the file-wide random mode and vehicle-in-service settings given
' at construction. They combine these with each element's own advanced modelling settings and
' control flags through ModelledParameters. The entry and exit link calculators derive both flows
' from the stored saturation flow alone and throw for the randomness and flag requests, so they
' can only serve builders that never ask for those.
Imports TransytFlowAllocation.AllocationNetwork.ModelParameters

Namespace FlowParameters
Friend Class LinkModelParameters
    Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link)

    'this could be made into an interface at some point!
    Private _vehicleInServiceGlobal As TransytResults.VehicleInServiceSetting.VehicleInServiceType
    ''' <summary>
    ''' Both global settings are fixed at construction and passed unchanged into every
    ''' RandomParameterFactor and IsVehicleInService call made by this instance.
    ''' </summary>
    Private _randomParameterGlobal As TransytResults.RandomModeSetting.RandomMode

    Public Function CalculateEntryFlow(link As TRANSYTDataModel.TRANSYTData.Link) As FrameworkModelUnits.Flow.UnitFlowPCU Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link).CalculateEntryFlow
        If link Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        ' Capacity is left entirely to ModelledParameters; the null check only guards that call.
        Return ModelledParameters.LinkCapacity(link)

    End Function

    Public Function CalculateOutFlow(link As TRANSYTDataModel.TRANSYTData.Link) As FrameworkModelUnits.Flow.UnitFlowPCU Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link).CalculateOutFlow
        If link Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        Return ModelledParameters.LinkSaturationFlow(link)

    End Function

    ''' <summary>
    ''' Gathers the link's three control flags and its own random parameter type and value;
    ''' RandomParameterFactor decides how these combine with the global random mode.
    ''' </summary>
    Public Function CalculateDouble(link As TRANSYTDataModel.TRANSYTData.Link) As Double Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link).CalculateDouble
        If link Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        Dim isSignalControlled As Boolean = link.IsSignalControlled.Value
        Dim hasRestrictedFlow As Boolean = link.HasRestrictedFlow.Value
        Dim isGiveWay As Boolean = link.IsGiveWay.Value
        Dim randomParameterType As TransytResults.RandomParameterSetting.RandomParameterType = link.Modelling.Advanced.TypeOfRandomParameter.Value
        Dim randomParameter As Double = link.Modelling.Advanced.RandomParameter.Value
        Return ModelledParameters.RandomParameterFactor(Me._randomParameterGlobal, randomParameterType, randomParameter, isSignalControlled, hasRestrictedFlow, isGiveWay)
    End Function

    Public Function CalculateFlag(link As TRANSYTDataModel.TRANSYTData.Link) As Boolean Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.Link).CalculateFlag
        If link Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        Dim isSignalControlled As Boolean = link.IsSignalControlled.Value
        Dim hasRestrictedFlow As Boolean = link.HasRestrictedFlow.Value
        Dim isGiveWay As Boolean = link.IsGiveWay.Value
        Dim vehicleInServiceType As TransytResults.LinkVehicleInServiceSetting.VehicleInServiceType = link.Modelling.Advanced.TypeOfVehicleInService.Value
        Dim inclusion As TransytResults.VehicleInServiceInclusionSetting.InclusionState = link.Modelling.Advanced.VehicleInService.Value
        ' The inclusion setting is reduced to a Boolean that is true only for Included; every
        ' other state counts as not included.
        Dim isIncluded As Boolean = inclusion = TransytResults.VehicleInServiceInclusionSetting.InclusionState.Included
        Return ModelledParameters.IsVehicleInService(Me._vehicleInServiceGlobal, vehicleInServiceType, isIncluded, isSignalControlled, hasRestrictedFlow, isGiveWay)
    End Function

    ''' <summary>
    ''' The random mode comes first and vehicle-in-service second, the reverse of the field
    ''' declaration order.
    ''' </summary>
    Public Sub New(randomParameterGlobalIn As TransytResults.RandomModeSetting.RandomMode, vehicleInServiceGlobalIn As TransytResults.VehicleInServiceSetting.VehicleInServiceType)
        _randomParameterGlobal = randomParameterGlobalIn
        _vehicleInServiceGlobal = vehicleInServiceGlobalIn
    End Sub
End Class
End Namespace

Namespace FlowParameters
Friend Class EntryLinkParameters
    Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.EntryLink)

    Public Function CalculateEntryFlow(entryLink As TRANSYTDataModel.TRANSYTData.EntryLink) As FrameworkModelUnits.Flow.UnitFlowPCU Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.EntryLink).CalculateEntryFlow
        ' Capacity comes from the link's stored saturation flow and the constant 0.5 through
        ' UnitFlowPCU.Multiply, not from a modelled capacity calculation.
        Return FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(0.5, entryLink.SaturationFlow.Value)
    End Function

    ''' <summary>
    ''' Throws NotImplementedException on every call; the entry link builder never asks for this
    ''' value.
    ''' </summary>
    Public Function CalculateDouble(entryLink As TRANSYTDataModel.TRANSYTData.EntryLink) As Double Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.EntryLink).CalculateDouble
        Throw New NotImplementedException("Not done yet!!")
    End Function

    ''' <summary>
    ''' Saturation flow is returned exactly as stored on the entry link, with no modelling applied.
    ''' </summary>
    Public Function CalculateOutFlow(entryLink As TRANSYTDataModel.TRANSYTData.EntryLink) As FrameworkModelUnits.Flow.UnitFlowPCU Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.EntryLink).CalculateOutFlow
        Return entryLink.SaturationFlow.Value
    End Function

    Public Function CalculateFlag(entryLink As TRANSYTDataModel.TRANSYTData.EntryLink) As Boolean Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.EntryLink).CalculateFlag
        Throw New NotImplementedException("Not done yet!!")
    End Function

    Public Sub New()
    End Sub
End Class
End Namespace

Namespace FlowParameters
Friend Class ExitLinkParameters
    Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.ExitLink)

    ''' <summary>
    ''' Capacity is half the stored saturation flow; for example, a saturation flow of 1800 pcu/h
    ''' gives a capacity of 900 pcu/h.
    ''' </summary>
    Public Function CalculateEntryFlow(exitLink As TRANSYTDataModel.TRANSYTData.ExitLink) As FrameworkModelUnits.Flow.UnitFlowPCU Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.ExitLink).CalculateEntryFlow
        Return FrameworkModelUnits.Flow.UnitFlowPCU.Multiply(0.5, exitLink.SaturationFlow.Value)
    End Function

    ''' <summary>
    ''' Throws on every call; exit links are built without a randomness factor.
    ''' </summary>
    Public Function CalculateDouble(exitLink As TRANSYTDataModel.TRANSYTData.ExitLink) As Double Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.ExitLink).CalculateDouble
        Throw New NotImplementedException("Not done yet!!")
    End Function

    Public Function CalculateOutFlow(exitLink As TRANSYTDataModel.TRANSYTData.ExitLink) As FrameworkModelUnits.Flow.UnitFlowPCU Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.ExitLink).CalculateOutFlow
        Return exitLink.SaturationFlow.Value
    End Function

    ''' <summary>
    ''' Throws on every call; exit links are built without a vehicle-in-service flag.
    ''' </summary>
    Public Function CalculateFlag(exitLink As TRANSYTDataModel.TRANSYTData.ExitLink) As Boolean Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.ExitLink).CalculateFlag
        Throw New NotImplementedException("Not done yet!!")
    End Function

    Public Sub New()
    End Sub

End Class
End Namespace

Namespace FlowParameters
''' <summary>
''' Follows the same pattern as LinkModelParameters but uses the stream capacity and saturation flow
''' calculations; the traffic stream builder asks for all four values.
''' </summary>
Friend Class TrafficStreamParameters
    Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream)

    Private _vehicleInServiceGlobal As TransytResults.VehicleInServiceSetting.VehicleInServiceType
    Private _randomParameterGlobal As TransytResults.RandomModeSetting.RandomMode

    Public Function CalculateEntryFlow(trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream) As FrameworkModelUnits.Flow.UnitFlowPCU Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream).CalculateEntryFlow
        If trafficStream Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        Return ModelledParameters.StreamCapacity(trafficStream)
    End Function

    ''' <summary>
    ''' Same inputs as the link version, read from the stream's advanced modelling settings.
    ''' </summary>
    Public Function CalculateDouble(trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream) As Double Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream).CalculateDouble
        If trafficStream Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        Dim isSignalControlled As Boolean = trafficStream.IsSignalControlled.Value
        Dim hasRestrictedFlow As Boolean = trafficStream.HasRestrictedFlow.Value
        Dim isGiveWay As Boolean = trafficStream.IsGiveWay.Value
        Dim randomParameterType As TransytResults.RandomParameterSetting.RandomParameterType = trafficStream.Modelling.Advanced.TypeOfRandomParameter.Value
        Dim randomParameter As Double = trafficStream.Modelling.Advanced.RandomParameter.Value
        Return ModelledParameters.RandomParameterFactor(Me._randomParameterGlobal, randomParameterType, randomParameter, isSignalControlled, hasRestrictedFlow, isGiveWay)
    End Function

    Public Function CalculateOutFlow(trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream) As FrameworkModelUnits.Flow.UnitFlowPCU Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream).CalculateOutFlow
        If trafficStream Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        Return ModelledParameters.StreamSaturationFlow(trafficStream)

    End Function

    Public Function CalculateFlag(trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream) As Boolean Implements FlowParameters.IUnitFlowCalculator(Of TRANSYTDataModel.TRANSYTData.TrafficStream).CalculateFlag
        If trafficStream Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        Dim isSignalControlled As Boolean = trafficStream.IsSignalControlled.Value
        Dim hasRestrictedFlow As Boolean = trafficStream.HasRestrictedFlow.Value
        Dim isGiveWay As Boolean = trafficStream.IsGiveWay.Value
        Dim vehicleInServiceType As TransytResults.LinkVehicleInServiceSetting.VehicleInServiceType = trafficStream.Modelling.Advanced.TypeOfVehicleInService.Value
        Dim inclusion As TransytResults.VehicleInServiceInclusionSetting.InclusionState = trafficStream.Modelling.Advanced.VehicleInService.Value
        ' As for links, only the Included state gives true.
        Dim isIncluded As Boolean = inclusion = TransytResults.VehicleInServiceInclusionSetting.InclusionState.Included
        Return ModelledParameters.IsVehicleInService(Me._vehicleInServiceGlobal, vehicleInServiceType, isIncluded, isSignalControlled, hasRestrictedFlow, isGiveWay)
    End Function

    Public Sub New(randomParameterGlobalIn As TransytResults.RandomModeSetting.RandomMode, vehicleInServiceGlobalIn As TransytResults.VehicleInServiceSetting.VehicleInServiceType)
        Me._randomParameterGlobal = randomParameterGlobalIn
        Me._vehicleInServiceGlobal = vehicleInServiceGlobalIn

    End Sub
End Class
End Namespace
