' Adapts TRANSYT links and traffic streams to IUnitFlowCalculator so flow allocation can ask each
' item for an entry flow, an out flow, a random-parameter factor and a vehicle-in-service flag.
' The entry and out flows come from the item's stored results for one time segment, which is fixed
' when the accessor is built: calculated capacity for entry and calculated saturation flow for
' out. The factor and the flag are not read from results. ModelledParameters computes them from
' the accessor's network-wide setting, the item's own advanced modelling settings, and its signal,
' restricted-flow and give-way state. The two classes differ only for streams: a missing results
' segment is handled differently, and flows above 9999999999 pcu/hour are replaced with modelled
' figures.
Imports FrameworkModelUnits.Flow
Imports TRANSYTDataModel.TRANSYTData
Imports TransytFlowAllocation.AllocationNetwork.ModelParameters
Imports TransytResults
Imports FlowParameters

Namespace FlowAccessors
    ''' <summary>
    ''' Link version: a missing results segment always throws, and stored capacities and saturation
    ''' flows are returned without the 9999999999 pcu/hour check the stream accessor applies.
    ''' </summary>
    Friend Class LinkModelAccessor
        Implements IUnitFlowCalculator(Of Link)

        ''' <summary>
        ''' Network-wide vehicle-in-service mode passed as the global argument to
        ''' IsVehicleInService; only the constructor sets it.
        ''' </summary>
        Private vehicleInServiceGlobal As VehicleInServiceSetting.VehicleInServiceType
        ''' <summary>
        ''' Network-wide random mode passed as the global argument to RandomParameterFactor; only
        ''' the constructor sets it.
        ''' </summary>
        Private randomParameterGlobal As RandomModeSetting.RandomMode
        ''' <summary>
        ''' Results index read by both flow methods, so every flow from one accessor comes from the
        ''' same time segment.
        ''' </summary>
        Private timesegment As Int32 = 0

        Public Function CalculateEntryFlow(ByVal item As Link) As UnitFlowPCU Implements IUnitFlowCalculator(Of Link).CalculateEntryFlow

            If (item Is Nothing) Then Throw New ArgumentNullException("item")

            ' When GetResult gives Nothing the link has no results for this segment, and the
            ' method throws rather than return a guessed flow.
            Dim linkResults As LinkResults = item.GetResult(timesegment)

            If (linkResults Is Nothing) Then Throw New Exception("Unable to find correct results timesegment")

            ' Entry flow is the capacity already calculated for the segment, not the modelled
            ' ModelledParameters.LinkCapacity.
            Return linkResults.FlowsAndSignals.CalculatedCapacity.Value

        End Function

        Public Function CalculateOutFlow(ByVal item As Link) As UnitFlowPCU Implements IUnitFlowCalculator(Of Link).CalculateOutFlow

            If (item Is Nothing) Then Throw New ArgumentNullException("item")

            Dim linkResults As LinkResults = item.GetResult(timesegment)

            If (linkResults Is Nothing) Then Throw New Exception("Unable to find correct results timesegment")

            ' Out flow is the segment's calculated saturation flow, returned exactly as stored.
            Return linkResults.FlowsAndSignals.CalculatedSatFlow.Value

        End Function

        Public Function CalculateDouble(ByVal item As Link) As Double Implements IUnitFlowCalculator(Of Link).CalculateDouble

            If item Is Nothing Then
                Throw New ArgumentNullException("item")
            End If

            ' These three flags select the automatic value: 1 for an unsignalled, unrestricted
            ' give-way link, 0.75 if its flow is restricted, and 0.5 otherwise.
            Dim isSignalControlled As Boolean = item.IsSignalControlled.Value
            Dim hasRestrictedFlow As Boolean = item.HasRestrictedFlow.Value
            Dim isGiveWay As Boolean = item.IsGiveWay.Value

            Dim typeOfRandomParameterLocal As RandomParameterSetting.RandomParameterType = item.Modelling.Advanced.TypeOfRandomParameter.Value

            Dim randomParameterValue As Double = item.Modelling.Advanced.RandomParameter.Value

            ' randomParameterValue only reaches the result when the local type is Custom and the
            ' global mode is not one of the Force modes.
            Return ModelledParameters.RandomParameterFactor(randomParameterGlobal, typeOfRandomParameterLocal, randomParameterValue, isSignalControlled, hasRestrictedFlow, isGiveWay)

        End Function

        Public Function CalculateFlag(ByVal item As Link) As Boolean Implements IUnitFlowCalculator(Of Link).CalculateFlag

            If item Is Nothing Then
                Throw New ArgumentNullException("item")
            End If

            Dim isSignalControlled As Boolean = item.IsSignalControlled.Value
            Dim hasRestrictedFlow As Boolean = item.HasRestrictedFlow.Value
            Dim isGiveWay As Boolean = item.IsGiveWay.Value

            Dim typeOfVehicleInServiceLocal As LinkVehicleInServiceSetting.VehicleInServiceType = item.Modelling.Advanced.TypeOfVehicleInService.Value
            ' The inclusion state becomes a Boolean that only counts when the local type is Custom
            ' and the global mode is Uniform or Random.
            Dim vehicleInServiceLocal As Boolean = item.Modelling.Advanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.Included

            Return ModelledParameters.IsVehicleInService(vehicleInServiceGlobal, typeOfVehicleInServiceLocal, vehicleInServiceLocal, isSignalControlled, hasRestrictedFlow, isGiveWay)

        End Function

        ''' <summary>
        ''' Sets all three fields; no member changes them afterwards.
        ''' </summary>
        Public Sub New(ByVal randomParameterGlobalIn As RandomModeSetting.RandomMode, ByVal vehicleInServiceGlobalIn As VehicleInServiceSetting.VehicleInServiceType, ByVal timesegmentIn As Int32)

            randomParameterGlobal = randomParameterGlobalIn
            vehicleInServiceGlobal = vehicleInServiceGlobalIn
            timesegment = timesegmentIn

        End Sub

    End Class

    ''' <summary>
    ''' Stream version: a missing results segment gives zero entry flow instead of an error, and
    ''' flows above 9999999999 pcu/hour are replaced with modelled values.
    ''' </summary>
    Friend Class StreamModelAccessor
        Implements IUnitFlowCalculator(Of TrafficStream)

        Private vehicleInServiceGlobal As VehicleInServiceSetting.VehicleInServiceType
        Private randomParameterGlobal As RandomModeSetting.RandomMode
        Private timesegment As Int32 = 0

        Public Function CalculateEntryFlow(item As TrafficStream) As UnitFlowPCU Implements IUnitFlowCalculator(Of TrafficStream).CalculateEntryFlow

            If (item Is Nothing) Then Throw New ArgumentNullException("item")

            ' Unlike the out-flow method and the link accessor, no results for this segment is not
            ' an error here; the Else branch returns UnitFlowPCU.Zero.
            Dim trafficStreamResults As TrafficStreamResults = item.GetResultAt(timesegment)

            If (trafficStreamResults IsNot Nothing) Then

                ' 9999999999 pcu/hour is the value StreamSaturationFlow assigns to unrestricted
                ' streams that are not give-way. A calculated capacity above it is replaced by
                ' UnitFlowPCU.Multiply applied to 2.0 and StreamCapacity.
                If (trafficStreamResults.FlowsAndSignals.CalculatedCapacity.Value.hour > 9999999999.0R) Then
                    ' 2 × StreamCapacity = 2 × (0.5 × saturation + flare) = saturation + 2 ×
                    ' flare, e.g. a saturation flow of 1800 with 240 of flare gives 1800 + 480 =
                    ' 2280 pcu/hour; only values strictly above 9999999999 are replaced.
                    Return UnitFlowPCU.Multiply(2.0R, ModelledParameters.StreamCapacity(item))
                Else
                    Return trafficStreamResults.FlowsAndSignals.CalculatedCapacity.Value
                End If

            Else
                Return UnitFlowPCU.Zero
            End If

        End Function

        Public Function CalculateDouble(ByVal item As TrafficStream) As Double Implements IUnitFlowCalculator(Of TrafficStream).CalculateDouble

            If item Is Nothing Then
                Throw New ArgumentNullException("item")
            End If

            Dim isSignalControlled As Boolean = item.IsSignalControlled.Value
            Dim hasRestrictedFlow As Boolean = item.HasRestrictedFlow.Value
            Dim isGiveWay As Boolean = item.IsGiveWay.Value

            Dim typeOfRandomParameterLocal As RandomParameterSetting.RandomParameterType = item.Modelling.Advanced.TypeOfRandomParameter.Value

            Dim randomParameterValue As Double = item.Modelling.Advanced.RandomParameter.Value

            Return ModelledParameters.RandomParameterFactor(randomParameterGlobal, typeOfRandomParameterLocal, randomParameterValue, isSignalControlled, hasRestrictedFlow, isGiveWay)

        End Function

        ''' <summary>
        ''' Out flow still needs results, so a missing segment throws here, as in the link accessor.
        ''' </summary>
        Public Function CalculateOutFlow(item As TrafficStream) As UnitFlowPCU Implements IUnitFlowCalculator(Of TrafficStream).CalculateOutFlow

            If item Is Nothing Then
                Throw New ArgumentNullException("item")
            End If

            Dim trafficStreamResults As TrafficStreamResults = item.GetResultAt(timesegment)

            If (trafficStreamResults Is Nothing) Then Throw New Exception("Unable to find correct results timesegment")

            ' A stored value above 9999999999 pcu/hour is swapped for StreamSaturationFlow: the
            ' stored saturation flow if the stream is restricted, the give-way maximum if it is an
            ' unrestricted give-way stream, and exactly 9999999999 otherwise.
            If (trafficStreamResults.FlowsAndSignals.CalculatedSatFlow.Value.hour > 9999999999.0R) Then
                Return ModelledParameters.StreamSaturationFlow(item)
            Else
                Return trafficStreamResults.FlowsAndSignals.CalculatedSatFlow.Value
            End If

        End Function

        Public Function CalculateFlag(ByVal item As TrafficStream) As Boolean Implements IUnitFlowCalculator(Of TrafficStream).CalculateFlag

            If item Is Nothing Then
                Throw New ArgumentNullException("item")
            End If

            Dim isSignalControlled As Boolean = item.IsSignalControlled.Value
            Dim hasRestrictedFlow As Boolean = item.HasRestrictedFlow.Value
            Dim isGiveWay As Boolean = item.IsGiveWay.Value

            Dim typeOfVehicleInServiceLocal As LinkVehicleInServiceSetting.VehicleInServiceType = item.Modelling.Advanced.TypeOfVehicleInService.Value
            ' As for links, the local inclusion state only matters when the local type is Custom
            ' and the global mode is Uniform or Random.
            Dim vehicleInServiceLocal As Boolean = item.Modelling.Advanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.Included

            Return ModelledParameters.IsVehicleInService(vehicleInServiceGlobal, typeOfVehicleInServiceLocal, vehicleInServiceLocal, isSignalControlled, hasRestrictedFlow, isGiveWay)

        End Function

        ''' <summary>
        ''' Sets all three fields; no member changes them afterwards.
        ''' </summary>
        Public Sub New(ByVal randomParameterGlobalIn As RandomModeSetting.RandomMode, ByVal vehicleInServiceGlobalIn As VehicleInServiceSetting.VehicleInServiceType, ByVal timesegmentIn As Int32)

            randomParameterGlobal = randomParameterGlobalIn
            vehicleInServiceGlobal = vehicleInServiceGlobalIn
            timesegment = timesegmentIn

        End Sub

    End Class
End Namespace
