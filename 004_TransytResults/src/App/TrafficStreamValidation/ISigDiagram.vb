' Decides how each data-editor field is shown, based on the current values of related settings
' elsewhere in the file. Three rule functions cover network options, OD matrices and junctions.
' Each takes the data file, the owning section, one field and a FieldDisplayState, and runs a flat
' sequence of independent checks. It returns the same display object it was given, after changing
' it in place. The checks are not exclusive, so one field can be marked intermediate, hidden and
' made read-only by successive rules. Besides file data, some rules read process-wide state:
' GlobalSettings.settings, AppState.DebugMode, the licence helpers and the demo flag.
Imports App.Common
Imports App.RouteCreation
Imports App.Traffic
Imports AppGlobals
Imports Core
Imports DataEditorFields
Imports DataTypes
Imports GiveWayConflicts
Imports Localisation
Imports TransytResults
Imports TRANSYTDataModel
Imports Utilities

Namespace App.TrafficStreamValidation

    ''' <summary>
    ''' Stateless holder for the rules that apply to fields of the network options section.
    ''' </summary>
    Friend Class OptionChangeImpactRules
        Shared Function ApplyOptionChangeImpact(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, options As NetworkOptionsSection, field As IXmlTextSerializable, display As FieldDisplayState) As FieldDisplayState
            ' The outcome depends on a global setting rather than the file, so the same file can
            ' show this field on one installation and hide it on another.
            If field.Equals(options.SignalsOptions.Advanced.TxCPlatoonThreshold) AndAlso Not GlobalSettings.settings.ShowTxValues Then display.HideAndWarn()

            If field.Equals(options.OptimisationOptions.Advanced.RandomSeed) Then
                ' Both comparisons use non-short-circuit And, so each is always evaluated. That is
                ' harmless here, because reading an enum value has no side effects.
                If Not options.OptimisationOptions.Advanced.OptimisationType.Value = TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.SimulatedAnnealing And
                Not options.OptimisationOptions.Advanced.OptimisationType.Value = TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.ShotgunHillClimb Then
                    display.HideAndWarn()
                End If
            End If
            ' Both simulated annealing parameters depend on the same single optimisation type.
            If field.Equals(options.OptimisationOptions.Advanced.SAStartTemperature) Or field.Equals(options.OptimisationOptions.Advanced.SACoolingFactor) Then
                If Not options.OptimisationOptions.Advanced.OptimisationType.Value = TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.SimulatedAnnealing Then display.HideAndWarn()
            End If
            ' The number of shotgun runs matters only for ShotgunHillClimb. Under
            ' SimulatedAnnealing it is hidden, as is every other type-specific field that does not
            ' apply.
            If field.Equals(options.OptimisationOptions.Advanced.ShotgunNumberOfRuns) Then
                If Not options.OptimisationOptions.Advanced.OptimisationType.Value = TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.ShotgunHillClimb Then display.HideAndWarn()
            End If
            If field.Equals(options.OptimisationOptions.AutoRedistribute) Or field.Equals(options.OptimisationOptions.OptimisationLevel) Or field.Equals(options.OptimisationOptions.EnableOutProfileAccuracy) Then
                If Not options.OptimisationOptions.EnableOptimisation.Value Then display.MarkNotAvailable()
            End If

            ' HillClimbIncrements and OptimisationOrder also have their own rules below, so
            ' several marks can stack up. For example, with optimisation disabled, a non-Custom
            ' level and SimulatedAnnealing, HillClimbIncrements receives MarkNotAvailable,
            ' MarkIntermediate and HideAndWarn in that order.
            If field.Equals(options.OptimisationOptions.Advanced.OptimisationType) Or field.Equals(options.OptimisationOptions.Advanced.HillClimbIncrements) Or field.Equals(options.OptimisationOptions.Advanced.OUTProfileAccuracy) Or field.Equals(options.OptimisationOptions.Advanced.UseEnhancedOptimisation) Or field.Equals(options.OptimisationOptions.Advanced.AutoOptimisationOrder) Or field.Equals(options.OptimisationOptions.Advanced.OptimisationOrder) Then
                If Not options.OptimisationOptions.EnableOptimisation.Value Then display.MarkNotAvailable()
            End If
            If field.Equals(options.OptimisationOptions.Advanced.HillClimbIncrements) Or field.Equals(options.OptimisationOptions.Advanced.OUTProfileAccuracy) Then
                ' Only the Custom optimisation level lets these two advanced values be set
                ' directly. Every other level marks them intermediate.
                If options.OptimisationOptions.OptimisationLevel.Value <> OptimisationLevelSetting.OptimisationLevel.Custom Then display.MarkIntermediate()
            End If
            If field.Equals(options.OptimisationOptions.Advanced.HillClimbIncrements) Then
                If options.OptimisationOptions.Advanced.OptimisationType.Value = TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.SimulatedAnnealing Then display.HideAndWarn()
            End If
            If field.Equals(options.OptimisationOptions.Advanced.OptimisationOrder) Then
                ' When the optimisation order is chosen automatically, the explicit order field is
                ' marked intermediate.
                If options.OptimisationOptions.Advanced.AutoOptimisationOrder.Value Then display.MarkIntermediate()
            End If

            If field.Equals(options.TrafficOptions.Advanced.NormalParameters.TravelTimeCoefficient) Then
                ' The normal-traffic travel time coefficient is intermediate unless the file's
                ' normal dispersal type is Custom.
                If Not dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.DispersalType.Value = DispersionSetting.DispersionType.Custom Then display.MarkIntermediate()
            End If
            If field.Equals(options.TrafficOptions.Advanced.NormalParameters.DispersalCoefficient) Then
                ' The dispersal coefficient is always intermediate. It is additionally hidden when
                ' the Chilean PDM option is on in the data file.
                display.MarkIntermediate()
                If dataFile.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.IsTrue = True Then display.HideAndWarn()
            End If

            ' Bus and tram each follow the same pattern as normal traffic, keyed on their own
            ' DispersalType. Their two travel time coefficients are intermediate unless that
            ' class's dispersal type is Custom.
            If field.Equals(options.TrafficOptions.Advanced.BusParameters.TravelTimeCoefficient1) Or field.Equals(options.TrafficOptions.Advanced.BusParameters.TravelTimeCoefficient2) Then
                If Not dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.DispersalType.Value = DispersionSetting.DispersionType.Custom Then display.MarkIntermediate()
            End If
            If field.Equals(options.TrafficOptions.Advanced.TramParameters.TravelTimeCoefficient1) Or field.Equals(options.TrafficOptions.Advanced.TramParameters.TravelTimeCoefficient2) Then
                If Not dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.DispersalType.Value = DispersionSetting.DispersionType.Custom Then display.MarkIntermediate()
            End If

            ' Unlike the travel time coefficients, all four bus and tram dispersion coefficients
            ' are intermediate whatever the dispersal type is.
            If field.Equals(options.TrafficOptions.Advanced.BusParameters.DispersionCoefficient1) Or field.Equals(options.TrafficOptions.Advanced.BusParameters.DispersionCoefficient2) Or field.Equals(options.TrafficOptions.Advanced.TramParameters.DispersionCoefficient1) Or field.Equals(options.TrafficOptions.Advanced.TramParameters.DispersionCoefficient2) Then display.MarkIntermediate()

            ' For pedestrians, both coefficients depend on the pedestrian dispersal type.
            If field.Equals(options.TrafficOptions.Advanced.PedestrianParameters.TravelTimeCoefficient) Or field.Equals(options.TrafficOptions.Advanced.PedestrianParameters.DispersalCoefficient) Then
                If Not dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.PedestrianParameters.DispersalType.Value = DispersionSetting.DispersionType.Custom Then
                    display.MarkIntermediate()
                    ' Suppresses the value itself as well as marking the field intermediate, which
                    ' no other traffic rule here does.
                    display.ShowValue = False
                End If
            End If

            If field.Equals(options.TrafficOptions.Advanced.TypeOfVehicleInService) Or field.Equals(options.TrafficOptions.Advanced.TypeOfRandomParameter) Then
                ' These two fields apply only in the Improved random delay mode and are hidden in
                ' every other mode.
                If Not dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Value = RandomDelayModeSetting.RandomDelayMode.Improved Then display.HideAndWarn()
            End If

            ' The E-coefficient rule applies only to fields that sit somewhere below a
            ' FuelParameters node. The coefficients object is the nearest IEquationCoefficients
            ' ancestor of the field's parent.
            If Not DataModelUtilities.UtilDataModel.FindAncestorByType(Of FuelParameters)(field.Parent) Is Nothing Then
                Dim coefficients As IEquationCoefficients = DataModelUtilities.UtilDataModel.FindAncestorByType(Of IEquationCoefficients)(field.Parent)

                'E Coeff

                If Not coefficients Is Nothing Then
                    If field.Equals(coefficients.CoefficientE) Then
                        ' ByWeights makes E not available, and Custom leaves the display
                        ' unchanged. Any other mode value throws, so adding a ModeType member
                        ' requires a case here, or formatting this field will fail.
                        Select Case coefficients.ECoefficientMode.Value
                            Case ModeSetting.ModeType.ByWeights
                                display.MarkNotAvailable()
                            Case ModeSetting.ModeType.Custom
                                'do nothing
                            Case Else
                                Throw New NotImplementedException("Unknown E Coeff Mode!")
                        End Select
                    End If
                End If

            End If

            ' Hidden only when the global enable setting is off and the option itself is off. A
            ' file whose UseChileanPDM is already true keeps showing it, so the user can still
            ' turn it off.
            If field.Equals(options.TrafficOptions.UseChileanPDM) AndAlso (Not GlobalSettings.settings.EnableChileanPdmOption And Not options.TrafficOptions.UseChileanPDM.Value) Then display.HideAndWarn()

            ' The same instance passed in, carrying every mark applied above.
            Return display
        End Function

    End Class


    ''' <summary>
    ''' Stateless holder for the rules that apply to fields belonging to an OD matrix.
    ''' </summary>
    Friend Class OdMatrixChangeImpactRules

        ''' <summary>
        ''' Applies matrix-wide rules first, then rules keyed on the field's parent type (path
        ''' flows, normal flows, flow results, paths and path results), then toggle-dependent matrix
        ''' fields and flow result units. Parent-type checks use TryCast or TypeOf, so each block
        ''' runs only for fields whose parent has that type.
        ''' </summary>
        Shared Function ApplyOdMatrixChangeImpact(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, odMatrix As TRANSYTData.ODMatrix, field As IXmlTextSerializable, display As FieldDisplayState) As FieldDisplayState

            Dim mode As TRANSYTData.MetaEnumerationTrafficModel = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel
            ' Under the VISSIM or AIMSUN traffic models, every field of the matrix becomes
            ' read-only and shows the mode name as override text. This happens regardless of which
            ' field it is, and the later rules still run.
            If mode.Value = TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM Or mode.Value = TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN Then
                display.MakeReadOnly()
                display.OverrideText = String.Format(Translator.Translate("[{0} MODE]"), TRANSYTData.MetaEnumerationTrafficModel.TrafficModelToText(mode.Value))
            End If

            ' When flows are copied from another matrix, every PCU flow item field is marked
            ' intermediate.
            If odMatrix.CopyFlows.Value AndAlso TypeOf field Is PcuFlowItem Then display.MarkIntermediate()
            ' Uses reference identity (Is) rather than Equals to pick out AutoCalculate. Under
            ' user equilibrium allocation, that field is hidden.
            If odMatrix.AllocationMode.Value.Equals(TRANSYTData.MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode.UserEquilibrium) AndAlso field Is odMatrix.AutoCalculate Then display.HideAndWarn()

            'field specific changes
            Dim pathFlows As TRANSYTData.IOdpathFlows = TryCast(field.Parent, TRANSYTData.IOdpathFlows)
            ' Both casts yield Nothing when the parent is of another type, which skips the
            ' corresponding block below.
            Dim path As TRANSYTData.ODMatrixPathsPath = TryCast(field.Parent, TRANSYTData.ODMatrixPathsPath)

            If pathFlows IsNot Nothing Then
                ' The allocation type selects which one of Percentage, FixedFlow and DisabledType
                ' remains unhidden. For example, Fixed hides Percentage and DisabledType and
                ' leaves FixedFlow shown.
                Dim alloc As TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType = pathFlows.AllocationType.Value

                If field.Equals(pathFlows.Percentage) And Not alloc = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Percentage Then display.HideAndWarn()

                If field.Equals(pathFlows.FixedFlow) And Not alloc = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed Then display.HideAndWarn()

                If field.Equals(pathFlows.DisabledType) And Not alloc = TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then display.HideAndWarn()

                ' DisabledType is never editable here, even when the allocation type is Disabled.
                If field.Equals(pathFlows.DisabledType) Then display.MakeReadOnly()

                ' When this path flow's class is not a permitted flow type, its allocation type is
                ' hidden.
                If field.Equals(pathFlows.AllocationType) AndAlso Not pathFlows.PermittedFlowType.Value Then display.HideAndWarn()

                If field.Equals(pathFlows.FixedFlowPCU) Or field.Equals(pathFlows.FixedFlowVeh) Then
                    ' The fixed flow split by PCU and vehicles is shown only in debug mode.
                    If Not AppState.DebugMode Then display.HideAndWarn()
                End If
            End If

            Dim normalFlows As TRANSYTData.ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows = TryCast(field.Parent, TRANSYTData.ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows)
            If Not normalFlows Is Nothing Then
                ' A time segment value of 0 marks the normal flow intermediate. The field is then
                ' forced visible in every case.
                If field.Equals(normalFlows.NormalFlow) AndAlso normalFlows.Parent.AttTimesegment.Value = 0 Then display.MarkIntermediate()
                If field.Equals(normalFlows.NormalFlow) Then display.IsVisible = True
            End If

            Dim simFlows As IFlowMatrixFlowAndResult = TryCast(field.Parent, IFlowMatrixFlowAndResult)
            If Not simFlows Is Nothing Then
                ' For any parent implementing IFlowMatrixFlowAndResult, the PCU and vehicle normal
                ' flows are always intermediate and forced visible.
                If field.Equals(simFlows.NormalFlowPCU) Or field.Equals(simFlows.NormalFlowVeh) Then
                    display.MarkIntermediate()
                    display.IsVisible = True
                End If
            End If

            ' Reuses the same cast. Per-class flows at time segment 0 are intermediate, and all
            ' flows, journey times and journey distances are forced visible.
            If Not simFlows Is Nothing Then
                If field.Equals(simFlows.NormalFlow) Or field.Equals(simFlows.BusFlow) Or field.Equals(simFlows.TramFlow) Or field.Equals(simFlows.PedestrianFlow) Then
                    If simFlows.AttTimesegment.Value = 0 Then display.MarkIntermediate()
                End If

                If field.Equals(simFlows.NormalFlow) Or field.Equals(simFlows.BusFlow) Or field.Equals(simFlows.TramFlow) Or field.Equals(simFlows.PedestrianFlow) Or field.Equals(simFlows.AvgJourneyTime) Or field.Equals(simFlows.NormalJourneyTime) Or field.Equals(simFlows.BusJourneyTime) Or field.Equals(simFlows.TramJourneyTime) Or field.Equals(simFlows.PedestrianJourneyTime) Or field.Equals(simFlows.AvgJourneyDist) Or field.Equals(simFlows.NormalJourneyDist) Or field.Equals(simFlows.BusJourneyDist) Or field.Equals(simFlows.TramJourneyDist) Or field.Equals(simFlows.PedestrianJourneyDist) Then
                    display.IsVisible = True
                End If

            End If

            If Not path Is Nothing Then
                ' Uses the path's grandparent AutoCalculate flag, not odMatrix.AutoCalculate. When
                ' it is on, the path's identity and items are read-only.
                If path.Parent.Parent.AutoCalculate.Value And (field.Equals(path.UniqueID) Or field.Equals(path.PathItems)) Then
                    display.MakeReadOnly()
                End If
                If field.Equals(path.UniqueID) Or field.Equals(path.PathItems) Then
                    ' User equilibrium allocation also locks the path's identity and items,
                    ' independently of AutoCalculate.
                    If odMatrix.AllocationMode.Value.Equals(TRANSYTData.MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode.UserEquilibrium) Then display.MakeReadOnly()
                End If
            End If

            If TypeOf field.Parent Is TRANSYTData.ODMatrixPathsPathFlowsAndResults Then

                ' Each class's result fields are hidden when that class's flow type is not
                ' permitted, read from the matching flows of the path. Pedestrians have a single
                ' flow field and no PCU/vehicle split.
                Dim pathResults As TRANSYTData.ODMatrixPathsPathFlowsAndResults = CType(field.Parent, TRANSYTData.ODMatrixPathsPathFlowsAndResults)
                If Not pathResults.Parent.NormalFlows.PermittedFlowType.Value AndAlso (field.Equals(pathResults.NormalCalculatedFlowPCU) Or field.Equals(pathResults.NormalCalculatedFlowVeh) Or field.Equals(pathResults.NormalJourneyTime)) Then display.HideAndWarn()
                If Not pathResults.Parent.BusFlows.PermittedFlowType.Value AndAlso (field.Equals(pathResults.BusCalculatedFlowPCU) Or field.Equals(pathResults.BusCalculatedFlowVeh) Or field.Equals(pathResults.BusJourneyTime)) Then display.HideAndWarn()
                If Not pathResults.Parent.TramFlows.PermittedFlowType.Value AndAlso (field.Equals(pathResults.TramCalculatedFlowPCU) Or field.Equals(pathResults.TramCalculatedFlowVeh) Or field.Equals(pathResults.TramJourneyTime)) Then display.HideAndWarn()
                If Not pathResults.Parent.PedestrianFlows.PermittedFlowType.Value AndAlso (field.Equals(pathResults.PedestrianCalculatedFlow) Or field.Equals(pathResults.PedestrianJourneyTime)) Then display.HideAndWarn()
                ' All calculated cost fields are hidden unconditionally.
                If field.Equals(pathResults.NormalCalculatedCost) Or field.Equals(pathResults.BusCalculatedCost) Or field.Equals(pathResults.TramCalculatedCost) Or field.Equals(pathResults.CalculatedTotalCost) Then display.HideAndWarn()
                If field.Equals(pathResults.NormalCalculatedFlowPCU) Or field.Equals(pathResults.BusCalculatedFlowPCU) Or field.Equals(pathResults.TramCalculatedFlowPCU) Or field.Equals(pathResults.CalculatedTotalFlowPCU) Then
                    ' Only the flow column matching the results' flow unit stays visible, unless
                    ' debug mode is on. For example, with FlowType Vehicles and debug off,
                    ' NormalCalculatedFlowPCU is hidden and NormalCalculatedFlowVeh is left alone.
                    If dataFile.UnitManager.TrafficResults.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits AndAlso Not AppState.DebugMode Then display.HideAndWarn()
                End If
                If field.Equals(pathResults.NormalCalculatedFlowVeh) Or field.Equals(pathResults.BusCalculatedFlowVeh) Or field.Equals(pathResults.TramCalculatedFlowVeh) Or field.Equals(pathResults.CalculatedTotalFlowVeh) Then
                    If dataFile.UnitManager.TrafficResults.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles AndAlso Not AppState.DebugMode Then display.HideAndWarn()
                End If

            End If

            ' Each of these four fields depends on its enabling toggle and is marked not available
            ' while that toggle is off.
            If field.Equals(odMatrix.CopiedFromMatrixID) AndAlso Not odMatrix.CopyFlows.Value Then display.MarkNotAvailable()
            If field.Equals(odMatrix.PathNumberLimit) AndAlso Not odMatrix.LimitPathsByNumber.Value Then display.MarkNotAvailable()
            If field.Equals(odMatrix.PathLengthLimitMultiplier) AndAlso Not odMatrix.LimitPathsByLength.Value Then display.MarkNotAvailable()
            If field.Equals(odMatrix.LowPathFlowThreshold) AndAlso Not odMatrix.LimitPathsByFlow.Value Then display.MarkNotAvailable()

            'traffic results
            If TypeOf field.Parent Is FlowResults Then
                ' Result rows take their bus and tram labels from the names configured in the
                ' traffic options. For example, a bus parameters name of Bus gives the display
                ' name "Bus Flow In".
                Dim flowResults As FlowResults = CType(field.Parent, FlowResults)

                Dim busname As String = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
                Dim tramname As String = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value

                If field.Equals(flowResults.BusFlowInPCU) Then
                    display.DisplayName = String.Format(Translator.Translate("{0} Flow In"), busname)
                    ' The tooltip is passed back through FormatTooltip after the label changes,
                    ' for each of the eight bus and tram fields.
                    display.Tooltip = Global.TRANSYT.Presentation.FieldPresentationRulesTransyt.FormatTooltip(dataFile, display.Tooltip)
                End If
                If field.Equals(flowResults.BusFlowInVeh) Then
                    display.DisplayName = String.Format(Translator.Translate("{0} Flow In"), busname)
                    display.Tooltip = Global.TRANSYT.Presentation.FieldPresentationRulesTransyt.FormatTooltip(dataFile, display.Tooltip)
                End If
                If field.Equals(flowResults.BusFlowOutPCU) Then
                    display.DisplayName = String.Format(Translator.Translate("{0} Flow Out"), busname)
                    display.Tooltip = Global.TRANSYT.Presentation.FieldPresentationRulesTransyt.FormatTooltip(dataFile, display.Tooltip)
                End If
                If field.Equals(flowResults.BusFlowOutVeh) Then
                    display.DisplayName = String.Format(Translator.Translate("{0} Flow Out"), busname)
                    display.Tooltip = Global.TRANSYT.Presentation.FieldPresentationRulesTransyt.FormatTooltip(dataFile, display.Tooltip)
                End If


                If field.Equals(flowResults.TramFlowInPCU) Then
                    display.DisplayName = String.Format(Translator.Translate("{0} Flow In"), tramname)
                    display.Tooltip = Global.TRANSYT.Presentation.FieldPresentationRulesTransyt.FormatTooltip(dataFile, display.Tooltip)
                End If
                If field.Equals(flowResults.TramFlowInVeh) Then
                    display.DisplayName = String.Format(Translator.Translate("{0} Flow In"), tramname)
                    display.Tooltip = Global.TRANSYT.Presentation.FieldPresentationRulesTransyt.FormatTooltip(dataFile, display.Tooltip)
                End If
                If field.Equals(flowResults.TramFlowOutPCU) Then
                    display.DisplayName = String.Format(Translator.Translate("{0} Flow Out"), tramname)
                    display.Tooltip = Global.TRANSYT.Presentation.FieldPresentationRulesTransyt.FormatTooltip(dataFile, display.Tooltip)
                End If
                If field.Equals(flowResults.TramFlowOutVeh) Then
                    display.DisplayName = String.Format(Translator.Translate("{0} Flow Out"), tramname)
                    display.Tooltip = Global.TRANSYT.Presentation.FieldPresentationRulesTransyt.FormatTooltip(dataFile, display.Tooltip)
                End If

                If field.Equals(flowResults.NormalFlowInPCU) Or
                    field.Equals(flowResults.BusFlowInPCU) Or
                    field.Equals(flowResults.TramFlowInPCU) Or
                    field.Equals(flowResults.TotalFlowInPCU) Or
                    field.Equals(flowResults.NormalFlowOutPCU) Or
                    field.Equals(flowResults.BusFlowOutPCU) Or
                    field.Equals(flowResults.TramFlowOutPCU) Or
                    field.Equals(flowResults.TotalFlowOutPCU) Then
                    ' Uses the same unit rule as path results, applied to all eight PCU flow-in
                    ' and flow-out fields.
                    If dataFile.UnitManager.TrafficResults.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits AndAlso Not AppState.DebugMode Then display.HideAndWarn()
                End If

                If field.Equals(flowResults.NormalFlowInVeh) Or
                    field.Equals(flowResults.BusFlowInVeh) Or
                    field.Equals(flowResults.TramFlowInVeh) Or
                     field.Equals(flowResults.TotalFlowInVeh) Or
                     field.Equals(flowResults.NormalFlowOutVeh) Or
                    field.Equals(flowResults.BusFlowOutVeh) Or
                    field.Equals(flowResults.TramFlowOutVeh) Or
                    field.Equals(flowResults.TotalFlowOutVeh) Then
                    ' The vehicle columns are hidden unless the results use Vehicles as the unit,
                    ' again with debug mode showing both sets.
                    If dataFile.UnitManager.TrafficResults.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles AndAlso Not AppState.DebugMode Then display.HideAndWarn()
                End If

            End If

            ' Reference identity check. The ExcelRef field of an OD matrix flow result is always
            ' forced visible.
            If TypeOf field.Parent Is OdMatrixFlowResult AndAlso field Is CType(field.Parent, OdMatrixFlowResult).ExcelRef Then display.IsVisible = True

            ' The same instance passed in, with all matching rules applied.
            Return display
        End Function

    End Class


    ''' <summary>
    ''' Stateless holder for the rules that apply to fields of roundabout, T-junction and crossroad
    ''' junctions.
    ''' </summary>
    Friend Class JunctionChangeImpactRules

        ''' <summary>
        ''' Locates the field's nearest roundabout, entry, T-junction or crossroad ancestor and
        ''' applies the rules for whichever are found. It then applies the traffic-model rule to
        ''' every field regardless of junction type. The junction parameter is not read by these
        ''' rules.
        ''' </summary>
        Shared Function ApplyJunctionChangeImpact(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, junction As JunctionBase, field As IXmlTextSerializable, display As FieldDisplayState) As FieldDisplayState

            Dim roundabout As TRANSYTData.Roundabout = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTData.Roundabout)(field.Parent)
            If Not roundabout Is Nothing Then
                ' Without the Arcady licence, every field under a roundabout is read-only. The
                ' more specific rules below still run.
                If Not TrafficHelpers.HasArcadyLicence() Then display.MakeReadOnly()

                ' Entry rules apply only to fields that have an EntriesEntry ancestor below the
                ' roundabout.
                Dim entry As TRANSYTData.EntriesEntry = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTData.EntriesEntry)(field.Parent)
                If Not entry Is Nothing Then

                    Dim rtype As RoundaboutTypeProperty.RoundaboutTypeKind = roundabout.RoundaboutType.Value
                    Dim calcSlopeInt As Boolean = entry.CalculateSlopeIntercept.Value
                    Dim autoAssignPriority As Boolean = entry.AutoAssignPriority.Value
                    Dim streamType As TrafficStreamTypeSetting.TrafficStreamType = entry.Type.Value

                    'specialised logic for the roundabout
                    If field.Schema.Name.StartsWith("mi") AndAlso (Not rtype = RoundaboutTypeProperty.RoundaboutTypeKind.MiniRoundabout Or Not calcSlopeInt) Then
                        display.HideAndWarn()
                    End If

                    ' VB And binds tighter than Or, so this reads as (neither Standard nor
                    ' LargeOrGradeSeparated) Or not calculated. "st" fields therefore show for
                    ' both of those types, but only when calculation is on.
                    If field.Schema.Name.StartsWith("st") AndAlso (Not rtype = RoundaboutTypeProperty.RoundaboutTypeKind.Standard And Not rtype = RoundaboutTypeProperty.RoundaboutTypeKind.LargeOrGradeSeparated Or Not calcSlopeInt) Then
                        display.HideAndWarn()
                    End If

                    ' Fields with the "lr" prefix show only for LargeOrGradeSeparated roundabouts
                    ' with calculation on.
                    If field.Schema.Name.StartsWith("lr") AndAlso (Not rtype = RoundaboutTypeProperty.RoundaboutTypeKind.LargeOrGradeSeparated Or Not calcSlopeInt) Then
                        display.HideAndWarn()
                    End If

                    If field.Equals(entry.Slope) Or field.Equals(entry.Intercept) Then
                        ' When slope and intercept are calculated, the stored values are marked
                        ' intermediate rather than hidden.
                        If calcSlopeInt Then display.MarkIntermediate()
                    End If

                    If field.Equals(entry.Type) Then
                        ' The stream type field is hidden unless priority is assigned
                        ' automatically.
                        If Not autoAssignPriority Then display.HideAndWarn()
                    End If

                    If field.Equals(entry.Entry) Or field.Equals(entry.Circulating) Or field.Equals(entry.Circulating2) Or field.Equals(entry.Circulating3) Or field.Equals(entry.Circulating4) Then
                        If Not autoAssignPriority Then display.HideAndWarn()
                        ' NumberOfCirculatingItems hides the circulating slots beyond the count.
                        ' For example, Item2 keeps Circulating and Circulating2 and hides
                        ' Circulating3 and Circulating4.
                        If field.Equals(entry.Circulating2) AndAlso entry.NumberOfCirculatingItems.Value = CirculatingItemsSetting.CirculatingItemsCount.Item1 Then display.HideAndWarn()
                        If field.Equals(entry.Circulating3) AndAlso (entry.NumberOfCirculatingItems.Value = CirculatingItemsSetting.CirculatingItemsCount.Item1 Or entry.NumberOfCirculatingItems.Value = CirculatingItemsSetting.CirculatingItemsCount.Item2) Then display.HideAndWarn()
                        If field.Equals(entry.Circulating4) AndAlso (entry.NumberOfCirculatingItems.Value = CirculatingItemsSetting.CirculatingItemsCount.Item1 Or entry.NumberOfCirculatingItems.Value = CirculatingItemsSetting.CirculatingItemsCount.Item2 Or entry.NumberOfCirculatingItems.Value = CirculatingItemsSetting.CirculatingItemsCount.Item3) Then display.HideAndWarn()
                        ' The label gets a Traffic Stream or Link suffix from the entry type, even
                        ' when a rule above has already hidden the field.
                        If streamType = TrafficStreamTypeSetting.TrafficStreamType.TrafficStream Then
                            display.DisplayName = String.Format(Translator.Translate("{0} Traffic Stream"), display.DisplayName)
                        ElseIf streamType = TrafficStreamTypeSetting.TrafficStreamType.Link Then
                            display.DisplayName = String.Format(Translator.Translate("{0} Link"), display.DisplayName)
                        End If
                    End If


                End If

                'roundabout
                If field.Equals(roundabout.RoadSurface) Or field.Equals(roundabout.InLondon) Or field.Equals(roundabout.ArmOrder) Then
                    ' These three roundabout-level fields apply only to mini roundabouts.
                    If Not roundabout.RoundaboutType.Value = RoundaboutTypeProperty.RoundaboutTypeKind.MiniRoundabout Then display.HideAndWarn()
                End If

            End If

            Dim tJunction As TRANSYTData.TJunction = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTData.TJunction)(field.Parent)
            Dim crossRoad As TRANSYTData.CrossRoad = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTData.CrossRoad)(field.Parent)
            If Not tJunction Is Nothing Or Not crossRoad Is Nothing Then

                ' Without the Picady licence, every priority junction field is read-only.
                If Not TrafficHelpers.HasPicadyLicence() Then display.MakeReadOnly()

                Dim autoAssignPriority As Boolean
                Dim calcSlopeInt As Boolean
                Dim streamType As TrafficStreamTypeSetting.TrafficStreamType

                If Not IsNothing(tJunction) Then
                    autoAssignPriority = tJunction.AutoAssignPriority.Value
                    calcSlopeInt = tJunction.CalculateSlopeIntercept.Value
                    streamType = tJunction.Type.Value
                ElseIf Not IsNothing(crossRoad) Then
                    autoAssignPriority = crossRoad.AutoAssignPriority.Value
                    calcSlopeInt = crossRoad.CalculateSlopeIntercept.Value
                    streamType = crossRoad.Type.Value

                    ' Only crossroads hide their CalculateSlopeIntercept field. T-junctions keep
                    ' it.
                    If field.Schema.Name = "CalculateSlopeIntercept" Then display.HideAndWarn()
                End If

                ' This exact-name match is separate from the prefix rules. Entry and exit fields
                ' are matched with Like patterns ending in *.
                If field.Schema.Name = "Type" AndAlso Not autoAssignPriority Then display.HideAndWarn()
                If field.Schema.Name Like "Entry*" Then
                    If Not autoAssignPriority Then display.HideAndWarn()

                    If streamType = TrafficStreamTypeSetting.TrafficStreamType.TrafficStream Then
                        display.DisplayName = String.Format(Translator.Translate("{0} Traffic Stream"), display.DisplayName)
                    ElseIf streamType = TrafficStreamTypeSetting.TrafficStreamType.Link Then
                        display.DisplayName = String.Format(Translator.Translate("{0} Link"), display.DisplayName)
                    End If
                End If

                If field.Schema.Name Like "Exit*" Then
                    ' An exit field is hidden when priority is not auto-assigned or when the
                    ' stream type is not TrafficStream. The Link label below is still set on the
                    ' hidden field.
                    If Not autoAssignPriority Or Not (streamType = TrafficStreamTypeSetting.TrafficStreamType.TrafficStream) Then display.HideAndWarn() 'an exit linkage is permanently disabled unless of type traffic stream
                    If streamType = TrafficStreamTypeSetting.TrafficStreamType.TrafficStream Then
                        display.DisplayName = String.Format(Translator.Translate("{0} Traffic Stream"), display.DisplayName)
                    ElseIf streamType = TrafficStreamTypeSetting.TrafficStreamType.Link Then
                        display.DisplayName = String.Format(Translator.Translate("{0} Link"), display.DisplayName)
                    End If
                End If

                ' Here "tj" fields are only marked not available, rather than hidden as the
                ' roundabout prefixes are.
                If field.Schema.Name.StartsWith("tj") AndAlso Not calcSlopeInt Then display.MarkNotAvailable()

                ' Suffix matching, so any schema name ending in Slope or in one of the four
                ' lettered Intercepts is covered.
                If field.Schema.Name.EndsWith("Slope") Or
                   field.Schema.Name.EndsWith("AIntercept") Or
                   field.Schema.Name.EndsWith("BIntercept") Or
                   field.Schema.Name.EndsWith("CIntercept") Or
                   field.Schema.Name.EndsWith("DIntercept") Then
                    If calcSlopeInt Then display.MarkIntermediate()
                End If

                ' Marks the field not available whenever GiveWayHelper reports it as
                ' turn-restricted.
                If GiveWayHelper.IsTurnRestricted(field) Then display.MarkNotAvailable()

            End If

            Dim mode As TRANSYTData.MetaEnumerationTrafficModel = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel
            ' This check runs for every junction field, including fields with no roundabout or
            ' priority-junction ancestor, and repeats the OD matrix traffic-model rule.
            If mode.Value = TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM Or mode.Value = TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN Then
                display.MakeReadOnly()
                display.OverrideText = String.Format(Translator.Translate("[{0} MODE]"), TRANSYTData.MetaEnumerationTrafficModel.TrafficModelToText(mode.Value))
            End If

            'DEMO FEATURE
            If AppHost.ElvitroApplication.Demo Then display.MakeReadOnly()

            ' The same instance passed in. The demo check just above runs last, so in demo mode
            ' every field ends up read-only.
            Return display
        End Function

    End Class
End Namespace
