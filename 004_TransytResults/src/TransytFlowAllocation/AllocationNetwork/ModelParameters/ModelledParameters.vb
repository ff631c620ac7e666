' Derives modelled flows and per-item modelling switches for links and traffic streams from their
' input data rather than their results. When flow is not restricted, saturation flow falls back to
' a give-way maximum or to 9999999999 pcu/hour. Capacity is half that saturation flow plus a flare
' flow, which is built from the network cycle time, the controller's multiple-cycling setting and
' each flare's effective storage. RandomParameterFactor and IsVehicleInService combine a
' network-wide mode with an item's local setting, and the Force modes make the network value win.
' Every member is Shared and keeps no state, so calls can come in any order.
Imports BendContracts
Imports TransytResults
Imports FrameworkModelUnits.Flow
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytFlowAllocation.AllocationNetwork.ModelParameters
    Public Class ModelledParameters

        ''' <summary>
        ''' A restricted link keeps its stored SaturationFlow. An unrestricted give-way link takes
        ''' the single GiveWayData maximum, and any other unrestricted link gets 9999999999
        ''' pcu/hour.
        ''' </summary>
        Public Shared Function LinkSaturationFlow(link As TRANSYTDataModel.TRANSYTData.Link) As UnitFlowPCU

            If (link Is Nothing) Then Throw New ArgumentNullException("link")

            Dim saturationFlow As UnitFlowPCU = link.SaturationFlow.Value
            Dim hasRestrictedFlow As Boolean = link.HasRestrictedFlow.Value
            Dim isGiveWay As Boolean = link.IsGiveWay.Value

            If Not hasRestrictedFlow Then
                If isGiveWay Then
                    saturationFlow = link.GiveWayData.MaxFlowAtGiveWay.Value
                Else
                    saturationFlow = New UnitFlowPCU(9999999999.0R, Cpdm.Units.Kind.Hours)
                End If
            End If

            Return saturationFlow

        End Function

        ''' <summary>
        ''' Same rule as LinkSaturationFlow, except that a give-way stream's maximum depends on
        ''' whether it is opposed per movement or by all traffic.
        ''' </summary>
        Public Shared Function StreamSaturationFlow(trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream) As UnitFlowPCU

            If (trafficStream Is Nothing) Then Throw New ArgumentNullException("trafficstream")

            Dim saturationFlow As UnitFlowPCU = trafficStream.SaturationFlow.Value
            Dim hasRestrictedFlow As Boolean = trafficStream.HasRestrictedFlow.Value
            Dim isGiveWay As Boolean = trafficStream.IsGiveWay.Value

            If Not hasRestrictedFlow Then

                If (isGiveWay) Then

                    Select Case trafficStream.GiveWayData.OpposedTraffic.Value

                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement

                            ' With no movements the stored SaturationFlow is kept, which also
                            ' avoids calling Max on an empty sequence, since that would throw.
                            If trafficStream.GiveWayData.Movements.Count > 0 Then
                                ' Takes the largest per-movement maximum in pcu/hour, e.g.
                                ' movements with maxima of 600 and 850 give 850.
                                saturationFlow = New UnitFlowPCU(trafficStream.GiveWayData.Movements.Max(Function(movement) movement.MaxFlowAtGiveWay.Value.hour), Cpdm.Units.Kind.Hours)
                            End If

                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic

                            saturationFlow = trafficStream.GiveWayData.AllMovements.MaxFlowAtGiveWay.Value

                        Case Else
                            ' A new opposed-traffic value must be handled here, or every
                            ' unrestricted give-way stream that uses it will throw.
                            Throw New NotImplementedException("Unrecognised value of MetaEnumGiveWayDataMovementType.")
                    End Select

                Else
                    saturationFlow = New UnitFlowPCU(9999999999.0R, Cpdm.Units.Kind.Hours)
                End If
            End If

            Return saturationFlow

        End Function

        ''' <summary>
        ''' Capacity is half the saturation flow plus the flare flow, e.g. 1800 pcu/hour saturation
        ''' and 240 pcu/hour of flare give 900 + 240 = 1140 pcu/hour.
        ''' </summary>
        Public Shared Function LinkCapacity(ByVal link As TRANSYTDataModel.TRANSYTData.Link) As UnitFlowPCU

            If (link Is Nothing) Then Throw New ArgumentNullException("link")

            ' As a result of review we need to apply a standard factor of 0.5
            Return UnitFlowPCU.Add(UnitFlowPCU.Multiply(0.5R, LinkSaturationFlow(link)), LinkFlareFlow(link))

        End Function

        Public Shared Function StreamCapacity(trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream) As UnitFlowPCU

            If (trafficStream Is Nothing) Then Throw New ArgumentNullException("trafficstream")

            ' Same formula as LinkCapacity; an unrestricted, non-give-way stream gets 0.5 ×
            ' 9999999999 plus its flare flow.
            Return UnitFlowPCU.Add(UnitFlowPCU.Multiply(0.5R, StreamSaturationFlow(trafficStream)), StreamFlareFlow(trafficStream))

        End Function

        ''' <summary>
        ''' Flare flow is nonzero only for a signal-controlled link that names a controller stream
        ''' found in its network, where that stream has a stage sequence in use. If any of these is
        ''' missing, the result is zero.
        ''' </summary>
        Public Shared Function LinkFlareFlow(link As TRANSYTDataModel.TRANSYTData.Link) As UnitFlowPCU

            If (link Is Nothing) Then Throw New ArgumentNullException("link")

            ' The enclosing network is found by walking up from the link; it supplies both the
            ' controller streams and the cycle time.
            Dim network As TRANSYTDataModel.TRANSYTData.Network = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Network)(link)
            Dim flowHG As UnitFlowPCU = UnitFlowPCU.Zero

            If (link.IsSignalControlled.Value) Then

                Dim controllerStreamName As String = link.Signals.ControllerStream.Value

                If Not (controllerStreamName = "") Then

                    Dim controllerStream As ControllerStream = network.GetControllerStream(controllerStreamName)

                    If Not (controllerStream Is Nothing) Then

                        Dim sequence As StageSequence = controllerStream.UseSequenceObj

                        If Not (sequence Is Nothing) Then

                            ' If multiple-cycling is not in use; multiple=1; if in use, multiple>1 
                            Dim cyclesInMultipleCycle As Int32 = -1

                            ' The starting value of -1 is always replaced or an exception is
                            ' thrown, so it never reaches the flare sum.
                            Select Case sequence.MultipleCycling.Value

                                Case CyclingMultiplicity.CyclingMultiplicityValue.[Single]
                                    cyclesInMultipleCycle = 1
                                Case CyclingMultiplicity.CyclingMultiplicityValue.[Double]
                                    cyclesInMultipleCycle = 2
                                Case CyclingMultiplicity.CyclingMultiplicityValue.Triple
                                    cyclesInMultipleCycle = 3
                                Case CyclingMultiplicity.CyclingMultiplicityValue.Quadruple
                                    cyclesInMultipleCycle = 4
                                Case Else
                                    Throw New NotImplementedException("Unrecognised value of MetaEnumMultipleCycling.")

                            End Select

                            ' The cycle time is a whole number of seconds, but / in Visual Basic
                            ' gives a Double, so 3600 / 90 is 40 cycles per hour with no
                            ' truncation.
                            Dim networkTimeOfControllerCycleSec As Int32 = network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value

                            For Each linkFlare As TRANSYTDataModel.TRANSYTData.LinkFlaresFlare In link.Flares.Flares

                                Dim flareWidth_m As MeasureModel.Occupancy = linkFlare.EffectiveStorage.Value
                                ' Each flare adds cycles per hour × cycles in the multiple cycle ×
                                ' effective storage, e.g. a 90 s cycle, double cycling and a
                                ' storage of 3 give 40 × 2 × 3 = 240 pcu/hour; a link with no
                                ' flares gets zero.
                                flowHG = UnitFlowPCU.Add(flowHG, New UnitFlowPCU(3600 / networkTimeOfControllerCycleSec * cyclesInMultipleCycle * flareWidth_m.value, Cpdm.Units.Kind.Hours))

                            Next

                        End If

                    End If

                End If

            End If

            Return flowHG
        End Function

        ''' <summary>
        ''' Gives the same figure as LinkFlareFlow for a stream, but sums a plain Double and wraps
        ''' it as pcu/hour once at the end.
        ''' </summary>
        Public Shared Function StreamFlareFlow(trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream) As UnitFlowPCU

            If (trafficStream Is Nothing) Then Throw New ArgumentNullException("trafficstream")

            Dim network As TRANSYTDataModel.TRANSYTData.Network = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Network)(trafficStream)
            Dim flowHG As Double = 0

            If (trafficStream.IsSignalControlled.Value) Then

                Dim controllerStreamName As String = trafficStream.Signals.ControllerStream.Value

                If Not (controllerStreamName = "") Then

                    Dim controllerStream As ControllerStream = network.GetControllerStream(controllerStreamName)

                    If Not (controllerStream Is Nothing) Then

                        Dim sequence As StageSequence = controllerStream.UseSequenceObj

                        If Not (sequence Is Nothing) Then

                            ' If multiple-cycling is not in use; multiple=1; if in use, multiple>1 
                            Dim cyclesInMultipleCycle As Int32 = -1

                            Select Case sequence.MultipleCycling.Value

                                Case CyclingMultiplicity.CyclingMultiplicityValue.[Single]
                                    cyclesInMultipleCycle = 1
                                Case CyclingMultiplicity.CyclingMultiplicityValue.[Double]
                                    cyclesInMultipleCycle = 2
                                Case CyclingMultiplicity.CyclingMultiplicityValue.Triple
                                    cyclesInMultipleCycle = 3
                                Case CyclingMultiplicity.CyclingMultiplicityValue.Quadruple
                                    cyclesInMultipleCycle = 4
                                Case Else
                                    Throw New NotImplementedException("Unrecognised value of MetaEnumMultipleCycling.")

                            End Select

                            Dim networkTimeOfControllerCycleSec As Int32 = network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value

                            For Each trafficStreamFlare As TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare In trafficStream.Flares.Flares

                                Dim flareWidth_m As MeasureModel.Occupancy = trafficStreamFlare.EffectiveStorage.Value
                                ' For example, two flares with storage 2 and 3, a 60 s cycle and
                                ' single cycling add 60 × 1 × 2 + 60 × 1 × 3 = 300.
                                flowHG += (3600 / networkTimeOfControllerCycleSec * cyclesInMultipleCycle * flareWidth_m.value)

                            Next

                        End If

                    End If

                End If

            End If

            Return New UnitFlowPCU(flowHG, Cpdm.Units.Kind.Hours)
        End Function

        ''' <summary>
        ''' The factor is 0.5 for uniform and 1 for random. Automatic gives 1 for an unsignalled,
        ''' unrestricted give-way item, 0.75 for an unsignalled, restricted give-way item, and 0.5
        ''' for the rest.
        ''' </summary>
        Public Shared Function RandomParameterFactor(randomParameterGlobal As RandomModeSetting.RandomMode, typeOfRandomParameterLocal As RandomParameterSetting.RandomParameterType, randomParameterLocalValue As Double, isSignalControlled As Boolean, hasRestrictedFlow As Boolean, isGiveWay As Boolean) As Double

            ' Stays True for the non-forced global modes so the item's own type decides; the Force
            ' modes clear it so the network value is returned.
            Dim useLocalSetting As Boolean = True
            Dim randomParameterLocal As Double = 0.5

            ' The global mode first sets the network default, which a NetworkDefault local type
            ' inherits.
            Select Case randomParameterGlobal

                Case RandomModeSetting.RandomMode.Automatic

                    ' For example, a give-way item that is unsignalled and unrestricted scores 1,
                    ' while any signal-controlled item falls through to 0.5.
                    If (Not isSignalControlled And Not hasRestrictedFlow And isGiveWay) Then
                        randomParameterLocal = 1
                    ElseIf (Not isSignalControlled And hasRestrictedFlow And isGiveWay) Then
                        randomParameterLocal = 0.75
                    Else
                        randomParameterLocal = 0.5
                    End If

                Case RandomModeSetting.RandomMode.Uniform
                    randomParameterLocal = 0.5
                Case RandomModeSetting.RandomMode.Random
                    randomParameterLocal = 1

                Case RandomModeSetting.RandomMode.ForceToAutomatic

                    If (Not isSignalControlled And Not hasRestrictedFlow And isGiveWay) Then
                        randomParameterLocal = 1
                    ElseIf (Not isSignalControlled And hasRestrictedFlow And isGiveWay) Then
                        randomParameterLocal = 0.75
                    Else
                        randomParameterLocal = 0.5
                    End If

                    ' Forced modes ignore both the local type and the custom value.
                    useLocalSetting = False

                Case RandomModeSetting.RandomMode.ForceToUniform
                    randomParameterLocal = 0.5
                    useLocalSetting = False

                Case RandomModeSetting.RandomMode.ForceToRandom
                    randomParameterLocal = 1
                    useLocalSetting = False

                Case Else
                    Throw New NotImplementedException("Unrecognised value of MetaEnumRandomParameterGlobal.")

            End Select

            If (useLocalSetting = True) Then

                ' Only reached for the Automatic, Uniform and Random global modes.
                Select Case typeOfRandomParameterLocal

                    Case RandomParameterSetting.RandomParameterType.NetworkDefault
                        Return randomParameterLocal

                    Case RandomParameterSetting.RandomParameterType.Automatic

                        If (Not isSignalControlled And Not hasRestrictedFlow And isGiveWay) Then

                            Return 1

                        ElseIf (Not isSignalControlled And hasRestrictedFlow And isGiveWay) Then

                            Return 0.75

                        Else

                            Return 0.5

                        End If

                    Case RandomParameterSetting.RandomParameterType.Uniform

                        Return 0.5

                    Case RandomParameterSetting.RandomParameterType.Random

                        Return 1

                    Case RandomParameterSetting.RandomParameterType.Custom

                        ' The custom value is returned as entered, with no range check.
                        Return randomParameterLocalValue

                    Case Else
                        Throw New NotImplementedException("Unrecognised value of MetaEnumRandomParameterLocal.")

                End Select

            Else

                Return randomParameterLocal

            End If

        End Function
        ''' <summary>
        ''' Follows the same global-then-local pattern as RandomParameterFactor, with uniform
        ''' meaning False and random meaning True.
        ''' </summary>
        Public Shared Function IsVehicleInService(vehicleInServiceGlobal As VehicleInServiceSetting.VehicleInServiceType, typeOfVehicleInServiceLocal As LinkVehicleInServiceSetting.VehicleInServiceType, vehicleInServiceLocal As Boolean, isSignalControlled As Boolean, hasRestrictedFlow As Boolean, isGiveWay As Boolean) As Boolean

            Dim useLocalSetting As Boolean = True
            ' Holds the network default flag that a NetworkDefault local type inherits.
            Dim randomParameterLocal As Boolean = False

            Select Case vehicleInServiceGlobal

                ' Unlike RandomParameterFactor, Automatic returns straight away, so in this mode,
                ' as in ForceToAutomatic, the local type and custom flag are never read; only
                ' unsignalled, unrestricted give-way items get True.
                Case VehicleInServiceSetting.VehicleInServiceType.Automatic

                    If (Not isSignalControlled And Not hasRestrictedFlow And isGiveWay) Then
                        Return True
                    Else
                        Return False
                    End If

                Case VehicleInServiceSetting.VehicleInServiceType.Uniform

                    randomParameterLocal = False

                Case VehicleInServiceSetting.VehicleInServiceType.Random

                    randomParameterLocal = True

                Case VehicleInServiceSetting.VehicleInServiceType.ForceToAutomatic

                    If (Not isSignalControlled And Not hasRestrictedFlow And isGiveWay) Then
                        Return True
                    Else
                        Return False
                    End If

                Case VehicleInServiceSetting.VehicleInServiceType.ForceToUniform

                    randomParameterLocal = False
                    useLocalSetting = False

                Case VehicleInServiceSetting.VehicleInServiceType.ForceToRandom

                    randomParameterLocal = True
                    useLocalSetting = False

                Case Else
                    Throw New NotImplementedException("Unrecognised value of MetaEnumTypeOfVehicleInServiceGlobal.")

            End Select

            ' Only the global Uniform and Random modes reach this branch.
            If (useLocalSetting = True) Then

                Select Case typeOfVehicleInServiceLocal

                    Case LinkVehicleInServiceSetting.VehicleInServiceType.NetworkDefault
                        Return randomParameterLocal

                    Case LinkVehicleInServiceSetting.VehicleInServiceType.Automatic

                        If (Not isSignalControlled And Not hasRestrictedFlow And isGiveWay) Then
                            Return True
                        Else
                            Return False
                        End If

                    Case LinkVehicleInServiceSetting.VehicleInServiceType.Uniform
                        Return False

                    Case LinkVehicleInServiceSetting.VehicleInServiceType.Random
                        Return True

                    Case LinkVehicleInServiceSetting.VehicleInServiceType.Custom
                        ' Custom returns the item's own inclusion state.
                        Return vehicleInServiceLocal

                    Case Else
                        Throw New NotImplementedException("Unrecognised value of MetaEnumTypeOfVehicleInServiceLocal.")

                End Select

            Else
                Return randomParameterLocal
            End If

        End Function

    End Class

End Namespace
