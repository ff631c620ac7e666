' Checks a loaded TRANSYT data file by casting it once and then handing the same issue collector
' and cast file to a long, fixed sequence of shared validator calls. Each validator appends its
' own issues to the collector. The runner itself neither filters nor sorts those issues. A second
' method finds the model item that an issue relates to. It builds a list of extra item kinds and
' delegates the lookup to a shared finding utility.
Imports App.Common
Imports App.FileLoading
Imports App.PedestrianValidation
Imports Core
Imports Framework.DataFileNS
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYT.FileValidation.Validators
Imports TransytSignals.Validation
Imports ValidationResults


Namespace ValidationRunner

''' <summary>
''' Runs every file check into one shared collector. Issues are added in the order the checks are
''' called, so moving a call changes where its issues appear.
''' </summary>
Friend Class DataFileValidationRunner

    Inherits DataFileValidator

    ''' <summary>
    ''' The fileRequiresSaving and arguments parameters are not read here. The only values each
    ''' check receives are the collector and the cast file.
    ''' </summary>
    Protected Overrides Sub ValidateInternal(ByVal errors As ValidationIssueCollector, dataFile As Framework.DataFileNS.DataFile, fileRequiresSaving As Boolean, arguments As Object)

        ' CType raises InvalidCastException if the file is not a DataFileTransyt, before any check
        ' runs.
        Dim transytFile = CType(dataFile, DataFileTransyt)

        ' In demo mode this warning is added before any other issue. Its message is upper-cased
        ' after translation.
        If AppHost.ElvitroApplication.Demo Then
            ' The issue is attached to the uncast dataFile and points at the network object. That
            ' makes it the first entry in the collector whenever demo mode is on.
            errors.AddIssue(dataFile, ViewMode.Warning, "DEMO MODE",
                       Translator.Translate("The product is running in demo mode.  Some input and output data will be randomised or set to zero.  Traffic model results are not real.  Flow inconsistency messages are due to randomised traffic flows.").ToUpper,
                       "", transytFile.TransytData.Network)
        End If

        ' No Try block surrounds these calls. An exception thrown by any validator therefore ends
        ' the method, and the remaining checks add no issues.
        NetworkValidator.Validate(errors, transytFile)
        HillClimbAccuracyValidator.ValidateHillClimbAccuracy(errors, transytFile)
        OptimisationOrderValidator.ValidateOptimisationOrder(errors, transytFile)
        TrafficModelChecks.ReportTrafficModelConnectors(errors, transytFile)
        LinkValidator.Validate(errors, transytFile)
        NetworkTimingsChecks.ReportNetworkTimings(errors, transytFile)
        TrafficOptionsChecks.ReportTrafficOptions(errors, transytFile)
        RandomDelayModeChecks.ReportRandomDelayMode(errors, transytFile)
        ArmValidator.Validate(errors, transytFile)
        TrafficStreamValidator.Validate(errors, transytFile)
        SourceValidator.Validate(errors, transytFile)
        ValidatorTrafficNodes.Validate(errors, transytFile)

        ' Checks from here to the end still run after earlier checks have reported issues. Nothing
        ' in this method stops the sequence early because an issue was found.
        VisibilityRestrictionValidator.ValidateVisibilityRestrictions(errors, transytFile)
        SaturationFlowValidator.CheckSaturationFlows(errors, transytFile)
        UnrestrictedGiveWayValidator.ValidateUnrestrictedGiveWay(errors, transytFile)
        StepwiseRightTurnValidator.ValidateStepwiseRightTurns(errors, transytFile)
        GiveWayConflictChecks.ValidateAllConflicts(errors, transytFile)

        ControllingLinkValidator.ValidateGiveWayControls(errors, transytFile)
        DownstreamValidator.CheckDownstreamTrafficStreams(errors, transytFile)

        ' These calls go to validators from the pedestrian and signals validation namespaces. They
        ' use the same collector and file as the calls before them.
        PedestrianWalkOnRedValidator.Validate(errors, transytFile)
        PedestrianCrossingConnectorChecks.ValidateCrossingConnectors(errors, transytFile)

        ' Issues from this check land after all issues from the checks above it. Moving the call
        ' changes where its issues appear in the output.
        ValidatorFlowsConsistancy.Validate(errors, transytFile)

        ODMatrixValidator.Validate(errors, transytFile)
        ValidatorODLocalMatrix.Validate(errors, transytFile)
        ReservedChecks.Validate(errors, transytFile)
        RestrictedCycleTimeValidator.ValidateRestrictedCycleTimes(errors, transytFile)
        CycleTimeReferenceValidator.ValidateCycleTimeReferences(errors, transytFile)
        SignalTimingValidator.ValidateSignalTimings(errors, transytFile)
        ControllingItemsValidator.ValidateControllingItems(errors, transytFile)
        TxcDetectorDistanceValidator.CheckTxcDetectorDistances(errors, transytFile)
        SignalTimingsValidator.ValidateSignalTimings(errors, transytFile)
        StreamStageConstraintValidator.CheckStreamStageConstraints(errors, transytFile)

        ' This is the last block of checks. Its issues come after all earlier ones, and the demo
        ' warning, when present, comes before them all.
        StreamConnectivityValidator.ValidateStreamConnectivity(errors, transytFile)
        ConnectorValidator.Validate(errors, transytFile)
        MajorMinorLinkValidator.ValidateMajorMinorLinks(errors, transytFile)
        NullValidator.Validate(errors, transytFile)
        BusValidator.Validate(errors, transytFile)
        UserClassValidator.Validate(errors, transytFile)
        LaneValidator.Validate(errors, transytFile)
        SimulationModeChecks.ValidateSimulationMode(errors, transytFile)

    End Sub

    ''' <summary>
    ''' Passes library, user class, controller stream and network kinds to FindRelatedItem as
    ''' additional kinds. The list is rebuilt on every call.
    ''' </summary>
    Public Overrides Function FindRelatedNode(dataFile As Framework.DataFileNS.DataFile, item As IModelObject) As IModelObject

        ' A new list is built each time, so callers never share or change it. Adding or removing a
        ' kind here changes which items the lookup below may return.
        Dim additionalKinds As New List(Of DataItemKind)
        additionalKinds.Add(DataItemKind.LibraryStage)
        additionalKinds.Add(DataItemKind.LibraryCycleTime)
        additionalKinds.Add(DataItemKind.LibraryDelay)
        additionalKinds.Add(DataItemKind.LibrarySignalGroup)
        additionalKinds.Add(DataItemKind.LibraryAreaWideForAllStageCyclePhase)
        additionalKinds.Add(DataItemKind.LibraryAreaWideInterGreen)
        additionalKinds.Add(DataItemKind.UserClass)
        additionalKinds.Add(DataItemKind.LibrarySignalGroupCyclePhasedScaling)
        additionalKinds.Add(DataItemKind.ControllerStream)
        additionalKinds.Add(DataItemKind.Network)

        ' The call actually made is FindRequiredItem, with both trailing Boolean arguments set to
        ' False. Its result is returned unchanged.
        Return DataFileUtilities.UtilItemFinding.FindRequiredItem(dataFile, item, additionalKinds, False, False)
    End Function

End Class
End Namespace
