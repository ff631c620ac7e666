' Imports a LinSig RTF report laid out by a fixed template into a new TRANSYT data file, which
' callers then read through FileFromImport. ImportFile parses the RTF and indexes the controller,
' flow-group and scenario headings by element position. For each section title it gathers the
' tables under that heading into SectionImportRow reads; storing a read runs its network-building
' handler at once, so controller streams, lanes and OD entries exist before anything else is
' applied. It then creates or renames demand sets and applies every read under the demand set the
' read names. Next it creates or renames analysis sets and applies the stage, cycle-time and
' saturation-flow tables under each read's analysis set. Instance flags that are never reset limit
' some sections to their first table, and later steps look up controller streams, arms and traffic
' streams that earlier steps created.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.FrameworkData
Imports TransytImport
Imports Utilities
Imports ItemEditors
Imports App.Base
Imports App.Common
Imports BendContracts
Imports TransytResults
Imports Core

Namespace TRANSYT.ImportExport
    Partial Public Class LinSig3Importer

        ''' <summary>
        ''' One collected section table plus the context it was found under. Which optional fields
        ''' are filled depends on the section: controller-stream reads fill only the controller
        ''' name, flow-group reads fill the demand-set ID and name, and scenario reads fill the
        ''' analysis-set ID, name and used demand set. The fields left as Nothing are what later
        ''' code checks to decide whether to switch the current data set.
        ''' </summary>
        Private Class SectionImportRow

            ''' <summary>
            ''' Holds a controller stream ID for controller-stream reads, or the raw group text that
            ''' getAnalysisSetSplit records before parseEachTable prefixes it with the controller
            ''' number.
            ''' </summary>
            Public ReadOnly _controllerName As String
            Public ReadOnly _demandSetId As String
            Public ReadOnly _demandSetName As String
            Public ReadOnly _analysisSetId As String
            Public ReadOnly _analysisSetName As String
            ''' <summary>
            ''' Demand set name made of "D" plus digits taken from a Scenario heading.
            ''' processAddRemoveAnalysisSets pins the analysis set to it, and ImportFile requires it
            ''' before it switches analysis set.
            ''' </summary>
            Public ReadOnly UsedDemandSet As String

            Public ReadOnly _table As RtfTable

            Public Sub New(
                ByVal rtfTableIn As RtfTable,
                Optional ByVal controllerNameIn As String = Nothing,
                Optional ByVal demandSetIDIn As String = Nothing,
                Optional ByVal demandSetNameIn As String = Nothing,
                Optional ByVal analysisSetIDIn As String = Nothing,
                Optional ByVal analysisSetNameIn As String = Nothing,
                Optional ByVal usedDemandSetIn As String = Nothing)
                _table = rtfTableIn
                _controllerName = controllerNameIn
                _demandSetId = demandSetIDIn
                _demandSetName = demandSetNameIn
                _analysisSetId = analysisSetIDIn
                _analysisSetName = analysisSetNameIn
                UsedDemandSet = usedDemandSetIn
            End Sub

        End Class

        ''' <summary>
        ''' Each value is a key of linSigTables and selects the handler in trackRowValues, in
        ''' processAnalysisSetReportRead and in ImportFile's final loop.
        ''' </summary>
        Private Enum ReportSection
            PhaseInputData = 0
            PhasesInStage = 1
            PhaseIntergreensMatrix = 2
            PhaseDelays = 3
            ProhibitedStageChange = 4
            OverallMinimums = 5
            ControllerSummary = 6
            LaneInputData = 7
            LaneConnectorInputData = 8
            GiveWayLaneInputData = 9
            TrafficFlowsDesired = 10
            TrafficFlowGroups = 11
            PhaseData = 12
            StageSequenceData = 13
            CycleTimes = 14
            StageInterstageTimings = 15
            LaneSaturationFlows = 16
            TrafficRouteFlows = 17
            TrafficLaneFlows = 18
        End Enum

        ''' <summary>
        ''' Pattern for an arm/stream pair such as "3/1". Callers strip colons before matching, then
        ''' split the match on "/" to get the arm ID (first part) and the stream ID (last part).
        ''' </summary>
        Private Const strToIgnoreMovement As String = "\d+/\d+"

        ''' <summary>
        ''' Maps each heading prefix to its section, matched with StartsWith against paragraph text.
        ''' ImportFile enumerates these entries, and a dictionary filled only by additions yields
        ''' them in the listed order. Controller Summary therefore comes first and creates the
        ''' controller streams that Phase Input Data and Phase Intergreens Matrix look up while they
        ''' are being parsed.
        ''' </summary>
        ReadOnly templateObjectsDict As Dictionary(Of String, ReportSection) = New Dictionary(Of String, ReportSection) From {
            {"Controller Summary", ReportSection.ControllerSummary},
            {"Lane Input Data", ReportSection.LaneInputData},
            {"Phase Data", ReportSection.PhaseData},
            {"Traffic Flows, Desired", ReportSection.TrafficFlowsDesired},
            {"Lane Connector Input Data", ReportSection.LaneConnectorInputData},
            {"Traffic Route Flows", ReportSection.TrafficRouteFlows},
            {"Traffic Lane Flows", ReportSection.TrafficLaneFlows},
            {"Phase Input Data", ReportSection.PhaseInputData},
            {"Phases in Stage", ReportSection.PhasesInStage},
            {"Stage Sequence Data", ReportSection.StageSequenceData},
            {"Cycle Times", ReportSection.CycleTimes},
            {"Phase Intergreens Matrix", ReportSection.PhaseIntergreensMatrix},
            {"Phase Delays", ReportSection.PhaseDelays},
            {"Stage & Interstage Timings", ReportSection.StageInterstageTimings},
            {"Prohibited Stage Change", ReportSection.ProhibitedStageChange},
            {"Lane Saturation Flows", ReportSection.LaneSaturationFlows},
            {"Overall Minimums", ReportSection.OverallMinimums},
            {"Traffic Flow Groups", ReportSection.TrafficFlowGroups},
            {"Give-Way Lane Input Data", ReportSection.GiveWayLaneInputData}
        }

        ''' <summary>
        ''' Sections tied to one controller stream. parseEachTable derives the controller from the
        ''' nearest controller heading, and processAnalysisSetReportRead resolves each read's stream
        ''' ID to the ControllerStream that the row handlers receive.
        ''' </summary>
        ReadOnly analysisSetSingleTables As List(Of ReportSection) = New List(Of ReportSection) From {
            ReportSection.PhaseInputData,
            ReportSection.PhasesInStage,
            ReportSection.PhaseIntergreensMatrix,
            ReportSection.PhaseDelays,
            ReportSection.ProhibitedStageChange,
            ReportSection.OverallMinimums
        }

        ''' <summary>
        ''' Sections tagged with the enclosing FG heading. Their read IDs and names drive
        ''' processAddRemoveDemandSets and pick the demand set that is selected while their rows are
        ''' applied.
        ''' </summary>
        ReadOnly demandSetTables As List(Of ReportSection) = New List(Of ReportSection) From {
            ReportSection.TrafficFlowsDesired,
            ReportSection.TrafficFlowGroups
        }

        ''' <summary>
        ''' Sections tagged with the enclosing Scenario heading. Their rows are applied only in
        ''' ImportFile's last loop, with the matching analysis set selected.
        ''' </summary>
        ReadOnly controllerSingleTables As List(Of ReportSection) = New List(Of ReportSection) From {
            ReportSection.StageSequenceData,
            ReportSection.CycleTimes,
            ReportSection.StageInterstageTimings,
            ReportSection.LaneSaturationFlows
        }

        ''' <summary>
        ''' The file being built. It is created in the constructor, filled by ImportFile and handed
        ''' out by FileFromImport.
        ''' </summary>
        ReadOnly transytFile As DataFileTransyt

        ''' <summary>
        ''' One-shot guards. Once set they are never cleared, so on this instance updateDetails,
        ''' setPhaseDataControllerStreams and updateODMatricies each read only the first table they
        ''' receive.
        ''' </summary>
        Private flaresChecked As Boolean = False

        Private networkDoneWith As Boolean = False
        Private movementsDoneWith As Boolean = False

        ''' <summary>
        ''' Set by updateDetails when a Traffic Lane Flows row mentions "short"; callers read it
        ''' through FileContainsFlares after ImportFile.
        ''' </summary>
        Private fileContainsFlares_ As Boolean = False

        ''' <summary>
        ''' Starts from a new data file whose links, arms, controller streams and traffic nodes are
        ''' emptied. updateNetworkSignalControls relies on the controller-stream list being empty
        ''' when the first Controller Summary table arrives.
        ''' </summary>
        Public Sub New()
            UtilityRegistry.UtilUsageTracking.TrackEvent("LinSig import", Nothing, Nothing)
            transytFile = New DataFileTransyt(False)
            clearTRANSYTFile(transytFile.TransytData)
        End Sub

        Public ReadOnly Property FileFromImport As DataFileTransyt
            Get
                Return transytFile
            End Get
        End Property

        Public ReadOnly Property FileContainsFlares As Boolean
            Get
                Return fileContainsFlares_
            End Get
        End Property

        Private Sub clearTRANSYTFile(ByVal data As TRANSYTDATA)
            'EDGE CASE to make default order listed is the same as order this create the file
            data.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv = New List(Of String)

            ' Emptied so that no default network items sit alongside imported ones;
            ' updateNetworkSignalControls builds controller streams only while the
            ' controller-stream list is empty.
            data.Network.Links.Links.Clear()
            data.Network.Arms.Arms.Clear()
            data.Network.ControllerStreams.ControllerStreams.Clear()
            data.Network.TrafficNodes.TrafficNodes.Clear()

            data.RefreshCache()
        End Sub

        Public Sub ImportFile(ByVal filePath As String)

            ' DoStart parses the file into Elements, a list of paragraphs and tables; every index
            ' used below is a position in that list.
            Dim eachParsedElement As New RtfDocument()
            eachParsedElement.DoStart(filePath)

            transytFile.FileName.FileName = System.IO.Path.GetFileNameWithoutExtension(filePath)

            ' Only the first element is checked for the template marker, and a mismatch throws
            ' before any network data is changed.
            If Not eachParsedElement.Elements.First.InnerText.Contains("TRANSYT 16 Import") Then
                Throw New LinSigParserException("This RTF file doesn't conform to the LinSig report template provided.")
            End If

            ' Position of the last element, used as the closing "End" key of each heading map.
            Dim fileEndNumber As Integer = eachParsedElement.Elements.IndexOf(eachParsedElement.Elements.Last())

            ' Maps element position to controller heading. A paragraph starting with "C" plus
            ' digits stores just that match (for example "C2"), while a "Stage Stream" paragraph
            ' stores its whole text. Keys 0 ("Start") and the last position ("End") bracket the
            ' real headings. Keys are added in ascending position order, which lets getMapPoint
            ' scan consecutive key pairs to find the heading above any element.
            Dim controllerStreamsKeys As New Dictionary(Of Integer, String) From {{0, "Start"}}

            For Each eachElement In eachParsedElement.Elements
                If TypeOf eachElement Is RtfParagraph Then
                    Dim match As Match = Regex.Match(eachElement.InnerText, "^C\d+")
                    Dim rtfIndex As Integer = eachParsedElement.Elements.IndexOf(eachElement)
                    If match.Success Then
                        controllerStreamsKeys.Add(rtfIndex, match.Value)
                    Else
                        If eachElement.InnerText.StartsWith("Stage Stream") Then
                            controllerStreamsKeys.Add(rtfIndex, eachElement.InnerText)
                        End If
                    End If
                End If
            Next

            controllerStreamsKeys.Add(fileEndNumber, "End")

            ' Same bracketing scheme for flow-group headings, which getFlowGroupKey reads as
            ' "FG<id>:<name>".
            Dim flowGroupKeys As New Dictionary(Of Integer, String) From {{0, "Start"}}

            For Each eachElement In eachParsedElement.Elements
                If TypeOf eachElement Is RtfParagraph Then
                    Dim documentIndex As Integer = eachParsedElement.Elements.IndexOf(eachElement)
                    If eachElement.InnerText.StartsWith("FG") Then
                        flowGroupKeys.Add(documentIndex, eachElement.InnerText)
                    End If
                End If
            Next

            flowGroupKeys.Add(fileEndNumber, "End")

            ' Same bracketing scheme for Scenario headings, which getAnalysisSetKey splits on
            ' single quotes.
            Dim analysisSetsKeys As New Dictionary(Of Integer, String) From {{0, "Start"}}

            For Each eachElement In eachParsedElement.Elements
                If TypeOf eachElement Is RtfParagraph Then
                    Dim documentIndex As Integer = eachParsedElement.Elements.IndexOf(eachElement)
                    If eachElement.InnerText.StartsWith("Scenario") Then
                        analysisSetsKeys.Add(documentIndex, eachElement.InnerText)
                    End If
                End If
            Next

            analysisSetsKeys.Add(fileEndNumber, "End")

            ' Every collected read, grouped by section; the keys come in the order in which each
            ' section's first read was stored.
            Dim linSigTables As New Dictionary(Of ReportSection, List(Of SectionImportRow))

            ' Each heading paragraph that starts with a section title is handled on its own, so a
            ' section repeated under several controllers, flow groups or scenarios yields several
            ' reads. Parsing also calls trackRowValues through addTableRead, so the
            ' network-building sections take effect here, before any of the loops below.
            For Each sectionEntry As KeyValuePair(Of String, ReportSection) In templateObjectsDict

                Dim rtfTables As IEnumerable(Of RtfElement) = eachParsedElement.Elements.Where(Function(e As RtfElement) TypeOf e Is RtfParagraph AndAlso CType(e, RtfParagraph).InnerText.StartsWith(sectionEntry.Key))

                For Each sectionTitle As RtfElement In rtfTables
                    If sectionTitle Is Nothing Then
                        Continue For
                    Else
                        parseEachTable(
                             eachParsedElement, controllerStreamsKeys, flowGroupKeys, analysisSetsKeys, linSigTables, sectionEntry, sectionTitle)
                    End If
                Next
            Next

            ' This deals with adding/removing any additional demand sets that may be needed
            For Each templateTypesAnalysisSets As ReportSection In linSigTables.Keys
                ' Both the Traffic Flows, Desired list and the Traffic Flow Groups list pass
                ' through here. If the first call leaves the demand-set count equal to the second
                ' list's read count, and that count is above one, the second call returns straight
                ' away.
                If demandSetTables.Contains(templateTypesAnalysisSets) Then
                    processAddRemoveDemandSets(linSigTables(templateTypesAnalysisSets))
                End If
            Next

            ' Applies every read under the demand set it names. Stage Sequence Data, Cycle Times,
            ' Stage & Interstage Timings and Lane Saturation Flows have no row case there, so for
            ' those sections this pass only sets the cruise mode, checks and refreshes.
            For Each templateTypesAnalysisSets As ReportSection In linSigTables.Keys
                For Each eachReportRead In linSigTables(templateTypesAnalysisSets)
                    processAnalysisSetReportRead(eachReportRead, templateTypesAnalysisSets)
                Next
            Next

            ' Deal with adding/removing any extra Analysis Sets may be needed
            For Each templateTypeAnalysisSets As ReportSection In linSigTables.Keys
                ' Only scenario-tagged sections can add or rename analysis sets. As with demand
                ' sets, a later list of the same length as the set count returns early once there
                ' is more than one read.
                If controllerSingleTables.Contains(templateTypeAnalysisSets) Then

                    processAddRemoveAnalysisSets(linSigTables(templateTypeAnalysisSets))

                End If
            Next

            ' Applies scenario-tagged tables. The current analysis set is saved before each read
            ' and restored after it, so each read is written under its own set and the file ends
            ' with the same current set.
            For Each templateTypeAnalysisSets As ReportSection In linSigTables.Keys
                For Each eachReportRead As SectionImportRow In linSigTables(templateTypeAnalysisSets)

                    'Controller single tables needs to be analysisSet specific
                    If Not controllerSingleTables.Contains(templateTypeAnalysisSets) Then Exit For

                    ' first make sure we get the correct analysis set
                    Dim oldAnalysisSet As IFrameworkAnalysisSet

                    oldAnalysisSet = transytFile.AnalysisSetManager.CurrentDataSet

                    ' Switches set only when the heading gave an ID, a name and a demand set.
                    ' Reads made with no Scenario headings have no demand set, so they are written
                    ' to whichever set is current. The ID text goes through CInt and is used as
                    ' the set's index.
                    If eachReportRead._analysisSetId IsNot Nothing AndAlso eachReportRead._analysisSetName IsNot Nothing AndAlso eachReportRead.UsedDemandSet IsNot Nothing Then
                        Dim selectedAnalysisSet As IFrameworkAnalysisSet
                        selectedAnalysisSet = transytFile.AnalysisSetManager.GetDataSetByIndex(CInt(eachReportRead._analysisSetId))
                        transytFile.AnalysisSetManager.SelectAnalysisSet(selectedAnalysisSet, False, False)
                    End If

                    Dim stageData As List(Of List(Of String))

                    ' Stage & Interstage Timings rows are regrouped into one row per stage stream.
                    ' Column 0, filled down by getControllerStreamStageData, is the group key, and
                    ' columns 1 and 3 are joined with commas. Rows whose column 1 contains "-" are
                    ' left out. For example, rows ("SS1","1",_,"10"), ("SS1","1-2",_,"14") and
                    ' ("SS1","2",_,"30") give ("SS1","1,2","10,30").
                    If templateTypeAnalysisSets = ReportSection.StageInterstageTimings Then

                        stageData = getControllerStreamStageData(eachReportRead._table.Elements)

                        ' An empty table gives Nothing. The saved set is restored before skipping,
                        ' so the skip doesn't leave another analysis set selected.
                        If stageData Is Nothing Then
                            transytFile.AnalysisSetManager.SelectAnalysisSet(oldAnalysisSet, False, False)
                            Continue For
                        End If

                        Dim updatedStageData As New List(Of List(Of String))
                        ' Seeds the first group with the first row's header and two empty
                        ' accumulators.
                        Dim previousTopText As String = stageData.First().First()
                        updatedStageData.Add(New List(Of String) From {previousTopText, "", ""})

                        For Each currentStageData In stageData

                            Dim stageID As String = currentStageData(0)

                            If stageID <> previousTopText Then
                                ' Trims the trailing comma from the finished group's two lists
                                ' before the next group starts.
                                updatedStageData.Last()(1) = updatedStageData.Last()(1).Remove(updatedStageData.Last()(1).Count - 1)
                                updatedStageData.Last()(2) = updatedStageData.Last()(2).Remove(updatedStageData.Last()(2).Count - 1)
                                previousTopText = stageID
                                updatedStageData.Add(New List(Of String) From {previousTopText, "", ""})
                            End If

                            Dim controllerStreamsText As String = currentStageData(1)

                            If controllerStreamsText.Contains("-") = False Then
                                updatedStageData.Last()(1) &= controllerStreamsText & ","
                                Dim footerTexts As String = currentStageData(3)
                                updatedStageData.Last()(2) &= footerTexts & ","
                            End If
                        Next

                        ' The last group is closed only here, after the loop.
                        updatedStageData.Last()(1) = updatedStageData.Last()(1).Remove(updatedStageData.Last()(1).Count - 1)
                        updatedStageData.Last()(2) = updatedStageData.Last()(2).Remove(updatedStageData.Last()(2).Count - 1)

                        ' processStageSequence finds the controller stream from the digits of
                        ' column 0 and stores the joined stage IDs and stage ends.
                        For stageIndex As Integer = 0 To updatedStageData.Count - 1
                            processStageSequence(updatedStageData(stageIndex))
                        Next

                    End If

                    ' Row 0 is the header. Only saturation flows and cycle times have a per-row
                    ' case here; stage data was handled above.
                    For rowIndex As Integer = 1 To eachReportRead._table.Elements.Count - 1

                        Dim currentRowData As List(Of String) = getTableRowContent(eachReportRead._table.Elements, rowIndex)

                        Select Case templateTypeAnalysisSets

                            Case ReportSection.LaneSaturationFlows
                                processLaneSaturationFlows(currentRowData)

                            Case ReportSection.CycleTimes
                                processCycleTimeOrMultipleCycling(currentRowData)

                        End Select

                    Next

                    ' The check and refresh run after each read, while that read's analysis set is
                    ' still selected.
                    DataModelUtilities.UtilDataModelValidation.CheckMinMax(transytFile, False)

                    transytFile.RaiseRefresh(True, Nothing)

                    transytFile.AnalysisSetManager.SelectAnalysisSet(oldAnalysisSet, False, False)
                Next
            Next

        End Sub

        ''' <summary>
        ''' Used to add/remove demand sets before importing from LinSig.
        ''' </summary>
        ''' <param name="linSigReportReads">Parsed report sub tables</param>
        Private Sub processAddRemoveDemandSets(ByVal linSigReportReads As List(Of SectionImportRow))

            'we need to add a demand set if there are more in the lin sig file than there are in the TRANSYT file.
            If linSigReportReads.Count > 1 AndAlso linSigReportReads.Count = transytFile.TransytData.DemandSets.DemandSets.Count Then

                'so we don't need to add any more demand sets.
                Return
            End If

            ' Makes Count − 1 copies of the current demand set. Each copy is added, CopySetData is
            ' called from the current set to the copy, and the copy then becomes current, so the
            ' next copy is taken from it. For example, three FG tables against one existing set
            ' add two copies.
            If linSigReportReads.Count > 1 Then

                Dim demandSetSchema = transytFile.DemandSetManager.CurrentDataSet.Schema

                For setIndex As Integer = 0 To linSigReportReads.Count - 2
                    Dim previousDemandSet As IFrameworkDemandSet = DataModelUtilities.UtilDataModelModification.CopyNode(Of IFrameworkDemandSet)(transytFile.DemandSetManager.CurrentDataSet)
                    DataModelUtilities.UtilDataModelGenericModification.AddNode(transytFile, previousDemandSet, False, True, False, False, Nothing)
                    transytFile.DemandSetManager.CopySetData(transytFile.DemandSetManager.CurrentDataSet, previousDemandSet)
                    transytFile.DemandSetManager.SelectDemandSet(previousDemandSet, False, False)
                Next

            End If

            ' Renames sets in order, giving manager index i the ID and name of read i − 1, so the
            ' reads must follow the order of the sets. With a single read, only set 1 is renamed.
            For reportReadIndex As Integer = 1 To linSigReportReads.Count

                Dim currentDemandSet As IFrameworkDemandSet = transytFile.DemandSetManager.GetDataSetByIndex(reportReadIndex)
                Dim currentLinSigReportRead As SectionImportRow = linSigReportReads(reportReadIndex - 1)

                currentDemandSet.ID.Value = currentLinSigReportRead._demandSetId
                currentDemandSet.ScenarioName.Value = currentLinSigReportRead._demandSetName

            Next

        End Sub

        ''' <summary>
        ''' Used to add/remove any additional sets before importing from LinSig.
        ''' </summary>
        ''' <param name="linSigReportReads">Parsed report sub tables</param>
        Private Sub processAddRemoveAnalysisSets(ByVal linSigReportReads As List(Of SectionImportRow))

            'we need to add a analysis set if there are more in the lin sig file than there are in the TRANSYT file.
            If linSigReportReads.Count > 1 AndAlso
                                linSigReportReads.Count = transytFile.TransytData.AnalysisSets.AnalysisSets.Count Then

                'so we don't need to add any more analysis sets.
                Return
            End If

            ' Same copy scheme as for demand sets: Count − 1 copies of the current analysis set,
            ' each made current once it has been added and filled.
            If linSigReportReads.Count > 1 Then
                Dim analysisSetSchema = transytFile.AnalysisSetManager.CurrentDataSet.Schema

                For setIndex As Integer = 0 To linSigReportReads.Count - 2

                    Dim previousAnalysisSet As IFrameworkAnalysisSet = DataModelUtilities.UtilDataModelModification.CopyNode(Of IFrameworkAnalysisSet)(transytFile.AnalysisSetManager.CurrentDataSet)

                    DataModelUtilities.UtilDataModelGenericModification.AddNode(transytFile, previousAnalysisSet, False, True, False, False, Nothing)

                    transytFile.AnalysisSetManager.CopySetData(transytFile.AnalysisSetManager.CurrentDataSet, previousAnalysisSet)
                    transytFile.AnalysisSetManager.SelectAnalysisSet(previousAnalysisSet, False, False)

                    transytFile.RaiseRefresh(True, Nothing)

                Next

            End If


            ' Each set is also pinned to the demand set named in its Scenario heading, when one is named.
            For reportReadIndex As Integer = 1 To linSigReportReads.Count

                ' Same pairing as for demand sets: manager index i takes read i − 1's scenario ID
                ' and name.
                Dim currentAnalysisSet As IFrameworkAnalysisSet = transytFile.AnalysisSetManager.GetDataSetByIndex(reportReadIndex)
                Dim currentLinSigReportRead As SectionImportRow = linSigReportReads(reportReadIndex - 1)

                currentAnalysisSet.ID.Value = currentLinSigReportRead._analysisSetId
                currentAnalysisSet.Name.Value = currentLinSigReportRead._analysisSetName
                If currentLinSigReportRead.UsedDemandSet IsNot Nothing Then
                    currentAnalysisSet.UseSpecificDemandSet.Value = True
                    currentAnalysisSet.DemandSet.Value = currentLinSigReportRead.UsedDemandSet
                End If

            Next

        End Sub

        ''' <summary>
        ''' Gathers the table or tables that follow one section heading into a single RtfTable, tags
        ''' it with the controller stream, flow group or scenario enclosing it, and stores it
        ''' through addTableRead. resultTable is the heading paragraph that ImportFile found.
        ''' </summary>
        Private Sub parseEachTable(
                ByVal eachParsedElement As RtfDocument, ByVal controllerStreamsKeys As Dictionary(Of Integer, String), ByVal flowGroupKeys As Dictionary(Of Integer, String), ByVal analysisSetsKeys As Dictionary(Of Integer, String), ByVal linSigTables As Dictionary(Of ReportSection, List(Of SectionImportRow)),
                ByVal keyvaluepairSingleSearchTerm As KeyValuePair(Of String, ReportSection), ByVal resultTable As RtfElement
            )

            Dim startDocumentIndex As Integer = eachParsedElement.Elements.IndexOf(resultTable)
            Dim jumpPastRedundantRows As Integer
            ' How far ahead to look for a continuation table. A further table belongs to this
            ' section only if it sits exactly this many elements after the current one: three for
            ' Give-Way Lane Input Data and two otherwise.
            If keyvaluepairSingleSearchTerm.Value = ReportSection.GiveWayLaneInputData Then
                jumpPastRedundantRows = 3
            Else
                jumpPastRedundantRows = 2
            End If

            Dim documentEndFound As Boolean = False

            Dim currentDocumentIndex As Integer = startDocumentIndex

            Dim currentTable As New ElementList(Of RtfElement)

            Dim setInUseCurrent As String = Nothing
            Dim flowGroupKey As Tuple(Of String, String) = Nothing
            Dim analysisSetKey As Tuple(Of String, String, String) = Nothing

            ' Collects the first table after the heading, before the next section heading, and those
            ' following it into one list, so a section split
            ' across several RTF tables is merged. Collection stops after a table when the element
            ' jumpPastRedundantRows positions later is not a table or lies past the end. The
            ' controller, flow-group and scenario keys are recomputed for each table, so the last
            ' table collected decides them.
            While documentEndFound = False AndAlso currentDocumentIndex < eachParsedElement.Elements.Count

                ' Stops early only if another section heading turns up before any table has been
                ' collected.
                If currentTable.Count = 0 AndAlso currentDocumentIndex > startDocumentIndex AndAlso TypeOf eachParsedElement.Elements(currentDocumentIndex) Is RtfParagraph AndAlso templateObjectsDict.Keys.Any(Function(k) eachParsedElement.Elements(currentDocumentIndex).InnerText.StartsWith(k)) Then
                    documentEndFound = True
                ElseIf TypeOf eachParsedElement.Elements(currentDocumentIndex) Is RtfTable Then

                    Dim lastDocumentIndex As Integer = eachParsedElement.Elements.Count - 1

                    If currentDocumentIndex + jumpPastRedundantRows > lastDocumentIndex OrElse Not TypeOf eachParsedElement.Elements(currentDocumentIndex + jumpPastRedundantRows) Is RtfTable Then
                        documentEndFound = True
                    End If

                    ' The tags are recomputed from each table's own position.
                    setInUseCurrent = getMapPoint(controllerStreamsKeys, currentDocumentIndex)
                    flowGroupKey = getFlowGroupKey(flowGroupKeys, currentDocumentIndex)
                    analysisSetKey = getAnalysisSetKey(analysisSetsKeys, currentDocumentIndex)

                    Dim tableToExamine As RtfTable = CType(eachParsedElement.Elements(currentDocumentIndex), RtfTable)
                    currentTable.AddRange(tableToExamine.Elements)

                End If

                currentDocumentIndex += 1

            End While

            If currentTable.Count > 0 Then

                Dim combinedTable As New RtfTable() With {.Elements = currentTable}

                ' Controller-stream sections. The controller is the map point minus its last
                ' character, so "21" (from heading "C2") gives "2" and "11" gives "1".
                If analysisSetSingleTables.Contains(keyvaluepairSingleSearchTerm.Value) Then

                    Dim controller As String = setInUseCurrent.Remove(setInUseCurrent.Count - 1)

                    Select Case keyvaluepairSingleSearchTerm.Value

                        Case ReportSection.PhaseInputData
                            ' Column 2 may be dropped by getControllerNameSplit. The same table is
                            ' then queued once for each existing controller stream whose ID starts
                            ' with the controller text, so every stream of that controller gets
                            ' the phases. Those streams exist once Controller Summary has been
                            ' parsed.
                            Dim analysisSetSplit As RtfTable = getControllerNameSplit(combinedTable)
                            For Each eachControllerStream In transytFile.TransytData.Network.ControllerStreams.ControllerStreams
                                If eachControllerStream.UniqueID.Value.StartsWith(controller) Then

                                    Dim read As New SectionImportRow(analysisSetSplit, eachControllerStream.UniqueID.Value)
                                    addTableRead(linSigTables, keyvaluepairSingleSearchTerm, read)
                                End If
                            Next

                        Case ReportSection.PhasesInStage
                            ' Phases in Stage can hold several stream groups, and each group's
                            ' text is appended to the controller number; controller "2" with group
                            ' "1" gives stream ID "21".
                            Dim stageDataSplit As List(Of SectionImportRow) = getAnalysisSetSplit(combinedTable)

                            For Each eachGrouping In stageDataSplit
                                Dim newRead As New SectionImportRow(eachGrouping._table, controller & eachGrouping._controllerName)
                                addTableRead(linSigTables, keyvaluepairSingleSearchTerm, newRead)
                            Next

                        ' Intergreens are likewise queued once for every stream whose ID begins
                        ' with the controller text.
                        Case ReportSection.PhaseIntergreensMatrix

                            For Each eachControllerStream In transytFile.TransytData.Network.ControllerStreams.ControllerStreams
                                If eachControllerStream.UniqueID.Value.StartsWith(controller) Then

                                    Dim read As New SectionImportRow(combinedTable, eachControllerStream.UniqueID.Value)
                                    addTableRead(linSigTables, keyvaluepairSingleSearchTerm, read)
                                End If
                            Next

                        ' Phase Delays, Prohibited Stage Change and Overall Minimums use the full
                        ' map point as the stream ID.
                        Case Else
                            Dim read As New SectionImportRow(combinedTable, setInUseCurrent)
                            addTableRead(linSigTables, keyvaluepairSingleSearchTerm, read)

                    End Select
                Else
                    ' Flow-group tables carry the FG ID and name, scenario tables carry the
                    ' scenario ID, name and demand set, and every other section gets no context.
                    If demandSetTables.Contains(keyvaluepairSingleSearchTerm.Value) Then
                        Dim read As New SectionImportRow(combinedTable, Nothing, flowGroupKey.Item1, flowGroupKey.Item2, Nothing, Nothing, Nothing)
                        addTableRead(linSigTables, keyvaluepairSingleSearchTerm, read)
                    ElseIf controllerSingleTables.Contains(keyvaluepairSingleSearchTerm.Value) Then

                        Dim read As New SectionImportRow(combinedTable, Nothing, Nothing, Nothing, analysisSetKey.Item1, analysisSetKey.Item2, analysisSetKey.Item3)

                        addTableRead(linSigTables, keyvaluepairSingleSearchTerm, read)
                    Else
                        Dim read As New SectionImportRow(combinedTable)
                        addTableRead(linSigTables, keyvaluepairSingleSearchTerm, read)
                    End If
                End If

            Else ' table not found
                ' Reached only when a heading was found with no table under it; a heading that
                ' never appears never calls this method. These five sections are required, and a
                ' missing table in any other section is ignored.
                If (
                    (keyvaluepairSingleSearchTerm.Value = ReportSection.LaneInputData) Or
                    (keyvaluepairSingleSearchTerm.Value = ReportSection.TrafficRouteFlows) Or
                    (keyvaluepairSingleSearchTerm.Value = ReportSection.LaneConnectorInputData) Or
                    (keyvaluepairSingleSearchTerm.Value = ReportSection.PhaseData) Or
                    (keyvaluepairSingleSearchTerm.Value = ReportSection.TrafficFlowsDesired)
                ) Then
                    Throw New LinSigParserException("One of the tables necessary for the import is missing. Please ensure the correct LinSig report template was used.")
                End If
            End If

        End Sub

        ''' <summary>
        ''' When the header row has six cells, returns a new table with that header followed by
        ''' every data row cut down to cells 0, 1, 3, 4 and 5, which drops cell 2. The header row is
        ''' removed from sourceTable along the way. Any other width returns sourceTable unchanged.
        ''' processPhaseInputData reads cells by these reduced positions.
        ''' </summary>
        Private Function getControllerNameSplit(ByVal sourceTable As RtfTable) As RtfTable

            If sourceTable.Elements(0).Elements.Count <> 6 Then
                Return sourceTable
            End If

            Dim headerRow As RtfElement = sourceTable.Elements(0)
            sourceTable.Elements.RemoveAt(0)

            Dim writeTable As New RtfTable()

            writeTable.Elements.Add(headerRow)

            For Each eachRow In sourceTable.Elements

                Dim newRow As New ElementList(Of RtfElement) From {
                    eachRow.Elements(0),
                    eachRow.Elements(1),
                    eachRow.Elements(3),
                    eachRow.Elements(4),
                    eachRow.Elements(5)
                }

                Dim newTableRow As New RtfElement()

                newTableRow.Elements.AddRange(newRow)

                writeTable.Elements.Add(newTableRow)
            Next

            Return writeTable

        End Function

        ''' <summary>
        ''' With a three-cell header, cuts the table into runs of consecutive rows that share cell
        ''' 0. Each run becomes a read named by that text, holding the original header followed by
        ''' rows of cells 1 and 2. For example, cell-0 values 1, 1, 2 give read "1" with two rows
        ''' and read "2" with one. Any other width returns the whole table as one read named "1".
        ''' The header is removed from sourceTable here.
        ''' </summary>
        Private Function getAnalysisSetSplit(ByVal sourceTable As RtfTable) As List(Of SectionImportRow)

            If sourceTable.Elements(0).Elements.Count <> 3 Then
                Return New List(Of SectionImportRow) From {New SectionImportRow(sourceTable, "1")}
            End If

            Dim headerRow As RtfElement = sourceTable.Elements(0)
            sourceTable.Elements.RemoveAt(0)

            Dim analysisSetSplit As New List(Of SectionImportRow)

            ' Starting from the first data row's group means no empty run is emitted ahead of it.
            Dim currentAnalysisSet As String = sourceTable.Elements(0).Elements(0).InnerText

            Dim writeTable As New RtfTable()
            writeTable.Elements.Add(headerRow)

            For Each eachRow In sourceTable.Elements

                If eachRow.Elements(0).InnerText <> currentAnalysisSet Then
                    analysisSetSplit.Add(New SectionImportRow(writeTable, currentAnalysisSet))
                    currentAnalysisSet = eachRow.Elements(0).InnerText
                    writeTable = New RtfTable()
                    writeTable.Elements.Add(headerRow)
                End If

                Dim newRow As New ElementList(Of RtfElement) From {
                    eachRow.Elements(1),
                    eachRow.Elements(2)
                }

                Dim newTableRow As New RtfElement()

                newTableRow.Elements.AddRange(newRow)

                writeTable.Elements.Add(newTableRow)
            Next

            ' Emits the final run, which the loop never closes.
            analysisSetSplit.Add(New SectionImportRow(writeTable, currentAnalysisSet))

            Return analysisSetSplit

        End Function

        ''' <summary>
        ''' Finds the Scenario heading above currentDocumentIndex and returns its ID, name and
        ''' demand set. With only the Start and End keys there are no scenario headings, and the
        ''' defaults "1" and "Default Analysis Set" come back with no demand set.
        ''' </summary>
        Private Function getAnalysisSetKey(ByVal analysisSetsKeys As Dictionary(Of Integer, String), ByVal currentDocumentIndex As Integer) As Tuple(Of String, String, String)

            Dim analysisSetKey As String = Nothing
            Dim analysisSetName As String = Nothing
            Dim demandSetName As String = Nothing

            Dim matchFound As Integer
            If analysisSetsKeys.Count > 2 Then
                Dim matchFoundIndex As Integer
                ' Walks consecutive key pairs and stops on the pair where previous < index < next,
                ' leaving matchFound as the heading before the element. This relies on the keys
                ' having been added in ascending position order.
                For count = 0 To analysisSetsKeys.Keys.Count - 2
                    matchFound = analysisSetsKeys.Keys(count)
                    matchFoundIndex = analysisSetsKeys.Keys(count + 1)
                    If currentDocumentIndex < matchFoundIndex And currentDocumentIndex > matchFound Then
                        Exit For
                    End If
                Next
                Dim analysisSetHeading As String = analysisSetsKeys(matchFound)

                ' A position before the first scenario falls under "Start", which leaves all three
                ' values as Nothing.
                If analysisSetHeading.StartsWith("Scenario") Then
                    ' The heading is split on single quotes. The digits before the first quote are
                    ' the ID, the quoted text is the name, and "D" plus the first digits after the
                    ' closing quote names the demand set; Scenario 2 'PM Peak' uses 3 gives "2",
                    ' "PM Peak" and "D3".
                    Dim analysisSetHeadingSplit As String() = analysisSetHeading.Split("'"c)
                    analysisSetKey = Regex.Match(analysisSetHeadingSplit(0), "\d+").Value ' ID number only
                    analysisSetName = analysisSetHeadingSplit(1)
                    demandSetName = "D" & Regex.Match(analysisSetHeadingSplit(2), "\d+").Value
                End If
            Else
                analysisSetKey = "1"
                analysisSetName = "Default Analysis Set"
            End If
            Return New Tuple(Of String, String, String)(analysisSetKey, analysisSetName, demandSetName)

        End Function

        ''' <summary>
        ''' Same pair search as getAnalysisSetKey, over FG headings. The heading is split on ":":
        ''' the first part without "FG" is the ID and the last part is the name, including any
        ''' leading space, so "FG1: Morning" gives "1" and " Morning". With no FG headings, the
        ''' defaults are "1" and "Default Demand Set".
        ''' </summary>
        Private Function getFlowGroupKey(ByVal flowGroupKeys As Dictionary(Of Integer, String), ByVal currentDocumentIndex As Integer) As Tuple(Of String, String)

            Dim flowGroupKey As String = Nothing
            Dim flowGroupName As String = Nothing

            Dim matchFound As Integer
            If flowGroupKeys.Count > 2 Then
                Dim matchFoundIndex As Integer
                For count = 0 To flowGroupKeys.Keys.Count - 2
                    matchFound = flowGroupKeys.Keys(count)
                    matchFoundIndex = flowGroupKeys.Keys(count + 1)
                    If currentDocumentIndex < matchFoundIndex And currentDocumentIndex > matchFound Then
                        Exit For
                    End If
                Next
                Dim flowGroupHeading As String = flowGroupKeys(matchFound)

                If flowGroupHeading.StartsWith("FG") Then
                    Dim teHeadingSplit As String() = flowGroupHeading.Split(":"c)
                    flowGroupKey = teHeadingSplit.First().Replace("FG", "") ' ID number only
                    flowGroupName = teHeadingSplit.Last()
                End If
            Else
                flowGroupKey = "1"
                flowGroupName = "Default Demand Set"
            End If
            Return New Tuple(Of String, String)(flowGroupKey, flowGroupName)

        End Function

        ''' <summary>
        ''' Works out a controller-stream ID from the nearest controller heading above the element.
        ''' A "C" heading gives its number with "1" appended, so "C2" gives "21", and the Start
        ''' bracket gives "11". A Stage Stream heading gives the nearest earlier C number followed
        ''' by the stream's first digits: C3 followed by Stage Stream 2 gives "32", or "1" plus the
        ''' digits when no C heading comes before it. With no headings at all, the result is "11".
        ''' </summary>
        Private Function getMapPoint(ByVal controllerStreamTags As Dictionary(Of Integer, String), ByVal currentDocumentIndex As Integer) As String
            ' figure out which controller stream is currently in use
            Dim matchFound As Integer

            Dim setInUseCurrent As String = Nothing

            ' Also need to deal with the fact that one R/A can cover the entire model
            If controllerStreamTags.Count > 2 Then
                Dim setInUseCallback As Integer

                ' Same consecutive-pair search as the flow-group and scenario lookups.
                For count = 0 To controllerStreamTags.Keys.Count - 2
                    matchFound = controllerStreamTags.Keys(count)
                    setInUseCallback = controllerStreamTags.Keys(count + 1)

                    If currentDocumentIndex < setInUseCallback And currentDocumentIndex > matchFound Then
                        Exit For
                    End If
                Next

                Dim controllerStreamHeader As String = controllerStreamTags(matchFound)

                If controllerStreamHeader.StartsWith("C") Then
                    setInUseCurrent = controllerStreamHeader.Replace("C", "") & "1"
                End If

                If controllerStreamHeader = "Start" Then
                    setInUseCurrent = "11"
                End If

                If controllerStreamHeader.StartsWith("Stage Stream") Then

                    Dim stageID As String = Regex.Match(controllerStreamHeader, "\d+").Value

                    ' Scans the keys from the last one backwards, so the first C heading found
                    ' before the element is the nearest one.
                    For count = controllerStreamTags.Keys.Count - 1 To 0 Step -1

                        Dim keyIndex As Integer = controllerStreamTags.Keys(count)

                        Dim controllerStreamHeaderBackwards As String = controllerStreamTags(keyIndex)

                        If controllerStreamHeaderBackwards.StartsWith("C") AndAlso keyIndex < currentDocumentIndex Then
                            setInUseCurrent = controllerStreamHeaderBackwards.Replace("C", "")
                            Exit For
                        End If
                    Next

                    If setInUseCurrent Is Nothing Then setInUseCurrent = "1"

                    setInUseCurrent &= stageID

                End If
            Else
                setInUseCurrent = "11"
            End If

            Return setInUseCurrent
        End Function

        ''' <summary>
        ''' Runs the section's network-building handler on the read's table before storing the read,
        ''' so these handlers run during parsing and in section order. The read is appended to its
        ''' section's list, which is created on first use.
        ''' </summary>
        Private Sub addTableRead(ByVal linSigTables As Dictionary(Of ReportSection, List(Of SectionImportRow)), ByVal keyvaluepairSingleSearchTerm As KeyValuePair(Of String, ReportSection), ByVal read As SectionImportRow)

            trackRowValues(read._table.Elements, keyvaluepairSingleSearchTerm.Value)

            If linSigTables.Keys.Contains(keyvaluepairSingleSearchTerm.Value) Then
                linSigTables(keyvaluepairSingleSearchTerm.Value).Add(read)
            Else
                linSigTables.Add(keyvaluepairSingleSearchTerm.Value, New List(Of SectionImportRow) From {read})
            End If
        End Sub

        ''' <summary>
        ''' Handlers for sections that change network structure; sections not listed here are
        ''' applied only later, in ImportFile.
        ''' </summary>
        Private Sub trackRowValues(ByVal table As ElementList(Of RtfElement), ByVal section As ReportSection)
            Select Case section
                Case ReportSection.ControllerSummary
                    updateNetworkSignalControls(table)
                Case ReportSection.LaneInputData
                    setLaneInputData(table)
                Case ReportSection.LaneConnectorInputData
                    addLaneConnectorSources(table)
                Case ReportSection.TrafficFlowsDesired
                    setODValues(table)
                Case ReportSection.PhaseData
                    setPhaseDataControllerStreams(table)
                Case ReportSection.TrafficRouteFlows
                    updateODMatricies(table)
                Case ReportSection.TrafficLaneFlows
                    updateDetails(table)
            End Select

        End Sub

        ''' <summary>
        ''' Sets the file to contain flares if there are any.
        ''' </summary>
        ''' <param name="sourceTable">The table to process</param>
        Private Sub updateDetails(ByVal sourceTable As ElementList(Of RtfElement))
            ' Only the first Traffic Lane Flows table is checked. Any row whose first cell
            ' contains "short", matched case-sensitively, sets the flag.
            If flaresChecked = False Then
                For rowIndex As Integer = 1 To sourceTable.Count - 1
                    If getTableRowContent(sourceTable, rowIndex)(0).Contains("short") Then
                        fileContainsFlares_ = True
                    End If
                Next
                flaresChecked = True
            End If
        End Sub

        ''' <summary>
        ''' Assigns each traffic stream listed in a Phase Data row to that row's controller stream.
        ''' The ID joins column 0 without "C" and column 1 without "s", so "C1" and "s2" give "12",
        ''' which matches the IDs made by updateNetworkSignalControls. Only the first table is used.
        ''' </summary>
        Private Sub setPhaseDataControllerStreams(ByVal sourceTable As ElementList(Of RtfElement))
            If networkDoneWith = False Then

                For rowIndex As Integer = 1 To sourceTable.Count - 1
                    Dim currentLaneInputRow As List(Of String) = getTableRowContent(sourceTable, rowIndex)
                    Dim currentControllerStream As String = currentLaneInputRow(0).Replace("C", "") & currentLaneInputRow(1).Replace("s", "")
                    ' Column 7 is a comma-separated list of arm/stream pairs; colons are stripped
                    ' before matching.
                    Dim followingTrafficStreams As List(Of String) = currentLaneInputRow(7).Split(","c).ToList

                    Dim allTrafficStreams As ICollection(Of TrafficStream) = transytFile.TransytData.Network.GetAllTrafficStreams
                    Dim currentTrafficStream As TrafficStream = Nothing

                    For Each followingTrafficStream As String In followingTrafficStreams
                        Dim currentTrafficStreamModel As String = Regex.Match(followingTrafficStream.Replace(":", ""), strToIgnoreMovement).Value
                        ' Compares against every traffic stream's DisplayID without stopping
                        ' early, so the last match wins. An entry with no match changes nothing.
                        For Each eachTrafficStream In allTrafficStreams
                            If eachTrafficStream.DisplayID.ToString = currentTrafficStreamModel Then
                                currentTrafficStream = eachTrafficStream
                            End If
                        Next
                        If currentTrafficStream IsNot Nothing Then
                            currentTrafficStream.Signals.ControllerStream.Value = currentControllerStream
                        End If
                        ' Cleared so that an unmatched entry can't reuse the previous entry's
                        ' stream.
                        currentTrafficStream = Nothing
                    Next

                Next
                networkDoneWith = True
            End If
        End Sub

        ''' <summary>
        ''' Builds controller streams from a Controller Summary table, but only while none exist, so
        ''' later tables are ignored. Cell text is cleaned by getControllerStreamName and blank
        ''' first cells are filled from the row above before the IDs are formed.
        ''' </summary>
        Private Sub updateNetworkSignalControls(ByVal sourceTable As ElementList(Of RtfElement))

            If transytFile.TransytData.Network.ControllerStreams.ControllerStreams.Count = 0 Then

                Dim controllerHeadersAndUnderlying As New List(Of List(Of String))

                For rowIndex As Integer = 1 To sourceTable.Count - 1

                    Dim rowContent As New List(Of String)

                    For Each tableContent As RtfCell In sourceTable(rowIndex).Elements
                        rowContent.Add(getControllerStreamName(tableContent.InnerText))
                    Next

                    controllerHeadersAndUnderlying.Add(rowContent)

                Next

                ' A table with only a header row creates nothing.
                If controllerHeadersAndUnderlying.Count = 0 Then
                    Return
                End If

                Dim previousControllerHeader As String = controllerHeadersAndUnderlying.First.First

                ' Fill-down: a blank controller cell takes the controller named in the row above.
                For Each eachSet In controllerHeadersAndUnderlying
                    If String.IsNullOrWhiteSpace(eachSet.First) Then
                        eachSet(0) = previousControllerHeader
                    Else
                        previousControllerHeader = eachSet.First
                    End If
                Next

                For rowIndex As Integer = 0 To controllerHeadersAndUnderlying.Count - 1

                    Dim rowContent As List(Of String) = controllerHeadersAndUnderlying(rowIndex)

                    ' Key is the first run of digits of cell 0 followed by all digits of cell 3; e.g. "C1"
                    ' and "2" give "12".
                    Dim groupNameString As String = Regex.Match(rowContent(0), "\d+").Value
                    Dim groupingString As String = Regex.Match(rowContent(3), "\d+").Value

                    Dim controllerID As String = groupNameString & groupingString

                    ' A row that repeats an ID already created is skipped.
                    If (transytFile.TransytData.Network.GetControllerStream(controllerID) IsNot Nothing) Then
                        Continue For
                    End If

                    ' New streams have their phases, stages, delays and results emptied, so the
                    ' later handlers fill them from nothing.
                    Dim currentController As ControllerStream = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of ControllerStream)(transytFile, transytFile.TransytData.Network.ControllerStreams, True, True)
                    currentController.UniqueID.Value = controllerID
                    currentController.Phases.Phases.Clear()
                    currentController.StageLibrary.LibraryStages.Clear()
                    currentController.Delays.Delays.Clear()
                    currentController.Stages.Stages.Clear()
                    currentController.Resultss.Clear()

                Next

            End If

        End Sub

        ''' <summary>
        ''' From the first Traffic Route Flows table only, adds each row's start traffic stream to
        ''' the entries of the location named in column 1. It adds the end traffic stream to the
        ''' exits of the location named in column 3. Both locations are in the first OD matrix. A
        ''' stream that is already listed is not added again, and the CSV is written back only when
        ''' something is added.
        ''' </summary>
        Private Sub updateODMatricies(ByVal sourceTable As ElementList(Of RtfElement))

            If movementsDoneWith = True Then
                Return
            End If

            For rowIndex As Integer = 1 To sourceTable.Count - 1

                Dim currentLaneInputRow As List(Of String) = getTableRowContent(sourceTable, rowIndex)

                Dim startSize As String = currentLaneInputRow(1)
                Dim startTrafficStream As String = Regex.Match(currentLaneInputRow(2).Replace(":", ""), strToIgnoreMovement).Value

                ' The location is looked up using the column text as its key.
                Dim entrance As ODMatrixLocationsLocation = transytFile.TransytData.Network.ODMatrices.ODMatrixs.First().Locations.Locations(startSize)
                Dim entrancesTables As New List(Of String)
                entrancesTables.AddRange(entrance.Entries.ValueCsv)
                If entrancesTables.Contains(startTrafficStream) = False Then
                    entrancesTables.Add(startTrafficStream)
                    entrance.Entries.ValueCsv = entrancesTables
                End If

                Dim endSize As String = currentLaneInputRow(3)
                Dim endTrafficStream As String = Regex.Match(currentLaneInputRow(4).Replace(":", ""), strToIgnoreMovement).Value

                Dim [exit] As ODMatrixLocationsLocation = transytFile.TransytData.Network.ODMatrices.ODMatrixs.First().Locations.Locations(endSize)
                Dim exitTables As New List(Of String)
                exitTables.AddRange([exit].Exits.ValueCsv)
                If exitTables.Contains(endTrafficStream) = False Then
                    exitTables.Add(endTrafficStream)
                    [exit].Exits.ValueCsv = exitTables
                End If

            Next

            movementsDoneWith = True

        End Sub

        ''' <summary>
        ''' Adds a traffic-stream source link for each connector row, from the stream in column 0 to
        ''' the stream in column 1; rows 0 and 1 are headers. A row whose destination has no
        ''' arm/stream pair is skipped, and an existing source with the same stream ID is not
        ''' duplicated. processLaneConnectorInputData later sets cruise times only on sources added
        ''' here.
        ''' </summary>
        Private Sub addLaneConnectorSources(ByVal sourceTable As ElementList(Of RtfElement))

            For rowIndex As Integer = 2 To sourceTable.Count - 1

                Dim rowContent As List(Of String) = getTableRowContent(sourceTable, rowIndex)
                Dim sourceText As String = rowContent(0)
                Dim destinationMatch As Match = Regex.Match(rowContent(1).Replace(":", ""), strToIgnoreMovement)

                If destinationMatch.Success Then
                    Dim linkID As String = destinationMatch.Value.Split("/"c).First
                    Dim streamID As String = destinationMatch.Value.Split("/"c).Last
                    Dim destination As TrafficStream = transytFile.TransytData.Network.Arms.Arms(linkID).TrafficStreams.TrafficStreams(streamID)
                    Dim sourceStreamID As String = Regex.Match(sourceText.Replace(":", ""), strToIgnoreMovement).Value

                    Dim sourceExists As Boolean = False

                    For Each eachSource In destination.Sources.Sources
                        If eachSource.SourceTrafficStream.Value = sourceStreamID Then
                            sourceExists = True
                        End If
                    Next

                    If Not sourceExists Then
                        Dim newSource As TrafficStreamSourcesSource = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TrafficStreamSourcesSource)(destination.Sources)
                        newSource.SourceType.Value = SourceTypeNode.SourceKind.TrafficStream
                        newSource.SourceLink.Value = ""
                        newSource.SourceTrafficStream.Value = sourceStreamID
                        DataModelUtilities.UtilDataModelModification.AttachNode(Of TrafficStreamSourcesSource)(transytFile, newSource, True, True, False, True)
                    End If
                End If

            Next

        End Sub

        ''' <summary>
        ''' Returns the inner text of each cell in the row, in order; every element of the row is
        ''' read as an RtfCell.
        ''' </summary>
        Private Function getTableRowContent(ByVal table As ElementList(Of RtfElement), ByVal rowIndex As Integer) As List(Of String)

            Dim rowContent As New List(Of String)

            For Each tableContent As RtfCell In table(rowIndex).Elements
                rowContent.Add(tableContent.InnerText)
            Next

            Return rowContent

        End Function

        ''' <summary>
        ''' Applies one read's rows under the demand set the read names and restores the previous
        ''' demand set at the end. The ByRef counters give each read its own running position in
        ''' flat matrices, starting from 0.
        ''' </summary>
        Private Sub processAnalysisSetReportRead(ByVal eachReportRead As SectionImportRow, ByVal templateTypeAnalysisSets As ReportSection)

            Dim intergreenIndex As Integer
            Dim flowIndex As Integer
            Dim prohibitedIndex As Integer

            Dim oldDemandSet As IFrameworkDemandSet = transytFile.DemandSetManager.CurrentDataSet

            ' Only flow-group reads carry both an ID and a name, so only they switch demand set,
            ' looked up by ID through FindDemandSet.
            If eachReportRead._demandSetId IsNot Nothing AndAlso eachReportRead._demandSetName IsNot Nothing Then
                Dim selectedDemandSet As IFrameworkDemandSet = transytFile.DemandSetManager.FindDemandSet(eachReportRead._demandSetId, False)
                transytFile.DemandSetManager.SelectDemandSet(selectedDemandSet, False, False)
            End If

            Select Case templateTypeAnalysisSets

                Case ReportSection.GiveWayLaneInputData
                    ' getGiveWayData itself sets the give-way flags and movement flows and removes
                    ' existing conflicts; processGiveWayData then adds new conflicts row by row.
                    Dim giveWayData As List(Of List(Of String)) = getGiveWayData(eachReportRead._table.Elements)
                    If giveWayData Is Nothing Then
                        Return
                    End If
                    For rowIndex As Integer = 0 To giveWayData.Count - 1
                        processGiveWayData(giveWayData(rowIndex))
                    Next
            End Select

            ' Every read sets the cruise mode to times, which matches the cruise times that
            ' processLaneConnectorInputData writes.
            transytFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value =
                CruiseModeSetting.CruiseMode.Times

            Dim startingControllerStream As ControllerStream = Nothing

            ' Controller-stream reads resolve their stream ID here; reads without one pass Nothing
            ' to the handlers.
            If eachReportRead._controllerName IsNot Nothing Then
                startingControllerStream = transytFile.TransytData.Network.GetControllerStream(eachReportRead._controllerName)
            End If

            For rowIndex As Integer = 1 To eachReportRead._table.Elements.Count - 1

                Dim currentRowData As List(Of String) = getTableRowContent(eachReportRead._table.Elements, rowIndex)

                Select Case templateTypeAnalysisSets

                    Case ReportSection.PhaseInputData
                        processPhaseInputData(startingControllerStream, currentRowData)

                    Case ReportSection.PhasesInStage
                        processPhasInStage(startingControllerStream, currentRowData)

                    Case ReportSection.PhaseIntergreensMatrix
                        ' Row 1 is skipped as well as row 0; each later row's cells continue the
                        ' flat intergreen index.
                        If rowIndex = 1 Then Continue For
                        processPhaseIntergeens(startingControllerStream, currentRowData, intergreenIndex)

                    Case ReportSection.PhaseDelays
                        processPhaseDelays(startingControllerStream, currentRowData)

                    Case ReportSection.ProhibitedStageChange
                        If rowIndex = 1 Then Continue For
                        processProhibitedStageChanges(startingControllerStream, currentRowData, prohibitedIndex)

                    Case ReportSection.OverallMinimums
                        processOverallMinimums(startingControllerStream, currentRowData)

                    Case ReportSection.LaneInputData
                        processLaneInputData(currentRowData)

                    Case ReportSection.LaneConnectorInputData
                        If rowIndex = 1 Then Continue For
                        processLaneConnectorInputData(currentRowData)

                    Case ReportSection.TrafficFlowsDesired
                        ' Both row 1 and the final row are skipped for desired flows.
                        If (rowIndex = 1 Or rowIndex = eachReportRead._table.Elements.Count - 1) Then Continue For
                        processTrafficFlows(currentRowData, flowIndex)

                    Case ReportSection.TrafficFlowGroups
                        processTrafficFlowGroups(currentRowData)

                End Select
            Next

            DataModelUtilities.UtilDataModelValidation.CheckMinMax(transytFile, False)

            transytFile.RaiseRefresh(True, Nothing)

            transytFile.DemandSetManager.SelectDemandSet(oldDemandSet, False, False)
        End Sub

        ''' <summary>
        ''' Cleans each data row's cells, fills blank first cells down from the row above, and
        ''' returns Nothing when there are no data rows.
        ''' </summary>
        Private Function getControllerStreamStageData(ByVal sourceTable As ElementList(Of RtfElement)) As List(Of List(Of String))

            Dim stageStreamData As New List(Of List(Of String))

            For rowIndex As Integer = 1 To sourceTable.Count - 1

                Dim rowContent As New List(Of String)

                For Each tableContent As RtfCell In sourceTable(rowIndex).Elements
                    rowContent.Add(getControllerStreamName(tableContent.InnerText))
                Next

                stageStreamData.Add(rowContent)

            Next

            If stageStreamData.Count = 0 Then
                Return Nothing
            End If

            Dim previousControllerHeader As String = stageStreamData.First.First

            For Each eachSet In stageStreamData
                If String.IsNullOrWhiteSpace(eachSet.First) Then
                    eachSet(0) = previousControllerHeader
                Else
                    previousControllerHeader = eachSet.First
                End If
            Next

            Return stageStreamData

        End Function

        ''' <summary>
        ''' Reads the give-way rows from row 2 on. Blank cell 0 is filled down, and cells 1 to 3 are
        ''' filled down together whenever cell 1 is blank. For each row that names an arm/stream
        ''' pair, the stream is marked give-way with movement-type opposed traffic and the first
        ''' conflict of each movement is removed. Movements whose destination appears in cell 1 get
        ''' maximum flow from cell 2 and maximum congested capacity from cell 3, both per hour. The
        ''' filled rows are returned for processGiveWayData.
        ''' </summary>
        Private Function getGiveWayData(ByVal sourceTable As ElementList(Of RtfElement)) As List(Of List(Of String))

            Dim giveWays As New List(Of List(Of String))

            For rowIndex As Integer = 2 To sourceTable.Count - 1

                Dim rowContent As New List(Of String)

                For Each tableContent As RtfCell In sourceTable(rowIndex).Elements
                    rowContent.Add(getControllerStreamName(tableContent.InnerText))
                Next

                giveWays.Add(rowContent)

            Next

            If giveWays.Count = 0 Then
                Return Nothing
            End If

            Dim previousGiveWay As String = giveWays.First.First

            For Each eachGiveWay As List(Of String) In giveWays
                If String.IsNullOrWhiteSpace(eachGiveWay.First) Then
                    eachGiveWay(0) = previousGiveWay
                Else
                    previousGiveWay = eachGiveWay.First
                End If
            Next

            Dim previousGiveWayControllerStream As String = giveWays(0)(1)
            Dim previousGiveWayPhase As String = giveWays(0)(2)
            Dim previousinit As String = giveWays(0)(3)

            For Each eachGiveWay As List(Of String) In giveWays
                If String.IsNullOrWhiteSpace(eachGiveWay(1)) Then
                    eachGiveWay(1) = previousGiveWayControllerStream
                    eachGiveWay(2) = previousGiveWayPhase
                    eachGiveWay(3) = previousinit
                Else
                    previousGiveWayControllerStream = eachGiveWay(1)
                    previousGiveWayPhase = eachGiveWay(2)
                    previousinit = eachGiveWay(3)
                End If
            Next

            For Each eachGiveWay As List(Of String) In giveWays
                Dim giveWayPointer As Match = Regex.Match(eachGiveWay.Item(0).Replace(":", ""), strToIgnoreMovement)
                If (giveWayPointer.Success = True) Then
                    Dim firstId As String = giveWayPointer.Value.Split("/"c).First()
                    Dim secondID As String = giveWayPointer.Value.Split("/"c).Last()
                    Dim trafficStreamGiveWay As TrafficStream = transytFile.TransytData.Network.Arms.Arms(firstId).GetTrafficStream(secondID)
                    ' Values are set as text through ParseAndSet on the item editors.
                    Dim giveWayEditor As DataItemEditor = DataItemEditorFactory.Create(transytFile, trafficStreamGiveWay.IsGiveWay)
                    giveWayEditor.ParseAndSet(True.ToString(), True, False, False, DataItemEditor.ChangeLogMode.Silent, True)
                    Dim opposedTrafficEditor As DataItemEditor = DataItemEditorFactory.Create(transytFile, trafficStreamGiveWay.GiveWayData.OpposedTraffic)
                    opposedTrafficEditor.ParseAndSet(MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement.ToString(), True, False, False, DataItemEditor.ChangeLogMode.Silent, True)

                    For Each eachMovement In trafficStreamGiveWay.GiveWayData.Movements
                        ' One conflict per movement is removed each time the stream's row is
                        ' processed, and this runs before processGiveWayData adds the new
                        ' conflicts.
                        If eachMovement.Conflicts.Count > 0 Then
                            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(transytFile, eachMovement.Conflicts.First(), False)
                        End If
                        If eachGiveWay.Item(1).Contains(eachMovement.DestinationTrafficStream.Value) Then
                            eachMovement.MaxFlowAtGiveWay.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(CDbl(eachGiveWay.Item(2)), Cpdm.Units.Kind.Hours)
                            eachMovement.MaxCongestedCapacity.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(CDbl(eachGiveWay.Item(3)), Cpdm.Units.Kind.Hours)
                        End If
                    Next
                End If
            Next

            Return giveWays

        End Function

        ''' <summary>
        ''' Adds conflicts to those movements of the row's give-way stream whose destination appears
        ''' in cell 1. If cell 6 contains "All", one conflict is controlled by the traffic stream in
        ''' cell 4. Otherwise there is one conflict for each arm/stream pair in cell 6, from the
        ''' cell 4 stream to that pair. Every conflict takes its slope from cell 5.
        ''' </summary>
        Private Sub processGiveWayData(ByVal rowGiveWayContent As List(Of String))

            Dim trafficStreamTags As Match = Regex.Match(rowGiveWayContent(0).Replace(":", ""), strToIgnoreMovement)

            If trafficStreamTags.Success Then
                Dim linkID As String = trafficStreamTags.Value.Split("/"c).First
                Dim streamID As String = trafficStreamTags.Value.Split("/"c).Last
                Dim giveWayStream As TrafficStream = transytFile.TransytData.Network.Arms.Arms(linkID).GetTrafficStream(streamID)

                For Each eachMovement In giveWayStream.GiveWayData.Movements
                    If rowGiveWayContent(1).Contains(eachMovement.DestinationTrafficStream.Value) Then
                        If rowGiveWayContent(6).Contains("All") Then
                            DataModelUtilities.UtilDataModelModification.CreateSingleNode(transytFile, Translator.Translate("Conflict"), eachMovement, eachMovement.Conflicts.Schema)
                            ' CreateSingleNode appends, so the new conflict is the last one in the
                            ' list.
                            Dim conflict As MovementConflict = eachMovement.Conflicts.Last
                            conflict.ControllingType.Value = ControllingTypeNode.ControllingKind.TrafficStream
                            conflict.ControllingTrafficStream.Value = rowGiveWayContent(4)
                            conflict.SlopeCoefficient.Value = CDbl(rowGiveWayContent(5))
                        Else
                            Dim controllingMovements As List(Of String) = Regex.Matches(rowGiveWayContent(6).Replace(":", ""), strToIgnoreMovement).Cast(Of Match)().Select(Function(m) m.Value).ToList()
                            For Each controllingMovement As String In controllingMovements
                                DataModelUtilities.UtilDataModelModification.CreateSingleNode(transytFile, Translator.Translate("Conflict"), eachMovement, eachMovement.Conflicts.Schema)
                                Dim conflict As MovementConflict = eachMovement.Conflicts.Last
                                conflict.ControllingType.Value = ControllingTypeNode.ControllingKind.TrafficStreamMovement
                                conflict.ControllingToTrafficStream.Value = controllingMovement
                                conflict.ControllingFromTrafficStream.Value = rowGiveWayContent(4)
                                conflict.SlopeCoefficient.Value = CDbl(rowGiveWayContent(5))
                            Next
                        End If
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Reads column 3 as minutes:seconds and stores the time segment length in seconds, so
        ''' "15:00" gives 900 and "1:30" gives 90. Every row overwrites the same network setting.
        ''' </summary>
        Private Sub processTrafficFlowGroups(ByVal rowData As List(Of String))

            Dim timings As NetworkTimings =
                transytFile.TransytData.Network.NetworkOptions.NetworkTimings

            Dim minutes As Integer = CInt(rowData(3).Split(":"c).First)
            Dim seconds As Integer = CInt(rowData(3).Split(":"c).Last)

            timings.TimeSegmentLength.Value = minutes * 60 + seconds

        End Sub

        ''' <summary>
        ''' Cell n, counting from 1, is the minimum for library stage "n", so a row whose cells 1
        ''' and 2 hold 7 and 5 sets stage 1 to 7 and stage 2 to 5. Later rows overwrite earlier
        ''' ones.
        ''' </summary>
        Private Sub processOverallMinimums(ByVal controller As ControllerStream, ByVal rowData As List(Of String))

            For rowIndex As Integer = 1 To rowData.Count - 1
                controller.getLibraryStageObjByID(CStr(rowIndex)).UserStageMinimum.Value = CInt(rowData(rowIndex))
            Next

        End Sub

        ''' <summary>
        ''' Writes the second-to-last cell as a per-hour saturation flow on the arm/stream in column
        ''' 0. It does so only when that stream has restricted flow, which processLaneInputData sets
        ''' from the source column. ActivateIndependence is called on the item first, while the
        ''' analysis set chosen in ImportFile is current.
        ''' </summary>
        Private Sub processLaneSaturationFlows(ByVal rowData As List(Of String))

            Dim trafficStreamTags As Match = Regex.Match(rowData(0).Replace(":", ""), strToIgnoreMovement)
            If trafficStreamTags.Success = True Then
                Dim trafficStreamFromID As String = trafficStreamTags.Value.Split("/"c).First
                Dim trafficStreamToID As String = trafficStreamTags.Value.Split("/"c).Last
                Dim trafficStreamToChange As TrafficStream = transytFile.TransytData.Network.Arms.Arms(trafficStreamFromID).GetTrafficStream(trafficStreamToID)
                If trafficStreamToChange.HasRestrictedFlow.IsTrue Then
                    transytFile.AnalysisSetManager.ActivateIndependence(trafficStreamToChange.SaturationFlow)
                    trafficStreamToChange.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(CInt(rowData(rowData.Count - 2)), Cpdm.Units.Kind.Hours)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Drops the first two cells and walks the rest, flattening the matrix in row order. Every
        ''' cell advances currentIndex, and a cell containing X in either case bans the interstage
        ''' at that position. With three stage columns, the first data row covers positions 0 to 2
        ''' and the next covers 3 to 5.
        ''' </summary>
        Private Sub processProhibitedStageChanges(ByVal controller As ControllerStream, ByVal rowData As List(Of String), ByRef currentIndex As Integer)

            rowData.RemoveRange(0, 2)

            For Each couldBeBanned As String In rowData
                If couldBeBanned.ToUpper.Contains("X") Then
                    controller.InterstageMatrix.ISelements.Item(currentIndex).Banned.Value = True
                End If
                currentIndex += 1
            Next

        End Sub

        ''' <summary>
        ''' Removes "Text:" and all line-break characters from the cell text.
        ''' </summary>
        Private Function getControllerStreamName(ByVal uncleanedString As String) As String
            Return uncleanedString.Replace("Text:", "").Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "")
        End Function

        ''' <summary>
        ''' Sets the cruise time from column 3 on the destination stream's source entry keyed by the
        ''' source arm/stream pair. Rows lacking either pair, or whose source
        ''' addLaneConnectorSources did not register, are skipped.
        ''' </summary>
        Private Sub processLaneConnectorInputData(ByVal rowData As List(Of String))

            Dim sourceMatch As Match = Regex.Match(rowData(0).Replace(":", ""), strToIgnoreMovement)
            If sourceMatch.Success Then
                Dim destinationMatch As Match = Regex.Match(rowData(1).Replace(":", ""), strToIgnoreMovement)
                If destinationMatch.Success Then
                    Dim linkID As String = destinationMatch.Value.Split("/"c).First
                    Dim streamID As String = destinationMatch.Value.Split("/"c).Last
                    Dim destination As TrafficStream = transytFile.TransytData.Network.Arms.Arms(linkID).GetTrafficStream(streamID)
                    If destination.Sources(sourceMatch.Value) IsNot Nothing Then
                        destination.Sources(sourceMatch.Value).NormalCruiseTime.Value = CInt(rowData(3))
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Applies one Lane Input Data row to the arm/stream in column 0; a row with no pair is
        ''' skipped.
        ''' </summary>
        Private Sub processLaneInputData(ByVal rowData As List(Of String))

            Dim trafficStreamTags As Match = Regex.Match(rowData(0).Replace(":", ""), strToIgnoreMovement)
            If trafficStreamTags.Success Then
                Dim linkID As String = trafficStreamTags.Value.Split("/"c).First
                Dim streamID As String = trafficStreamTags.Value.Split("/"c).Last
                Dim laneStream As TrafficStream = transytFile.TransytData.Network.Arms.Arms(linkID).GetTrafficStream(streamID)

                ' One character means a single phase. Anything else turns on the second phase and
                ' takes the first and last space-separated words, so "A B" gives phases A and B.
                ' An empty cell also takes this second branch, and is then marked not signal
                ' controlled below.
                If rowData(2).Length = 1 Then
                    laneStream.Signals.Phase.Value = rowData(2)
                Else
                    laneStream.Signals.Phase2Enabled.Value = True
                    Dim firstPhase As String = rowData(2).Split(" "c).First
                    Dim secondPhase As String = rowData(2).Split(" "c).Last
                    laneStream.Signals.Phase.Value = firstPhase
                    laneStream.Signals.Phase2.Value = secondPhase
                End If

                If rowData(2) = "" Then
                    laneStream.IsSignalControlled.Value = False
                End If

                ' Column 5 is a length in PCUs. Blank means automatic length; otherwise it is
                ' multiplied by AppState.PcuLength and stored in metres, so 10 PCUs at a PCU
                ' length of 5 gives 50 m.
                If rowData(5) = "" Then
                    laneStream.AutoLength.Value = True
                Else
                    laneStream.AutoLength.Value = False
                    laneStream.Length.Value = New FrameworkModelUnits.UnitDistance(CInt(rowData(5)) * AppState.PcuLength, Cpdm.Units.Phase.Metre)
                End If

                ' "User" and "Geom" mean a restricted, directly entered saturation flow, and "Inf"
                ' means unrestricted. Any other text leaves those settings as they were.
                Select Case rowData(6)
                    Case "User", "Geom"
                        laneStream.HasRestrictedFlow.Value = True
                        laneStream.SaturationFlowSource.Value = SaturationFlowSourceSetting.SaturationFlowSource.DirectlyEntered
                    Case "Inf"
                        laneStream.HasRestrictedFlow.Value = False
                End Select
            End If

        End Sub

        ''' <summary>
        ''' Creates one phase delay per row unless a cell equals the "no Phase Delays" placeholder.
        ''' The keyword checks on column 3 are case-insensitive and independent of each other: they
        ''' set gaining or losing, and decide whether column 4 becomes the absolute or the relative
        ''' delay.
        ''' </summary>
        Private Sub processPhaseDelays(ByVal controller As ControllerStream, ByVal rowData As List(Of String))

            ' Transyt Phase delay
            If rowData.Contains("There are no Phase Delays defined") = False Then

                Dim delays As PhaseDelayCollection = controller.Delays

                Dim transytPhaseDelay As PhaseDelay =
                    DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of PhaseDelay)(transytFile, delays, True, False)

                transytPhaseDelay.FromStage.Value = rowData(0)
                transytPhaseDelay.ToStage.Value = rowData(1)
                transytPhaseDelay.Phase.Value = rowData(2)

                If rowData(3).ToUpper.Contains("GAINING") Then
                    transytPhaseDelay.Type.Value = LaneGainLoss.LaneGainLossValue.Gaining
                End If
                If rowData(3).ToUpper.Contains("LOSING") Then
                    transytPhaseDelay.Type.Value = LaneGainLoss.LaneGainLossValue.Losing
                End If
                If rowData(3).ToUpper.Contains("ABSOLUTE") Then
                    transytPhaseDelay.AbsoluteDelay.Value = CInt(rowData(4))
                End If
                If rowData(3).ToUpper.Contains("RELATIVE") Then
                    transytPhaseDelay.RelativeDelay.Value = CInt(rowData(4))
                End If

            End If
        End Sub

        ''' <summary>
        ''' Creates a phase with its ID from cell 0, its minimum greens from cells 3 and 4, and its
        ''' type from the cell 1 text, where unrecognised text gives NotSpecified. Both dummy labels
        ''' map to Dummy and both filter labels map to Filter. The cell positions are those after
        ''' getControllerNameSplit has run.
        ''' </summary>
        Private Sub processPhaseInputData(ByVal controller As ControllerStream, ByVal rowData As List(Of String))

            Dim phases As ControllerPhases = controller.Phases
            Dim transytSignalPhase As SignalPhase = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of SignalPhase)(transytFile, phases, True, False)

            transytSignalPhase.UniqueID.Value = rowData(0)
            transytSignalPhase.MinimumGreen.Value = CInt(rowData(3))
            transytSignalPhase.ControllerMinimumGreen.Value = CInt(rowData(4))
            Select Case rowData(1)
                Case "Ind. Arrow"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Indicativearrow
                Case "Filter with Closing Amber (Not UK)"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Filter
                Case "Pedestrian"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian
                Case "Dummy"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Dummy
                Case "Dummy R/A"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Dummy
                Case "Traffic"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Traffic
                Case "Cycle"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Cycle
                Case "Filter"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Filter
                Case "LRT"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.LRT
                Case "Bus"
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Bus
                Case Else
                    transytSignalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.NotSpecified
            End Select
        End Sub

        ''' <summary>
        ''' Drops the first two cells and writes the rest in row order into the flat intergreen list
        ''' at currentIndex, which carries on across rows; "-" is stored as -1.
        ''' </summary>
        Private Sub processPhaseIntergeens(ByVal controller As ControllerStream, ByVal rowContent As List(Of String), ByRef currentIndex As Integer)

            Dim interGreen As IgPhaseRecord = controller.IntergreenMatrix

            rowContent.RemoveRange(0, 2)

            For Each eachIG As String In rowContent

                interGreen.IGelements.Item(currentIndex).Value.Value =
                   If(eachIG = "-", -1, CInt(eachIG))

                currentIndex += 1

            Next
        End Sub

        ''' <summary>
        ''' Adds a library stage with its ID from cell 0 and its phases from cell 1, with spaces
        ''' turned into commas, so "A B C" gives "A,B,C".
        ''' </summary>
        Private Sub processPhasInStage(ByVal controller As ControllerStream, ByVal rowData As List(Of String))

            Dim stageLibrary As StageLibraryCollection = controller.StageLibrary

            Dim stage As LibraryStage =
                DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of LibraryStage)(transytFile, stageLibrary, True, False)

            stage.UniqueID.Value = rowData(0)
            stage.PhasesInStage.Value = rowData(1).Replace(" ", ",")

        End Sub

        ''' <summary>
        ''' The controller key is every digit of cell 0 joined together, so text whose digits are 1
        ''' and 2 gives "12". If the stream has exactly one stage sequence, that sequence is reused;
        ''' otherwise a new one is added. The comma lists of stage IDs and stage ends are then
        ''' stored on it.
        ''' </summary>
        Private Sub processStageSequence(ByVal rowData As List(Of String))

            Dim digits As New StringBuilder()

            For Each digitMatch As Object In Regex.Matches(rowData(0), "\d")
                digits.Append(digitMatch)
            Next

            Dim controllerKey As String = digits.ToString()

            Dim sequences As StageSequenceSet =
                transytFile.TransytData.Network.ControllerStreams.ControllerStreams(controllerKey).StageSequences

            Dim sequence As StageSequence
            If sequences.StageSequences.Count = 1 Then
                sequence = sequences.StageSequences.Last
            Else
                sequence = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of StageSequence)(transytFile, sequences, True, False)
            End If

            sequence.StageIDs.Value = rowData(1)
            sequence.StageEnds.Value = rowData(2)

        End Sub

        ''' <summary>
        ''' Sets the cycle time and if the model should perform multiple cycling.
        ''' </summary>
        ''' <param name="rowData">Relevant data.</param>
        Private Sub processCycleTimeOrMultipleCycling(ByVal rowData As List(Of String))

            ' The controller key is every digit of cell 0 joined, as in processStageSequence.
            Dim digits As New StringBuilder()

            For Each digitMatch As Object In Regex.Matches(rowData(0), "\d")
                digits.Append(digitMatch)
            Next

            Dim controllerKey As String = digits.ToString()

            Dim cycleTimes As ControllerStream =
                transytFile.TransytData.Network.ControllerStreams.ControllerStreams(controllerKey)

            ' ActivateIndependence is called on CycleTime before the manual value from cell 1 is
            ' written.
            transytFile.AnalysisSetManager.ActivateIndependence(cycleTimes.CycleTime)

            cycleTimes.CycleTimeSource.Value = CycleTimeSetting.CycleTimeSource.Manual

            cycleTimes.CycleTime.Value = CInt(rowData(1))

            Dim sequences As IUniqueIndexed(Of StageSequence) = cycleTimes.StageSequences.StageSequences

            ' Cell 2 equal to "Single" in any case gives single cycling to every stage sequence of
            ' the stream; any other text gives double.
            For Each eachStageSequence In sequences
                eachStageSequence.MultipleCycling.Value =
                    If(rowData(2).ToUpper = "SINGLE", CyclingMultiplicity.CyclingMultiplicityValue.Single,
                    CyclingMultiplicity.CyclingMultiplicityValue.Double)
            Next
        End Sub

        ''' <summary>
        ''' Sets the traffic flows for the considered movements.
        ''' </summary>
        ''' <param name="rowData">Relevant data.</param>
        ''' <param name="currentIndex">current interstream index.</param>
        Private Sub processTrafficFlows(ByVal rowData As List(Of String), ByRef currentIndex As Integer)

            ' Get rid of first two cell's worth of data, not applicable to moving on with importing the data.
            rowData.RemoveRange(0, 2)

            ' Remove last cell, empty, which does not apply.
            rowData.RemoveAt(rowData.Count - 1)

            ' The remaining cells go in order into the first OD matrix's flat flow list from
            ' currentIndex, which carries across rows. Each is stored as a whole per-hour value in
            ' the first normal flow of the current time segment, under the demand set selected by
            ' processAnalysisSetReportRead.
            Dim matrixFlows As ISchemaList(Of ODMatrixFlowMatrixFlowelement) =
                transytFile.TransytData.Network.ODMatrices.ODMatrixs.First().FlowMatrix.Flowelements

            For Each eachValue As String In rowData
                matrixFlows(currentIndex).FlowsAndResultss(transytFile.TimeSegmentManager.CurrentTimeSegment).NormalFlowss.First().NormalFlow.Value = New Cpdm.Units.FlowValue(CInt(eachValue), Cpdm.Units.Kind.Hours)

                currentIndex += 1
            Next
        End Sub

        ''' <summary>
        ''' Same controller and sequence lookup as processStageSequence, but stores cell 1 as the
        ''' stage IDs with hyphens turned into commas, so "1-2-3" gives "1,2,3".
        ''' </summary>
        Private Sub processStageSnapshot(ByVal rowData As List(Of String))

            Dim digits As New StringBuilder()

            For Each digitMatch As Object In Regex.Matches(rowData(0), "\d")
                digits.Append(digitMatch)
            Next

            Dim controllerKey As String = digits.ToString()

            Dim sequences As StageSequenceSet =
                transytFile.TransytData.Network.ControllerStreams.ControllerStreams(controllerKey).StageSequences

            Dim sequence As StageSequence
            If sequences.StageSequences.Count = 1 Then
                sequence = sequences.StageSequences.Last
            Else
                sequence = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of StageSequence)(transytFile, sequences, True, False)
            End If

            sequence.StageIDs.Value = rowData(1).Replace("-", ",")
        End Sub

    End Class

End Namespace
