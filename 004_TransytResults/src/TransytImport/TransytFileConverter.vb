' Supplies the TRANSYT 15 rules behind an IDataFileStore: which flattened property keys to drop or
' rename, which XPath fragments change, and how each repeated XML node is singled out among its
' siblings. GetProperties and GetItems work on keys and paths. ReadNode builds sibling predicates
' and keeps a running counter for nodes with no key of their own. WriteDocument tests the version
' attributes on the element that holds TRANSYTNetwork. The remaining hooks each cast their
' argument to DataFileTransyt and patch flags, dispersal types and IDs in the loaded model.
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS

Namespace TransytImport

Friend Class TransytFileConverter
    Implements IDataFileStore

    ''' <summary>
    ''' Counts the nodes that reach ReadNode's last fallback branch and supplies the EventLogs
    ''' index. Nothing in this class resets it, so the numbers keep climbing across every node read
    ''' by the same instance.
    ''' </summary>
    Private intDisplayNetworkIndex As Integer

    ''' <summary>
    ''' Builds a new dictionary from the path-to-value pairs. Keys matching any filter below are
    ''' dropped and the rest may be renamed. When two keys become the same after renaming, only the
    ''' first one seen is kept, and the input dictionary is left unchanged.
    ''' </summary>
    Public Function GetProperties(ByVal dictionaryIn As System.Collections.Generic.Dictionary(Of String, String)) As System.Collections.Generic.Dictionary(Of String, String) Implements IDataFileStore.GetProperties
        Dim dictionaryOut As New Generic.Dictionary(Of String, String)
        For Each kvp As KeyValuePair(Of String, String) In dictionaryIn
            Dim key As String = kvp.Key
            Dim strValue As String = kvp.Value
            ' Or evaluates both sides here, which does no harm. Any point or colour entry is left
            ' out, whether it is nested or at the end of the path.
            If key.Contains("/point/") Or
                key.EndsWith("/point") Then Continue For
            If key.Contains("/colour/") Or
                key.EndsWith("/colour") Then Continue For
            If key = "*/TRANSYTDATA/Options/Reporting/ReportStyles/SpreadsheetExportMode" Then Continue For
            If key = "*/TRANSYTDATA" Then Continue For
            If key.Contains("EntryLink[") Then Continue For
            If key.Contains("ExitLink[") Then Continue For
            ' Both parts must appear, so phase results are dropped while other phase data passes
            ' through.
            If key.Contains("/Phases/Phase[") And key.Contains("/Results") Then Continue For
            ' The renames collapse unit suffixes, so .../FlowPCUVeh becomes .../FlowVeh and
            ' .../FlowPCUPCU becomes .../FlowPCU. The two checks run in turn on the same key.
            If key.Contains("PCUVeh") Then
                key = key.Replace("PCUVeh", "Veh")
            End If
            If key.Contains("PCUPCU") Then
                key = key.Replace("PCUPCU", "PCU")
            End If
            If key.Contains("/PhaseMinMaxPenalty") Or
                key.Contains("/IntergreenBrokenPenalty") Or
                key.Contains("/StageConstraintBrokenPenalty") Then
                Continue For
            End If
            If key.Contains("/PathSegments/") Then Continue For
            If key.Contains("/PathSegmentsFeeder/") Then Continue For
            If key.Contains("/DisplayLinksInDataOutline") Then Continue For
            If key.Contains("/DisplayTrafficStreamsInDataOutline") Then Continue For
            If key.Contains("/DisplayLocalMatricesInDataOutline") Then Continue For
            If key.Contains("/DisplayWideAreaMatricesInDataOutline") Then Continue For
            If key.Contains("/DisplayPriorityObjectsInDataOutline") Then Continue For
            If key.Contains("/DisplayCollectionsInDataOutline") Then Continue For
            If key.Contains("/DisplayTrafficNodesInDataOutline") Then Continue For
            If key.Contains("/DisplayPedestrianCrossingsInDataOutline") Then Continue For
            If key.Contains("*/TRANSYTDATA/TRANSYTNetwork/NetworkOptions/OptimisationOptions/StageConstraints") Then Continue For
            If key.Contains("/Arm_Colour_UserArrows") Then Continue For
            If key.Contains("/Link_Colour_UserArrows") Then Continue For
            If key.Contains("/Connector_HeadSize") Then Continue For
            If key.Contains("/UseFuelParameters") Then Continue For
            If key.Contains("/FuelParameters/ID") Then Continue For
            If key.Contains("/FuelParameters/Extrapolated") Then Continue For
            If key.Contains("/FlowMultiplier") Then Continue For
            If key.Contains("/CruiseMultiplier") Then Continue For
            If key.Contains("Settings/Links/Link_TotalFlows") Then Continue For
            If key.Contains("Settings/Links/Link_TotalFlowsCalculated") Then Continue For
            ' Only this value is remapped, and only under keys naming NormalDispersalType: Default
            ' becomes NetworkDefault, and any other value passes unchanged.
            If key.Contains("NormalDispersalType") AndAlso strValue = "Default" Then
                strValue = "NetworkDefault"
            End If
            ' This guard avoids the duplicate-key exception from Add when a renamed key meets one
            ' already stored. For example, .../APCUVeh and .../AVeh both become .../AVeh, and the
            ' later one is discarded.
            If Not dictionaryOut.ContainsKey(key) Then
                dictionaryOut.Add(key, strValue)
            End If
        Next
        Return dictionaryOut
    End Function

    Public Function GetName() As String Implements IDataFileStore.GetName
        Return "TRANSYT 15"
    End Function

    ''' <summary>
    ''' Each entry pairs two path fragments. Flow fields gain a PCU suffix, and a group of display
    ''' and model switches moves from TRANSYTNetwork/NetworkOptions to Options/ModelAndResults.
    ''' Where a third argument is given it is an element name such as TrafficStream or ODMatrix, and
    ''' identical fragment pairs appear once per name, as the calculated flows do for ODMatrix and
    ''' AssignmentMatrix.
    ''' </summary>
    Public Function GetItems() As List(Of XpathChange) Implements IDataFileStore.GetItems
        Return New List(Of XpathChange) From {
            New XpathChange("]/Flows/TotalFlow", "]/Flows/TotalFlowPCU", "TrafficStream"),
            New XpathChange("]/Flows/NormalFlow", "]/Flows/NormalFlowPCU", "TrafficStream"),
            New XpathChange("]/Flows/BusFlow", "]/Flows/BusFlowPCU", "TrafficStream"),
            New XpathChange("]/Flows/TramFlow", "]/Flows/TramFlowPCU", "TrafficStream"),
            New XpathChange("]/TotalFlow", "]/TotalFlowPCU", "TrafficStream"),
            New XpathChange("]/NormalFlow", "]/NormalFlowPCU", "TrafficStream"),
            New XpathChange("]/BusFlow", "]/BusFlowPCU", "TrafficStream"),
            New XpathChange("]/TramFlow", "]/TramFlowPCU", "TrafficStream"),
            New XpathChange("]/TotalFlowIn", "]/TotalFlowInPCU", "ODMatrix"),
            New XpathChange("]/NormalFlowIn", "]/NormalFlowInPCU", "ODMatrix"),
            New XpathChange("]/BusFlowIn", "]/BusFlowInPCU", "ODMatrix"),
            New XpathChange("]/TramFlowIn", "]/TramFlowInPCU", "ODMatrix"),
            New XpathChange("]/TotalFlowOut", "]/TotalFlowOutPCU", "ODMatrix"),
            New XpathChange("]/NormalFlowOut", "]/NormalFlowOutPCU", "ODMatrix"),
            New XpathChange("]/BusFlowOut", "]/BusFlowOutPCU", "ODMatrix"),
            New XpathChange("]/TramFlowOut", "]/TramFlowOutPCU", "ODMatrix"),
            New XpathChange("]/NormalCalculatedFlow", "]/NormalCalculatedFlowPCU", "ODMatrix"),
            New XpathChange("]/BusCalculatedFlow", "]/BusCalculatedFlowPCU", "ODMatrix"),
            New XpathChange("]/TramCalculatedFlow", "]/TramCalculatedFlowPCU", "ODMatrix"),
            New XpathChange("]/CalculatedTotalFlow", "]/CalculatedTotalFlowPCU", "ODMatrix"),
            New XpathChange("]/NormalCalculatedFlow", "]/NormalCalculatedFlowPCU", "AssignmentMatrix"),
            New XpathChange("]/BusCalculatedFlow", "]/BusCalculatedFlowPCU", "AssignmentMatrix"),
            New XpathChange("]/TramCalculatedFlow", "]/TramCalculatedFlowPCU", "AssignmentMatrix"),
            New XpathChange("]/CalculatedTotalFlow", "]/CalculatedTotalFlowPCU", "AssignmentMatrix"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/EnableControllerOffsets", "Options/ModelAndResults/EnableControllerOffsets"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/EnableFuelConsumption", "Options/ModelAndResults/EnableFuelConsumption"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayJourneyTimeResults", "Options/ModelAndResults/DisplayJourneyTimeResults"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayLevelOfServiceResults", "Options/ModelAndResults/DisplayLevelOfServiceResults"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayBlockingAndStarvationResu", "Options/ModelAndResults/DisplayBlockingAndStarvationResu"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayEndOfRedAndGreenQueueResu", "Options/ModelAndResults/DisplayEndOfRedAndGreenQueueResu"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayExcessQueueResults", "Options/ModelAndResults/DisplayExcessQueueResults"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplaySeparateUniformAndRandomR", "Options/ModelAndResults/DisplaySeparateUniformAndRandomR"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayUnweightedResults", "Options/ModelAndResults/DisplayUnweightedResults"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayTRANSYT12StyleTimings", "Options/ModelAndResults/DisplayTRANSYT12StyleTimings"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayEffectiveGreensInResults", "Options/ModelAndResults/DisplayEffectiveGreensInResults"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayStartingAmberTime", "Options/ModelAndResults/DisplayStartingAmberTime"),
            New XpathChange("TRANSYTNetwork/NetworkOptions/DisplayEndOfGreenAmber", "Options/ModelAndResults/DisplayEndOfGreenAmber"),
            New XpathChange("/ReportSignalsOutput/ResultantClearanceTime", "/ReportSignalsInput/ClearanceTimes", "ReportSections"),
            New XpathChange("/ReportOutput/Collections", "/ReportCollections/Collections", "ReportSections"),
            New XpathChange("/ReportOutput/IncludeNonCollectionItems", "/ReportCollections/IncludeNonCollectionItems", "ReportSections")
        }
    End Function

    Public Function ReadNode(ByVal node As Xml.XmlNode) As String Implements IDataFileStore.ReadNode

        If node.LocalName = "View" Then
            Return String.Format("[Name='{0}']", node.SelectSingleNode("Name").InnerText)
        End If

        If node.SelectSingleNode("ID") IsNot Nothing Then
            ' FuelParameters has an ID child but still gets no predicate.
            If node.LocalName = "FuelParameters" Then
                Return ""
            End If
            Return String.Format("[ID='{0}']", node.SelectSingleNode("ID").InnerText)
        ElseIf node.SelectSingleNode("@TimeSegment") IsNot Nothing Then
            Return String.Format("[@TimeSegment='{0}']", node.SelectSingleNode("@TimeSegment").InnerText)
        ElseIf node.SelectSingleNode("@Index") IsNot Nothing Then
            Return String.Format("[@Index='{0}']", node.SelectSingleNode("@Index").InnerText)
        ElseIf node.SelectSingleNode("FromPhase") IsNot Nothing Then
            ' Each pair branch reads the matching To child without checking it, so a node with
            ' FromPhase but no ToPhase fails with a null reference.
            Return String.Format("[FromPhase='{0}' and ToPhase='{1}']", node.SelectSingleNode("FromPhase").InnerText, node.SelectSingleNode("ToPhase").InnerText)
        ElseIf node.SelectSingleNode("FromStage") IsNot Nothing Then
            Return String.Format("[FromStage='{0}' and ToStage='{1}']", node.SelectSingleNode("FromStage").InnerText, node.SelectSingleNode("ToStage").InnerText)
        ElseIf node.SelectSingleNode("FromLocation") IsNot Nothing Then
            Return String.Format("[FromLocation='{0}' and ToLocation='{1}']", node.SelectSingleNode("FromLocation").InnerText, node.SelectSingleNode("ToLocation").InnerText)
        Else
            ' The counter moves for every node that reaches this branch, not only EventLogs. If
            ' two unkeyed nodes came first, the first EventLogs gets [@Index='3'].
            intDisplayNetworkIndex += 1
            If node.LocalName = "EventLogs" Then
                Return String.Format("[@Index='{0}']", Me.intDisplayNetworkIndex)
            Else
                ' Only NormalFlows is keyed by its Type child, and any other node with Type falls
                ' through to an empty predicate.
                If node.SelectSingleNode("Type") IsNot Nothing Then
                    If node.LocalName = "NormalFlows" Then
                        Return String.Format("[Type='{0}']", node.SelectSingleNode("Type").InnerText)
                    End If
                End If
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the parent of the first TRANSYTNetwork element anywhere in the document. A document
    ''' with no such element fails on ParentNode.
    ''' </summary>
    Public Function CreateNode(ByVal document As Xml.XmlDocument) As Xml.XmlNode Implements IDataFileStore.CreateNode
        Return document.SelectSingleNode("//TRANSYTNetwork").ParentNode
    End Function

    Public Function WriteDocument(ByVal document As Xml.XmlDocument) As Boolean Implements IDataFileStore.WriteDocument
        ' Both attributes must parse as System.Version, which needs at least major.minor such as
        ' 15.2 or 15.2.1. A missing attribute or a single number throws.
        Dim newer As New Version(CreateNode(document).Attributes("VersionLastSavedFrom").Value)
        ' Returns True only when the file was last saved from 15.0 to 15.4 and Version also has a
        ' minor part below 5. Saved 15.3.1 with Version 15.2 gives True, while saved 15.5.0 or
        ' 16.1 gives False. The major part of Version is not compared.
        If newer.Major = 15 AndAlso newer.Minor < 5 AndAlso New Version(CreateNode(document).Attributes("Version").Value).Minor < 5 Then Return True
        Return False
    End Function

    Public Sub LoadFile(ByVal sourceFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.LoadFile
        ' The cast throws InvalidCastException for any DataFile that is not a DataFileTransyt, and
        ' the same holds in each hook below.
        Dim transytFile As DataFileTransyt = DirectCast(sourceFile, DataFileTransyt)

        ' Turns off automatic cell saturation flow on every traffic stream of every arm.
        For Each armItem As Arm In transytFile.TransytData.Network.Arms.Arms

            For Each ts As TrafficStream In armItem.TrafficStreams.TrafficStreams
                ts.AutoCalculateCellSaturationFlow.Value = False
            Next
        Next
    End Sub

    Public Sub ReloadFile(ByVal sourceFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.ReloadFile

    End Sub

    Public Sub ExportFile(ByVal sourceFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.ExportFile
        Dim transytFile As DataFileTransyt = DirectCast(sourceFile, DataFileTransyt)

        ' This is a text prefix test on the saving version, so 15.0.2 matches while 15.1 does not.
        ' Only on a match is LimitPathsByLength cleared on every OD matrix.
        If transytFile.Data.AttVersionLastSavedFrom.Value.StartsWith("15.0") Then
            'remove check LimitPathsByLength if loading V15.0 file
            For Each odm As ODMatrix In transytFile.TransytData.Network.ODMatrices.ODMatrixs
                odm.LimitPathsByLength.Value = False
            Next
        End If

        Dim advancedR15 As TransytResults.AdvancedParameters =
            transytFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced

        ' Bus dispersal becomes Custom when either coefficient differs from the pair 30 and 85, so
        ' 30 and 90 gives Custom. When both match, the existing dispersal type is left as it is
        ' and not reset.
        If advancedR15.BusParameters.TravelTimeCoefficient1.Value <> 30 Or
            advancedR15.BusParameters.TravelTimeCoefficient2.Value <> 85 Then
            advancedR15.BusParameters.DispersalType.Value =
            TransytResults.DispersionSetting.DispersionType.Custom
        End If

        ' Tram parameters follow the same rule, with 100 and 100 as the reference pair.
        If advancedR15.TramParameters.TravelTimeCoefficient1.Value <> 100 Or
            advancedR15.TramParameters.TravelTimeCoefficient2.Value <> 100 Then
            advancedR15.TramParameters.DispersalType.Value =
            TransytResults.DispersionSetting.DispersionType.Custom
        End If
    End Sub

    Public Sub CloseFile(ByVal sourceFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.CloseFile
        Dim transytFile As DataFileTransyt = DirectCast(sourceFile, DataFileTransyt)

        'copy unique ids from index values

        For Each advs In transytFile.TransytData.AnalysisSets.AnalysisSets
            ' Each analysis set, and below it each demand set, gets its Index written as text into
            ' UniqueID, so Index 3 becomes "3" and replaces any earlier ID.
            advs.UniqueID.Value = CType(advs.Index.Value, String)
        Next

        For Each ds In transytFile.TransytData.DemandSets.DemandSets
            ds.UniqueID.Value = CType(ds.Index.Value, String)
        Next

    End Sub

    Public Sub SaveFile(ByVal sourceFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.SaveFile

    End Sub

    Public Sub ValidateFile(ByVal sourceFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.ValidateFile
        Dim transytFile As DataFileTransyt = DirectCast(sourceFile, DataFileTransyt)

        ' Clears NewNormalStorage on every flows-and-results entry of every flow element, first
        ' for OD matrices and then with the same loops for assignment matrices.
        For Each odm In transytFile.TransytData.Network.ODMatrices.ODMatrixs
            For Each fm In odm.FlowMatrix.Flowelements
                For Each FlowsAndResults In fm.FlowsAndResultss
                    FlowsAndResults.NewNormalStorage.Value = False
                Next
            Next
        Next

        For Each odm In transytFile.TransytData.Network.AssignmentMatrices.AssignmentMatrixs
            For Each fm In odm.FlowMatrix.Flowelements
                For Each FlowsAndResults In fm.FlowsAndResultss
                    FlowsAndResults.NewNormalStorage.Value = False
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Always reports changes, whatever the file holds.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements IDataFileStore.HasChanges
        Return True
    End Function
End Class
End Namespace
