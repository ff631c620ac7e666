' Builds the two built-in report layouts as LINQ to XML trees and hands them out as serialised
' text. Each tree has a Layout root holding a Name, a Default flag and a Fields element. Each
' Field pairs a Name with a Value string and may hold further Field elements, so a report section
' and its sub-sections form a tree up to three levels deep. Every element name is created with
' XName.Get and an empty namespace, so the serialised text carries no xmlns declarations. Callers
' get the text and must parse it themselves.
Namespace App.Presentation
''' <summary>
''' Holds the two built-in report layouts as code rather than as files, so changing which sections a
''' built-in layout shows means editing these element trees. The class has no state; everything is
''' built inside the one shared function.
''' </summary>
Class LayoutCatalog
    ''' <summary>
    ''' Returns a new list on every call, with Detailed at index 0 and Concise at index 1. Each
    ''' entry is a standalone Layout element serialised to text, so callers receive strings to parse
    ''' rather than live XElement objects. Nothing is cached, and changes a caller makes to the list
    ''' or its strings do not affect later calls.
    ''' </summary>
    Public Shared Function BuildLayoutXml() As List(Of String)
        ' The list order decides which layout comes first. Detailed is added first, and it is also
        ' the only layout whose Default element reads true. If the order is swapped, any caller
        ' that relies on position will no longer see the default layout first.
        Dim list As New List(Of String)
        ' The Detailed tree switches nearly every section on. Under ReportOutput,
        ' NetworkQueueAndBlocking reads False, and the top-level ReportCustomGrids reads False.
        ' Values are plain strings rather than booleans, and their case varies:
        ' InputFuelConsumption here reads true while its neighbours read True. Any comparison of
        ' these values therefore depends on how the reader treats case. Sub-sections sit inside
        ' their parent Field. For example, ReportSignalsInput is nested in ReportSignals and holds
        ' seven Field children of its own. Moving a Field to another parent changes where it sits
        ' in the tree, even if its Name and Value stay the same.
        Dim detailedLayout = _
            New XElement(XName.Get("Layout", ""), _
                New XElement(XName.Get("Name", ""), _
                    "Detailed"), _
                New XElement(XName.Get("Default", ""), _
                    "true"), _
                New XElement(XName.Get("Fields", ""), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportSummaryResultsTable"), _
                        New XElement(XName.Get("Value", ""), _
                            "True")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportSummary"), _
                        New XElement(XName.Get("Value", ""), _
                            "True")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportNetCon"), _
                        New XElement(XName.Get("Value", ""), _
                            "True"), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportNetConViews"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportNetConDiagram"), _
                            New XElement(XName.Get("Value", ""), _
                                "True"))), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportInput"), _
                        New XElement(XName.Get("Value", ""), _
                            "True"), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkOptions"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "TrafficNodes"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "InputFuelConsumption"), _
                            New XElement(XName.Get("Value", ""), _
                                "true")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "PriorityObjects"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSBasicData"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSModellingData"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSFlowData"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSSourceData"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSGivewayData"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "QuickFlares"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LocalMatrices"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "WideAreaMatrices"), _
                            New XElement(XName.Get("Value", ""), _
                                "True"))), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportSignals"), _
                        New XElement(XName.Get("Value", ""), _
                            "True"), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "GroupByControllerStream"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportSignalsInput"), _
                            New XElement(XName.Get("Value", ""), _
                                "True"), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "ControllerStreamData"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "PhaseData"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "LibraryStageData"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "StageSequenceData"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "ClearanceTimes"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "IntergreenMatrix"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "BannedStageChangeMatrix"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True"))), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportSignalsOutput"), _
                            New XElement(XName.Get("Value", ""), _
                                "True"), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "TrafficStreamGreenTimes"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "ResultantOffSets"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "ResultantPenalties"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True"))), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportSignalsDiagrams"), _
                            New XElement(XName.Get("Value", ""), _
                                "True"), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "PhaseTimingsDiagram"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "StageSequenceDiagram"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")))), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportOutput"), _
                        New XElement(XName.Get("Value", ""), _
                            "True"), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "OutputFuelConsumption"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSResultSummary"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSFlowsAndSignals"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSStopsAndDelay"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSQueuesAndBlocking"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSJourneyTimes"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSFlare"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ShowPedestrianCrossingResults"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "IndividualAdvanced"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "IncludeNonCollectionItems"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkResultSummary"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkFlowsAndSignals"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkStopsAndDelay"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkQueueAndBlocking"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkFuelConsumption"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkJourneyTimes"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "PointToPointJourneyTimes"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "FinalPredictionTable"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "Collections"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "CFPGraphs"), _
                            New XElement(XName.Get("Value", ""), _
                                "True"))), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportCustomGrids"), _
                        New XElement(XName.Get("Value", ""), _
                            "False")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "UseMetaFiles"), _
                        New XElement(XName.Get("Value", ""), _
                            "True")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "HighlightResultFields"), _
                        New XElement(XName.Get("Value", ""), _
                            "True")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ShowTimeSegments"), _
                        New XElement(XName.Get("Value", ""), _
                            "True")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ShowSummaryTimeSegments"), _
                        New XElement(XName.Get("Value", ""), _
                            "True"))))
        ' XElement.ToString writes indented XML without an XML declaration. Each list entry is
        ' therefore a fragment rooted at Layout, and it can be loaded back with XElement.Parse.
        ' Serialising here also freezes the tree, so later edits to detailedLayout would not reach
        ' the list.
        list.Add(detailedLayout.ToString)
        ' The Concise tree does not have the same set of fields as Detailed. It has no
        ' ReportSummary, and its ReportOutput drops ShowPedestrianCrossingResults and
        ' IncludeNonCollectionItems. It also adds ReportTRANSYT12StyleSignals at the top level and
        ' ResultantStages under ReportSignalsOutput. A reader that looks up a field by name can
        ' therefore find it in one layout and not the other. Children do not have to match their
        ' parent. ReportNetCon reads False while its ReportNetConDiagram child reads True, and
        ' ReportSignals reads False while ReportSignalsOutput and ReportSignalsDiagrams read True.
        ' Whether a False parent hides its children is decided by the code that reads these
        ' fields.
        Dim conciseLayout As XElement = New XElement(XName.Get("Layout", ""), _
                New XElement(XName.Get("Name", ""), _
                    "Concise"), _
                New XElement(XName.Get("Default", ""), _
                    "false"), _
                New XElement(XName.Get("Fields", ""), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportSummaryResultsTable"), _
                        New XElement(XName.Get("Value", ""), _
                            "True")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportNetCon"), _
                        New XElement(XName.Get("Value", ""), _
                            "False"), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportNetConViews"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportNetConDiagram"), _
                            New XElement(XName.Get("Value", ""), _
                                "True"))), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportInput"), _
                        New XElement(XName.Get("Value", ""), _
                            "False"), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkOptions"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "TrafficNodes"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "InputFuelConsumption"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "PriorityObjects"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSBasicData"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSModellingData"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSFlowData"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSSourceData"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSGivewayData"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "QuickFlares"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LocalMatrices"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "WideAreaMatrices"), _
                            New XElement(XName.Get("Value", ""), _
                                "False"))), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportSignals"), _
                        New XElement(XName.Get("Value", ""), _
                            "False"), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "GroupByControllerStream"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportSignalsInput"), _
                            New XElement(XName.Get("Value", ""), _
                                "False"), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "ControllerStreamData"), _
                                New XElement(XName.Get("Value", ""), _
                                    "False")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "PhaseData"), _
                                New XElement(XName.Get("Value", ""), _
                                    "False")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "LibraryStageData"), _
                                New XElement(XName.Get("Value", ""), _
                                    "False")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "StageSequenceData"), _
                                New XElement(XName.Get("Value", ""), _
                                    "False")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "ClearanceTimes"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "IntergreenMatrix"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "BannedStageChangeMatrix"), _
                                New XElement(XName.Get("Value", ""), _
                                    "False"))), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportSignalsOutput"), _
                            New XElement(XName.Get("Value", ""), _
                                "True"), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "ResultantStages"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "TrafficStreamGreenTimes"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "ResultantOffSets"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "ResultantPenalties"), _
                                New XElement(XName.Get("Value", ""), _
                                    "False"))), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "ReportSignalsDiagrams"), _
                            New XElement(XName.Get("Value", ""), _
                                "True"), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "PhaseTimingsDiagram"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")), _
                            New XElement(XName.Get("Field", ""), _
                                New XElement(XName.Get("Name", ""), _
                                    "StageSequenceDiagram"), _
                                New XElement(XName.Get("Value", ""), _
                                    "True")))), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportTRANSYT12StyleSignals"), _
                        New XElement(XName.Get("Value", ""), _
                            "false")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportOutput"), _
                        New XElement(XName.Get("Value", ""), _
                            "false"), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "OutputFuelConsumption"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSResultSummary"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSFlowsAndSignals"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSStopsAndDelay"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSQueuesAndBlocking"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSJourneyTimes"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "LTSFlare"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "IndividualAdvanced"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkResultSummary"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkFlowsAndSignals"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkStopsAndDelay"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkQueueAndBlocking"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkFuelConsumption"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "NetworkJourneyTimes"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "PointToPointJourneyTimes"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "FinalPredictionTable"), _
                            New XElement(XName.Get("Value", ""), _
                                "True")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "Collections"), _
                            New XElement(XName.Get("Value", ""), _
                                "False")), _
                        New XElement(XName.Get("Field", ""), _
                            New XElement(XName.Get("Name", ""), _
                                "CFPGraphs"), _
                            New XElement(XName.Get("Value", ""), _
                                "False"))), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ReportCustomGrids"), _
                        New XElement(XName.Get("Value", ""), _
                            "False")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "UseMetaFiles"), _
                        New XElement(XName.Get("Value", ""), _
                            "True")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "HighlightResultFields"), _
                        New XElement(XName.Get("Value", ""), _
                            "False")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ShowTimeSegments"), _
                        New XElement(XName.Get("Value", ""), _
                            "False")), _
                    New XElement(XName.Get("Field", ""), _
                        New XElement(XName.Get("Name", ""), _
                            "ShowSummaryTimeSegments"), _
                        New XElement(XName.Get("Value", ""), _
                            "True"))))
        ' Concise goes in second, after Detailed. It is serialised the same way, as an indented
        ' fragment with no declaration, so both list entries can be parsed with the same call.
        list.Add(conciseLayout.ToString)
        ' The list always holds exactly two entries, and it is never empty or null. A caller that
        ' expects more layouts must get them from somewhere other than this function.
        Return list
    End Function
End Class
End Namespace
