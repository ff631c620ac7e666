' Wraps the TRANSYT data model in the framework's data file. It loads the model from XML, from
' another model or from scratch, builds a small default signalled network, creates the set, result
' and animation managers, and decides which edits need a rerun. Last-run network models are cached
' for each pairing of the current demand set and analysis set. A store replaces the pair's entry
' and prunes entries whose key finds no result set, and undo, redo or an undo reset clears them
' all. Data-change events mark results changed only while UpdatesEnabled is set. A controller
' stream's signals data is copied to and pasted from the clipboard in a fixed line-based text
' format.
Namespace TRANSYT.DataFileNS
Partial Public Class DataFileTransyt
    Inherits Framework.DataFileNS.DataFile

    ''' <summary>
    ''' Because the field is declared WithEvents, the DataChangedEvent handler follows whichever
    ''' instance is assigned here. The reassignments in LoadFromXml, CreateNewData and
    ''' LoadFromDataModel therefore move the subscription to the new model, and the old model no
    ''' longer raises into this file.
    ''' </summary>
    Private WithEvents _transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA
    Public ReadOnly Property TransytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA
        Get
            Return _transytData
        End Get
    End Property

    Public Overrides ReadOnly Property Data As BendContracts.INetworkFile
        Get
            ' The same instance as TransytData, seen through the framework's file contract.
            Return _transytData
        End Get
    End Property
    Public Overrides Function AllowsSaving() As Boolean
        Return TransytData.Options.Sorting.UseColourForDataSets.Value
    End Function

    'outside classes connectors
    Private _AimsunConnector As Global.Aimsun.Session.AimsunController = Nothing
    Public Property AimsunConnector As Global.Aimsun.Session.AimsunController
        Get
            Return _AimsunConnector
        End Get
        Set(value As Global.Aimsun.Session.AimsunController)
            _AimsunConnector = value
        End Set
    End Property
    Private _VissimConnector As Global.Vissim.Results.VissimConnector = Nothing
    Public Property VissimConnector As Global.Vissim.Results.VissimConnector
        Get
            Return _VissimConnector
        End Get
        Set(value As Global.Vissim.Results.VissimConnector)
            _VissimConnector = value
        End Set
    End Property
    Public ReadOnly Property AnimatorTRANSYT As TransytAnalysis.TransytSimulationClock
        Get
            ' DirectCast throws if the animation controller is some other type. InitialiseManagers
            ' creates a TransytSimulationClock, so this holds after the managers exist.
            Return DirectCast(_animationController, TransytAnalysis.TransytSimulationClock)
        End Get
    End Property

    Public ReadOnly Property DiagramDataTransyt As TransytDiagram.TransytDiagramData
        Get
            ' DirectCast passes Nothing through, so this is Nothing until FinishLoad creates the
            ' TRANSYT diagram data.
            Return DirectCast(DiagramData, TransytDiagram.TransytDiagramData)
        End Get
    End Property
    Public Overrides ReadOnly Property DrivingSide As Animation.YesNoChoice
        Get
            ' A Left driving side maps to No, and every other setting maps to Yes.
            If _transytData.FileDescription.DrivingSide.Value = TransytResults.DrivingSideSetting.DrivingSide.Left Then Return Animation.YesNoChoice.No
            Return Animation.YesNoChoice.Yes
        End Get
    End Property

    Private eventLogManager_ As New TRANSYT.DataFileNS.EventLogManagerImpl(Me)
    Public Overrides ReadOnly Property EventLogManager As AuditTrail.AuditLogBase
        Get
            Return eventLogManager_
        End Get
    End Property

    ''' <summary>
    ''' Cleared at the start of every RequiresRefresh call, so any edit that reaches that check
    ''' empties it.
    ''' </summary>
    Private _assignmentDataStore As New App.WideAreaAllocation.ODMatrixFlowStore
    Public Property ReportConfigurationInitialised As Boolean = False
    Public _reportConfiguration As New AppGlobals.ReportSettings

    Public Sub New(ByVal generateHelloWorld As Boolean)
        MyBase.New(generateHelloWorld)
        ' Usage tracking records a file only when it is created with default content, not when it
        ' is opened from a file name or copied.
        If generateHelloWorld Then
            App.Base.UtilityRegistry.UtilUsageTracking.TrackEvent("New file created", Nothing, Nothing)
        End If
    End Sub

    Public Sub New(ByVal fileName As String, ByVal silent As Boolean)
        MyBase.New(fileName, silent)
    End Sub

    Public ReadOnly Property AssignmentDataStore As App.WideAreaAllocation.ODMatrixFlowStore
        Get
            Return _assignmentDataStore
        End Get
    End Property

    Function RunEvaluationIfValid() As Boolean
        ' A True from AllowsHardRefresh blocks the run and returns False. Otherwise a status
        ' message is shown and the runner's result for a background run is returned.
        If AllowsHardRefresh(False) Then Return False
        Call App.Common.AppState.StatusManager.ShowStatus(Localisation.Translator.Translate("Running Evaluation Run..."), True)
        Dim result = Runner.Execute(False, Animation.ModelRunner.RunMode.Background, True, Nothing, True)
        Return result
    End Function

    ''' <summary>
    ''' An error counts only when RegressionTestHarness.CheckIssue does not pass it over.
    ''' </summary>
    Public Overrides Function AllowsHardRefresh(suppressMessages As Boolean) As Boolean
        ' Any error-severity issue that the test harness does not pass over returns False at once,
        ' before warnings are examined.
        If Validator.AllIssues.Where(Function(ByVal x As Framework.FileValidation.FileValidatorIssue)
                                         Return x.SeverityValue = ValidationResults.ViewMode.Error2 AndAlso Not App.Common.AppHost.ElvitroApplication.RegressionTestHarness.CheckIssue(x)
                                     End Function).Count > 0 Then
            Return False
        End If
        ' With warnings present, True is returned silently when messages are suppressed. Otherwise
        ' the user is told, and only in debug mode can answering Yes give False, so the run goes
        ' ahead.
        If Validator.AllIssues.Where(Function(ByVal x As Framework.FileValidation.FileValidatorIssue)
                                         Return x.SeverityValue = ValidationResults.ViewMode.Warning
                                     End Function).Count > 0 Then
            If suppressMessages Then Return True
            Call MsgBox(Localisation.Translator.Translate("Cannot perform an evaluation run because the file contains Signals Warnings. (These will be repaired automatically if performing a full optimised run.)"),
                        MsgBoxStyle.Exclamation, Localisation.Translator.Translate("Run Evaluation"))
            If App.Common.AppState.DebugMode AndAlso
                MsgBox("Debugging mode: try an evaluation run anyway?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Return False
            Else
                Return True
            End If
        End If
        ' Reached when there are no counted errors and no warnings.
        Return False
    End Function

    Public Sub New(ByVal dataFile As DataFileTransyt, ByVal silent As Boolean)
        MyBase.New(dataFile, silent)
    End Sub

    Protected Overrides Sub LoadFromXml(ByVal xmlDocument As System.Xml.XmlDocument)
        ' A fresh model is built from the root schema node, so nothing from earlier data survives
        ' into the loaded file.
        _transytData = New TRANSYTDataModel.TRANSYTData.TRANSYTDATA(App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*"))
        ' Loading is not an edit: the items read after the result sets mark none of them changed.
        UpdatesEnabled = False
        Call Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.LoadFromXmlNode(xmlDocument.DocumentElement, _transytData)
        UpdatesEnabled = True
    End Sub

    Protected Overrides Sub CreateNewData()
        _transytData = New TRANSYTDataModel.TRANSYTData.TRANSYTDATA(App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*"))
    End Sub

    Protected Overrides Sub LoadFromDataModel(ByVal data As BendContracts.INetworkFile)
        ' DirectCast throws InvalidCastException unless data is a TRANSYTDATA. The file keeps the
        ' object that Merge(Nothing) returns, not the argument itself.
        _transytData = DirectCast(DirectCast(data, TRANSYTDataModel.TRANSYTData.TRANSYTDATA).Merge(Nothing), TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
    End Sub

    Public Overrides Function Clone() As Framework.DataFileNS.DataFile
        ' The copy constructor is called with silent set to True.
        Return New DataFileTransyt(Me, True)
    End Function

    Protected Overrides Sub InitialiseManagers()
        ' Order matters here: the result set manager takes the demand set collection and the
        ' analysis set manager, so both must be built before it.
        _analysisSetManager = New TransytAnalysis.TransytDataSetManager(Me)
        _demandSetCollection = New TransytAnalysis.TransytFlowFile(Me)
        _resultsSetManager = New TransytAnalysis.TransytResultSetManager(Me, _demandSetCollection, _analysisSetManager)
        _timeSegmentController = New TransytAnalysis.ResultsSetManagerImpl(Me)
        _animationController = New TransytAnalysis.TransytSimulationClock(Me)
        _unitRegistry = New UnitSelection.UnitsConfigurator(Me)
    End Sub
    ''' <summary>
    ''' Builds the default network. It has one controller stream with two phases and two stages, and
    ''' one OD matrix with two locations at x = -80 and x = 80. There are two signalled entry arms
    ''' and two unsignalled exit arms, mirrored about the origin. Finally the undo history is reset.
    ''' </summary>
    Protected Overrides Sub InitialiseDefaults()
        Dim p1 As TRANSYTDataModel.TRANSYTData.SignalPhase
        Dim p2 As TRANSYTDataModel.TRANSYTData.SignalPhase
        '
        DiagramData.World.Scale.ScaleLine.StartBend.Position.RawValue = New Framework.GenericClasses.Geometry.Vector3D(0, -30, 0)
        DiagramData.World.Scale.ScaleLine.EndBend.Position.RawValue = New Framework.GenericClasses.Geometry.Vector3D(20, -30, 0)
        DiagramData.World.Scale.Recalculate()
        TransytData.Netcon.Compass.Center.Value = New Framework.GenericClasses.Geometry.Vector3D(0, 30, 0)
        TransytData.Netcon.Compass.Top.Value = New Framework.GenericClasses.Geometry.Vector3D(0, 40, 0)
        TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Value = TransytResults.RandomDelayModeSetting.RandomDelayMode.Improved
        '
        'add phases and stages to Controller Stream 1
        Dim c1 As TRANSYTDataModel.TRANSYTData.ControllerStream
        ' The new controller stream is attached with both flags True, unlike the later nodes,
        ' which pass False as the fourth argument.
        c1 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.ControllerStream)(Me, TransytData.Network.ControllerStreams, True, True)
        '---position
        c1.Netcon.Position.Value = New Framework.GenericClasses.Geometry.Vector3D(40, 30, 0)
        '
        Dim phases As TransytResults.ControllerPhases = c1.Phases
        ' Clearing first leaves exactly the two phases created next, whatever phases the new
        ' controller stream started with.
        phases.Phases.Clear()
        p1 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.SignalPhase)(Me, phases, True, False)
        p2 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.SignalPhase)(Me, phases, True, False)
        '
        'add ODMatrix 1 and add the flows, positions etc...
        Dim odmatrix1 As TRANSYTDataModel.TRANSYTData.ODMatrix
        odmatrix1 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.ODMatrix)(Me, TransytData.Network.ODMatrices, True, False)
        '---position
        odmatrix1.Netcon.Position.Value = New Framework.GenericClasses.Geometry.Vector3D(-40, 30, 0)
        ' The locations are cleared for the same reason, so the matrix holds only the two
        ' locations made here.
        odmatrix1.Locations.Locations.Clear()
        Dim od1Location1 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)(Me, odmatrix1.Locations, True, False)
        od1Location1.Netcon.Position.Value = New Framework.GenericClasses.Geometry.Vector3D(-80, 0, 0)
        Dim od1Location2 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)(Me, odmatrix1.Locations, True, False)
        od1Location2.Netcon.Position.Value = New Framework.GenericClasses.Geometry.Vector3D(80, 0, 0)
        ' Two flow elements are added to the matrix's flow matrix.
        Dim od1morigin1Destination1 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement)(Me, odmatrix1.FlowMatrix, True, False)
        Dim od1morigin1Destination2 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement)(Me, odmatrix1.FlowMatrix, True, False)
        '
        'add arms to Controller Stream 1 and add flows, positions etc...
        Dim a1 As TRANSYTDataModel.TRANSYTData.Arm
        ' The first entry arm runs from (60,-10) in to (20,-10), and its first traffic stream is
        ' controlled by phase p1.
        a1 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.Arm)(Me, TransytData.Network.Arms, True, False)
        '---assign the traffic streams
        a1.TrafficStreams.TrafficStreams.Item(0).Signals.Phase.Value = p1.UniqueID.Value
        '---position
        a1.Netcon.Bends.Bends.Item(0).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(60, -10, 0)
        a1.Netcon.Bends.Bends.Item(1).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(20, -10, 0)
        '
        od1Location2.Entries.Value = "1/1"
        Dim a2 As TRANSYTDataModel.TRANSYTData.Arm
        ' The second entry arm mirrors the first: it runs from (-60,10) in to (-20,10) and is
        ' controlled by phase p2.
        a2 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.Arm)(Me, TransytData.Network.Arms, True, False)
        '---assign the traffic streams
        a2.TrafficStreams.TrafficStreams.Item(0).Signals.Phase.Value = p2.UniqueID.Value
        '---position
        a2.Netcon.Bends.Bends.Item(0).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(-60, 10, 0)
        a2.Netcon.Bends.Bends.Item(1).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(-20, 10, 0)
        '
        od1Location1.Entries.Value = "2/1"
        Dim a1d As TRANSYTDataModel.TRANSYTData.Arm
        ' The exit arms' streams are made unsignalled and unrestricted. Here bend 0 is the inner
        ' end, so this arm runs from (20,10) out to (60,10).
        a1d = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.Arm)(Me, TransytData.Network.Arms, True, False)
        a1d.TrafficStreams.TrafficStreams.Item(0).IsSignalControlled.Value = False
        a1d.TrafficStreams.TrafficStreams.Item(0).HasRestrictedFlow.Value = False
        '---position
        a1d.Netcon.Bends.Bends.Item(1).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(60, 10, 0)
        a1d.Netcon.Bends.Bends.Item(0).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(20, 10, 0)
        '
        od1Location2.Exits.Value = "3/1"
        Dim a2d As TRANSYTDataModel.TRANSYTData.Arm
        ' The second exit arm runs from (-20,-10) out to (-60,-10), mirroring the first.
        a2d = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.Arm)(Me, TransytData.Network.Arms, True, False)
        a2d.TrafficStreams.TrafficStreams.Item(0).IsSignalControlled.Value = False
        a2d.TrafficStreams.TrafficStreams.Item(0).HasRestrictedFlow.Value = False
        '---position
        a2d.Netcon.Bends.Bends.Item(1).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(-60, -10, 0)
        a2d.Netcon.Bends.Bends.Item(0).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(-20, -10, 0)
        '
        od1Location1.Exits.Value = "4/1"
        '
        Dim ts2s1 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)(a1d.TrafficStreams.TrafficStreams.Item(0).Sources)
        ts2s1.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.TrafficStream
        ts2s1.SourceLink.Value = ""
        ts2s1.SourceTrafficStream.Value = "2/1"
        Global.Utilities.DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)(Me, ts2s1, True, True, False, True)

        ' The other exit stream gets its own source in the same way, referencing "1/1".
        Dim ts3s1 = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)(a2d.TrafficStreams.TrafficStreams.Item(0).Sources)
        ts3s1.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.TrafficStream
        ts3s1.SourceLink.Value = ""
        ts3s1.SourceTrafficStream.Value = "1/1"
        Global.Utilities.DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)(Me, ts3s1, True, True, False, True)

        'create stages and phases to Controller Stream 1
        'phase timings
        Dim ctTs As Integer = (TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value / 2)

        'stages
        Dim stageLibrary As TransytResults.StageLibraryCollection = c1.StageLibrary
        Dim p1s As TRANSYTDataModel.TRANSYTData.LibraryStage
        Dim p2s As TRANSYTDataModel.TRANSYTData.LibraryStage
        '
        p1s = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.LibraryStage)(Me, stageLibrary, True, False)
        p2s = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.LibraryStage)(Me, stageLibrary, True, False)
        '
        p1s.PhasesInStage.ValueCsv = New List(Of String) From {p1.UniqueID.Value}
        ' Each stage holds one phase: the first stage holds p1 and the second holds p2.
        p2s.PhasesInStage.ValueCsv = New List(Of String) From {p2.UniqueID.Value}
        '
        Dim sequence1 = c1.StageSequences.StageSequences.First
        '
        sequence1.StageIDs.ValueCsv = New List(Of String) From {p1s.UniqueID.Value, p2s.UniqueID.Value}
        ' The default sequence runs the first stage, then the second. The stages end at 0 and at
        ' ctTs, which is the network cycle time divided by 2 and converted to Integer with VB's
        ' round-half-to-even. A cycle of 90 gives 45, and a cycle of 91 gives 45.5, which rounds
        ' to 46.
        sequence1.StageEnds.ValueCsv = New List(Of String) From {App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(0),
                                                                 App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(ctTs)}
        '
        'Controller Stream 1 is optimised
        TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv = New List(Of String) From {c1.UniqueID.Value}
        '
        Call RaiseRefresh(True, Nothing)
        ' After the first refresh, the network scale bends are set to the same points as the
        ' diagram scale line. The diagram scale is then recalculated and refreshed again.
        TransytData.Netcon.Scale.BendsScale.Bends.Item(0).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(0, -30, 0)
        TransytData.Netcon.Scale.BendsScale.Bends.Item(1).Position.Value = New Framework.GenericClasses.Geometry.Vector3D(20, -30, 0)
        DiagramData.World.Scale.Recalculate()
        Call RaiseRefresh(True, Nothing)

        ' The selection is cleared after the refreshes, once every default item exists.
        SelectedItems.ClearItems(Me)

        ' Clearing the undo history keeps the default construction from appearing as undoable user
        ' edits.
        UndoManager.Reset()
    End Sub

    Public Overrides Sub OnCreated()
        ' A new file takes its audit-trail prompt, event logging and data-set colouring settings
        ' from the application settings for new files.
        TransytData.Network.AuditTrail.ShowCommentScreenOnSave.Value = App.Common.AppHost.SettingsFramework.PromptAuditTrailStatusForNewFile
        TransytData.Network.AuditTrail.LogEvents.Value = App.Common.AppHost.SettingsFramework.UseEventLogForNewFile
        TransytData.Options.Sorting.UseColourForDataSets.Value = App.Common.AppHost.SettingsFramework.UseColourForDataSets

        ' Every traffic stream on every arm gets automatic cell saturation flow.
        For Each arm As TRANSYTDataModel.TRANSYTData.Arm In TransytData.Network.Arms.Arms
            For Each ts As TRANSYTDataModel.TRANSYTData.TrafficStream In arm.TrafficStreams.TrafficStreams
                ts.AutoCalculateCellSaturationFlow.Value = True
            Next
        Next

    End Sub

    ''' <summary>
    ''' Keyed as demand set index * 10000 + analysis set index, the same scheme used for the lane
    ''' analysis results.
    ''' </summary>
    Private _lastRunNetworkModel As New Dictionary(Of Integer, ModelNetworks.ModelNetworkSet)
    Public ReadOnly Property EntireLastRunNetworkModel As ModelNetworks.ModelNetworkSet
        Get
            Dim key As Integer = Me.DemandSetManager.CurrentDataSet.Index.Value * 10000 + Me.AnalysisSetManager.CurrentDataSet.Index.Value
            If _lastRunNetworkModel.ContainsKey(key) Then
                Return _lastRunNetworkModel(key)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The default property lets the file be indexed directly. It returns member index of the
    ''' current pair's model set only when that member is an INetwork. It returns Nothing when no
    ''' set is stored or the member is of another type.
    ''' </summary>
    Default Public ReadOnly Property LastRunNetworkModel(ByVal index As Integer) As App.NetworkSimulation.INetwork
        Get
            Dim networkModel = EntireLastRunNetworkModel
            If networkModel Is Nothing Then Return Nothing
            If TypeOf networkModel(index) Is App.NetworkSimulation.INetwork Then
                Return DirectCast(networkModel(index), App.NetworkSimulation.INetwork)
            End If
            Return Nothing
        End Get
    End Property

    Public Sub StoreNetworkModel(networkModel As ModelNetworks.ModelNetworkSet)
        ' The key cannot be formed without both current sets, so the call does nothing when any
        ' manager or current set is missing. This includes calls made while the file is being
        ' disposed.
        If DemandSetManager Is Nothing OrElse
            DemandSetManager.CurrentDataSet Is Nothing OrElse
            AnalysisSetManager Is Nothing OrElse
            AnalysisSetManager.CurrentDataSet Is Nothing OrElse
            ResultsSetManager Is Nothing Then Return

        Dim key As Integer = Me.DemandSetManager.CurrentDataSet.Index.Value * 10000 + Me.AnalysisSetManager.CurrentDataSet.Index.Value
        ' Remove then Add replaces the pair's previous entry. Passing Nothing stores Nothing under
        ' the current key.
        If _lastRunNetworkModel.ContainsKey(key) Then _lastRunNetworkModel.Remove(key)
        _lastRunNetworkModel.Add(key, networkModel)

        'housekeeping
        Dim keysToRemove As New List(Of KeyValuePair(Of Integer, ModelNetworks.ModelNetworkSet))
        ' Keys to drop are collected first and removed afterwards, because removing from a
        ' Dictionary while enumerating it throws.
        For Each kvp In _lastRunNetworkModel
            Dim resultSet = TransytData.ResultSets.ResultSets(kvp.Key)
            If resultSet Is Nothing Then keysToRemove.Add(kvp)
        Next
        For Each kvpToRemove In keysToRemove
            ' A pruned model is disposed before its entry is removed. Nothing entries are only
            ' removed.
            If kvpToRemove.Value IsNot Nothing Then kvpToRemove.Value.Dispose()
            _lastRunNetworkModel.Remove(kvpToRemove.Key)
        Next

    End Sub

    Public Sub ClearPathSegmentResults()
        ' Path segment lists are kept while CalculatePathSegmentResults is on. They are cleared,
        ' on both the main and feeder lists of every stream, only when the option is off and the
        ' data is not disposed.
        If TransytData.IsDisposed OrElse TransytData.Network.NetworkOptions.TrafficOptions.Advanced.CalculatePathSegmentResults.Value Then Exit Sub

        For Each arm In TransytData.Network.Arms.Arms
            For Each trafficStream In arm.TrafficStreams.TrafficStreams
                trafficStream.PathSegments.PathSegments.Clear()
                trafficStream.PathSegmentsFeeder.PathSegments.Clear()
            Next
        Next
    End Sub

    Public Function HasLastRunNetworkModel() As Boolean
        Return (EntireLastRunNetworkModel IsNot Nothing)
    End Function
    Public Sub ClearNetworkModels()
        ' Empties the whole cache for every demand and analysis pair.
        If _lastRunNetworkModel IsNot Nothing Then _lastRunNetworkModel.Clear()
    End Sub


    Private Sub AttributesObjectTransyt_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal [delegate] As Core.IDataChangeArgs) Handles _transytData.DataChangedEvent
        ' Changes raised while UpdatesEnabled is off, as during LoadFromXml, leave result states
        ' untouched.
        If Not UpdatesEnabled Then Exit Sub
        Call Global.Utilities.DataModelUtilities.UtilDataModelDataModification.MarkChangedResults(Me, sender, [delegate])
    End Sub

    Public Overrides Sub OnNodeAdded(item As Core.IHierarchyNode)
        If item.Schema.Name = "TRANSYTStageStart" Then
            ' Each added TRANSYTStageStart node raises the file's FileChangedForDemoRunsCount by
            ' one. Other node types leave the count unchanged.
            Data.Mode.FileChangedForDemoRunsCount.Value += 1
        End If
    End Sub

    Public Overrides Sub ReleaseResources()
        ' This stores Nothing for the current pair and then prunes the entries whose key finds no
        ' result set.
        StoreNetworkModel(Nothing)
    End Sub

    Public Overrides Sub Dispose()
        ' The base class is disposed first, then the diagram data. StoreNetworkModel then returns
        ' early if the managers or current sets are already gone.
        MyBase.Dispose()
        _diagramData.Dispose()
        _diagramData = Nothing

        Call StoreNetworkModel(Nothing)
        _modelRunnerQSIM.Dispose()
        _LastRunArmAnalysisUnits = Nothing
        _modelRunnerQSIM = Nothing
    End Sub

    Protected Overrides Sub FinishLoad()
        ' The diagram data is built only after loading, so DiagramData and DiagramDataTransyt are
        ' Nothing until this runs.
        _diagramData = New TransytDiagram.TransytDiagramData(Me)
    End Sub

    Public Overrides Sub OnNodeChanged(ByVal sender As Core.IHierarchyNode, ByVal value As Object)
        ' Only nodes directly under a "Collection" node whose own name is one of these four
        ' refresh the active data items.
        If sender.Parent IsNot Nothing AndAlso sender.Parent.Schema.Name = "Collection" AndAlso (sender.Schema.Name = "IncludeAssociatedControllerStreams" Or sender.Schema.Name = "IncludeAssociatedLinks" Or sender.Schema.Name = "ControllerStreams" Or sender.Schema.Name = "TrafficNodes") Then
            Call SelectedItems.RaiseActiveDataItemsChanged(Me)
        End If
    End Sub

    ''' <summary>
    ''' The return value is the ignored flag built below. Listed attribute names, any child of a
    ''' NetworkOptions node, and Colour on an analysis or demand set give True. Locked, ScenarioName
    ''' and TimePeriodName return True directly, and everything else gives False.
    ''' </summary>
    Public Overrides Function RequiresRefresh(ByVal node As Core.IHierarchyNode, ByVal value As Object) As Boolean
        ' The assignment data store is cleared on every call, before the node is examined.
        AssignmentDataStore.Clear()
        'Check if a attribute should be treated as ignored rather than changed
        Dim ignored As Boolean = False
        If node.Schema.Name = "ID" _
            OrElse node.Schema.Name = "Name" _
            OrElse node.Schema.Name = "Link" _
            OrElse node.Schema.Name = "OptimisationType" _
            OrElse node.Schema.Name = "SourceType" _
            OrElse node.Schema.Name = "SourceLink" _
            OrElse node.Schema.Name = "SourceArm" _
            OrElse node.Schema.Name = "SourceTrafficStream" _
            OrElse node.Schema.Name = "TrafficNode" _
            OrElse node.Schema.Name = "ControllerStream" _
            OrElse node.Schema.Name = "MajorLink" _
            OrElse node.Schema.Name = "IsMinorShared" _
            OrElse node.Schema.Name = "SameAsMajorLink" _
            OrElse node.Schema.Name = "OpposedTraffic" _
            OrElse node.Schema.Name = "ControllingType" _
            OrElse node.Schema.Name = "ControllingLink" _
            OrElse node.Schema.Name = "ControllingTrafficStream" _
            OrElse node.Schema.Name = "ControllingFromTrafficStream" _
            OrElse node.Schema.Name = "ControllingToTrafficStream" _
            OrElse node.Schema.Name = "VisibilityRestrictedBy" _
            OrElse node.Schema.Name = "NumberOfTimeSegments" _
            OrElse node.Schema.Name = "ControllingLink2" _
            OrElse node.Schema.Name = "SourceTrafficStream" _
            OrElse node.Schema.Name = "PhasesInStage" _
            OrElse node.Schema.Name = "StageIDs" _
            OrElse node.Schema.Name = "UseSequence" _
            OrElse node.Schema.Name = "Type" _
            OrElse node.Schema.Name = "Phase" _
            OrElse node.Schema.Name = "FromStage" _
            OrElse node.Schema.Name = "ToStage" _
            OrElse node.Schema.Name = "Type" _
            OrElse node.Schema.Name = "Exits" _
            OrElse node.Schema.Name = "Entries" _
            OrElse node.Schema.Name = "DestinationTrafficStream" _
            OrElse node.Schema.Name = "OpposedTraffic" _
            OrElse node.Schema.Name = "StageStart" _
            OrElse node.Schema.Name = "StageEnd" _
            OrElse node.Schema.Name = "TRANSYTStageStart" _
            OrElse node.Schema.Name = "StartTime" _
            OrElse node.Schema.Name = "EndTime" _
            OrElse node.Schema.Name = "AllocationType" _
            OrElse node.Schema.Name = "HasRestrictedFlow" _
            OrElse node.Schema.Name = "Extrapolated" _
            OrElse node.Schema.Name = "AdvancedMode" _
            OrElse node.Schema.Name = "UseEntryLaneSimulation" _
            OrElse node.Schema.Name = "UseRR67" _
            OrElse node.Schema.Name = "HasDegreeOfSaturationLimit" _
            OrElse node.Schema.Name = "HasQueueLimit" _
            OrElse node.Schema.Name = "VisibilityRestricted" _
            OrElse node.Schema.Name = "AutoAssignPriority" _
            OrElse node.Schema.Name = "RoundaboutType" _
            OrElse node.Schema.Name = "Type" _
            OrElse node.Schema.Name = "CalculateSlopeIntercept" _
            OrElse node.Schema.Name = "SourceTrafficType" _
            OrElse node.Schema.Name = "Phase" _
            OrElse node.Schema.Name = "Phase2Enabled" _
            OrElse node.Schema.Name = "Phase2" _
            OrElse node.Schema.Name = "TrafficModel" _
            OrElse node.Schema.Name = "IsSignalControlled" _
            OrElse node.Schema.Name = "ODMatrixID" _
            OrElse node.Schema.Name = "ODLocationID" _
            OrElse node.Schema.Name = "Locked" _
            OrElse node.Schema.Name = "DemandSet" _
            OrElse node.Schema.Name = "TrafficType" _
            OrElse node.Schema.Name = "IsGiveWay" _
            OrElse node.Schema.Name = "NetworkCycleTime" _
            OrElse node.Schema.Name = "CycleTimeSource" _
            OrElse node.Schema.Name = "CycleTimeControllerStream" _
            OrElse node.Schema.Name = "CycleTime" _
            OrElse node.Schema.Name = "AutoCycleTime" _
            OrElse node.Schema.Name = "ManufacturerName" _
            OrElse node.Schema.Name = "FuelParameters" _
            OrElse node.Schema.Name = "AllowWalkOnRed" _
            OrElse node.Schema.Name = "HasPedGapAcceptingPenalty" _
            OrElse node.Schema.Name = "PedestrianCrossing1" _
            OrElse node.Schema.Name = "PedestrianCrossing2" _
            OrElse node.Schema.Name = "UseQueProb" _
            OrElse node.Schema.Name = "EnableStageConstraint" _
            OrElse node.Schema.Name = "LockType" _
            OrElse node.Schema.Name = "NumberOfCirculatingItems" _
             OrElse node.Schema.Name = "EnableFuelConsumption" _
             OrElse node.Schema.Name = "UseChileanPDM" _
             OrElse node.Schema.Name = "PedCrossings" _
             OrElse node.Schema.Name = "EnableQuickFlares" _
             Then
            ignored = True
        End If

        ' This check uses the node's parent in the data tree, while the Colour check below uses
        ' the parent in the schema.
        If node.Parent IsNot Nothing AndAlso node.Parent.Schema.Name = "NetworkOptions" Then
            ignored = True
        End If

        If node.Schema.Name = "Colour" Then
            ' For example, a Colour whose schema parent is AnalysisSet is ignored, but a Colour
            ' under any other schema parent keeps whatever the name list decided.
            If node.Schema.Parent.Name = "AnalysisSet" OrElse node.Schema.Parent.Name = "DemandSet" Then
                ignored = True
            End If
        End If

        ' These three names return True at once, without reaching the final return of the flag.
        If node.Schema.Name = "Locked" Then
            Return True
        ElseIf node.Schema.Name = "ScenarioName" Then
            Return True
        ElseIf node.Schema.Name = "TimePeriodName" Then
            Return True
        End If

        Return ignored
    End Function

    ''' <summary>
    ''' Undo, redo and an undo reset change the data that the cached models were built from, so the
    ''' cache is emptied for every pair.
    ''' </summary>
    Private Sub ResetLastRunNetworkModel() Handles _undoManager.EventUndoStackRedo, _undoManager.EventUndoStackUndo, _undoManager.EventUndoStackReset
        ClearNetworkModels()
    End Sub

    Public Function HasPedestrianCrossingsOrLinks() As Boolean
        ' True when any pedestrian crossing exists or any link has the pedestrian traffic type. Or
        ' evaluates both counts.
        If TransytData.Network.PedestrianCrossings.PedestrianCrossings.Count > 0 Or TransytData.Network.Links.Links.Where(Function(x) x.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian).Count > 0 Then Return True
        Return False
    End Function

    Public Overrides Function FindByName(ByVal name As String) As BendContracts.IIntersection
        ' The lookup goes through the controller stream collection's string indexer.
        Return TransytData.Network.ControllerStreams.ControllerStreams(name)
    End Function

    Public Overrides Function EnumerateObjects() As IEnumerable(Of BendContracts.IIntersection)
        ' Every controller stream is returned as an intersection.
        Return TransytData.Network.ControllerStreams.ControllerStreams
    End Function

    Public Overrides Function GetDataSetCount() As Integer
        Return _transytData.Network.NetworkOptions.SignalsOptions.StartDisplacement.Value
    End Function

    Public Overrides Function GetResultSetCount() As Integer
        Return _transytData.Network.NetworkOptions.SignalsOptions.EndDisplacement.Value
    End Function

    Public Overrides Function GetSchemaRoot() As BendContracts.StageTransitionSetting
        Return _transytData.Network.NetworkOptions.SignalsOptions.Advanced.MissingStageTransitionOptions
    End Function

    Public Overrides Function GetNamedSetting(ByVal itemType As String) As SchemaModel.SchemaElement
        ' Maps an item kind to its schema node under the controller stream path. Any other kind
        ' gives Nothing.
        Select Case itemType
            Case "Phase"
                Return App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Phases/Phase")
            Case "GreenPeriod"
                Return App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Phases/Phase/GreenPeriods/GreenPeriod")
            Case "Stage"
                Return App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Stages/Stage")
            Case "Delay"
                Return App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Delays/Delay")
            Case "LibraryStage"
                Return App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/StageLibrary/LibraryStage")
            Case Else
                Return Nothing
        End Select
    End Function

    Private Function GetSelectedControllerStream() As TRANSYTDataModel.TRANSYTData.ControllerStream

        ' The selection is resolved for the controller stream kind only, and the stream is found
        ' from the selected node by FindAncestorByType. With nothing selected the result is
        ' Nothing.
        Dim selected = App.Base.UtilityRegistry.UtilSelection.ResolveSelection(Me, Nothing, Nothing, New List(Of App.FileLoading.DataItemKind)({App.FileLoading.DataItemKind.ControllerStream}))
        Dim ret As TRANSYTDataModel.TRANSYTData.ControllerStream = Nothing
        If selected IsNot Nothing Then ret = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ControllerStream)(selected.DataNode)
        Return ret

    End Function

    Public Overrides Sub ApplyPendingChanges()
        Dim controllerstream = GetSelectedControllerStream()
        ' The payload has four parts in order: a header line, the application display name, the
        ' analysis set key, and the stream serialized as XML. The paste code below reads them back
        ' in this same order.
        Dim Data_ = App.FileLoading.FileIo.StringToBytes("" _
            & "OSCADY/TRANSYT SIGNALS DATA" & vbNewLine _
            & App.Common.AppHost.ElvitroApplication.ApplicationDisplayName & vbNewLine _
            & AnalysisSetManager.GetAnalysisSetKey & vbNewLine _
            & Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToString(controllerstream))
        ' The data is stored as bytes under a custom clipboard format name, which the paste checks
        ' for.
        Clipboard.SetData("OSCADYSIGNALS", Data_)
        MsgBox(String.Format("Signals data from Controller Stream {0} placed on clipboard.", controllerstream.UniqueID.Value), MsgBoxStyle.Information)
    End Sub

    Public Overrides Sub OnClosing()

        Dim controllerstream = GetSelectedControllerStream()
        ' The target stream's ID is read before pasting and restored after loading, so the stream
        ' keeps its own ID whatever the pasted XML holds.
        Dim selectedControllerStreamId As String = controllerstream.UniqueID.Value

        If Clipboard.ContainsData("OSCADYSIGNALS") Then
            Dim bytes = CType(Clipboard.GetData("OSCADYSIGNALS"), Byte())
            Dim stringReader As New IO.StringReader(App.FileLoading.FileIo.BytesToString(bytes))
            ' A wrong first line rejects the data before anything is changed.
            If stringReader.ReadLine <> "OSCADY/TRANSYT SIGNALS DATA" Then
                MsgBox("Data format not recognised.", MsgBoxStyle.Critical)
                Exit Sub
            End If
            ' The application name line is read and skipped.
            stringReader.ReadLine()
            ' AndAlso means the question is asked only when the analysis set key differs.
            ' Answering No abandons the paste, and Yes goes on with it.
            If stringReader.ReadLine <> AnalysisSetManager.GetAnalysisSetKey _
                AndAlso MsgBox("The number or IDs of the Analysis Sets, and/or the currently selected one, in the clipboard data does not match those in the current file.  Paste may not work reliably.  Attempt paste anyway?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                Exit Sub
            End If

            Dim changedOk As Boolean = False
            Try
                Dim stg As String = stringReader.ReadToEnd
                ' The paste is logged in the event log before the stream is loaded.
                Call AuditTrail.EventLogHelper.LogEvent(Me, Localisation.Translator.Translate("Paste signals data"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
                Call Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.LoadFromXml(stg, controllerstream)
                controllerstream.UniqueID.Value = selectedControllerStreamId
                For Each ls As TRANSYTDataModel.TRANSYTData.LibraryStage In controllerstream.StageLibrary.LibraryStages
                    ' Zero values in the pasted stages are replaced: a probability of running of 0
                    ' becomes 100, and running every 0 cycles becomes every 1 cycle.
                    If ls.ProbabilityOfRunning.Value = 0 Then ls.ProbabilityOfRunning.Value = 100
                    If ls.RunEveryNCycles.Value = 0 Then ls.RunEveryNCycles.Value = 1
                Next

                changedOk = True
            Catch
                Call MsgBox("Invalid data.", MsgBoxStyle.Critical)
            End Try
            ' The refresh runs whether or not the paste succeeded, while the success message
            ' appears only when it did.
            Call RaiseRefresh(True, Me)
            If changedOk Then Call MsgBox(String.Format("Signals data from clipboard pasted into Controller Stream {0}.", controllerstream.UniqueID.Value), MsgBoxStyle.Information)
        Else
            MsgBox("No signals data found on the clipboard!")
        End If
    End Sub

End Class
End Namespace
