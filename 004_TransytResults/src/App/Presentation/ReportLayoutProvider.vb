' Supplies this program's report configuration: six built-in grid layouts, a test for XPaths that
' address lists of results, and rules for column widths. Each layout is an XML string, and its
' title is translated and inserted through String.Format. The XPath test and the width rules are
' plain substring and suffix checks, so they work on any path text without parsing it.
Imports TRANSYTDataModel.TRANSYTData

Namespace App.Presentation
Friend Class ReportLayoutProvider
    Inherits App.Base.ReportLayoutProviderBase

    Public Overrides Function GetLayouts() As System.Collections.Generic.List(Of String)
        Return New List(Of String) From {
        String.Format("<Layout><Name>{0}</Name><Default>false</Default><XPath>*/TRANSYTNetwork/Links/Link/Results/VehicleSummary</XPath><Fields><Field>../../Name</Field><Field>../../Signals/Phase</Field><Field>CalculatedFlowEnteringLTS</Field><Field>CalculatedSatFlow</Field><Field>ActualGreen</Field><Field>../FlowsAndSignals/CalculatedCapacity</Field><Field>DegreeOfSaturation</Field><Field>PracticalReserveCapacity</Field><Field>MeanDelayPerPCU</Field><Field>MeanMaxQueue</Field><Field>UtilisedStorage</Field><Field>../JourneyTimes/JourneyTimePerPCU</Field></Fields><UseInReports>true</UseInReports></Layout>", Localisation.Translator.Translate("Results - Link")),
        String.Format("<Layout><Name>{0}</Name><Default>false</Default><XPath>*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Results/VehicleSummary</XPath><Fields><Field>../../Name</Field><Field>../../Signals/Phase</Field><Field>CalculatedFlowEnteringLTS</Field><Field>CalculatedSatFlow</Field><Field>ActualGreen</Field><Field>../FlowsAndSignals/CalculatedCapacity</Field><Field>DegreeOfSaturation</Field><Field>PracticalReserveCapacity</Field><Field>MeanDelayPerPCU</Field><Field>MeanMaxQueue</Field><Field>UtilisedStorage</Field><Field>../JourneyTimes/JourneyTimePerPCU</Field></Fields><UseInReports>true</UseInReports></Layout>", Localisation.Translator.Translate("Results - Traffic Stream")),
        String.Format("<Layout><Name>{0}</Name><Default>false</Default><XPath>*/TRANSYTNetwork/ControllerStreams/ControllerStream/Stages/Stage</XPath><Fields><Field>IsBaseStage</Field><Field>LibraryStageID</Field><Field>PhasesInThisStage</Field><Field>StageStart</Field><Field>StageEnd</Field><Field>StageDuration</Field><Field>SCATSSplitTime</Field><Field>UserStageMinimum</Field><Field>StageMinimum</Field></Fields><UseInReports>true</UseInReports></Layout>", Localisation.Translator.Translate("Data Entry - Stage Start and End")),
        String.Format("<Layout><Name>{0}</Name><Default>false</Default><XPath>*/TRANSYTNetwork/ControllerStreams/ControllerStream/Phases/Phase</XPath><Fields><Field>ID</Field><Field>MinimumGreen</Field><Field>MaximumGreen</Field><Field>RelativeStartDisplacement</Field><Field>RelativeEndDisplacement</Field><Field>Type</Field></Fields><UseInReports>true</UseInReports></Layout>", Localisation.Translator.Translate("Data Entry - Phase")),
        String.Format("<Layout><Name>{0}</Name><Default>false</Default><XPath>*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream</XPath><Fields><Field>AutoLength</Field><Field>Length</Field><Field>Modelling/TrafficModel</Field><Field>Modelling/MaxQueueStorage</Field><Field>TrafficType</Field><Field>HasRestrictedFlow</Field><Field>IsSignalControlled</Field><Field>IsGiveWay</Field><Field>SaturationFlowSource</Field><Field>SaturationFlow</Field><Field>Modelling/DelayWeighting</Field><Field>Modelling/StopWeighting</Field></Fields><UseInReports>true</UseInReports></Layout>", Localisation.Translator.Translate("Data Entry - Traffic Stream")),
        String.Format("<Layout><Name>{0}</Name><Default>false</Default><XPath>*/TRANSYTNetwork/Links/Link</XPath><Fields><Field>ID</Field><Field>Length</Field><Field>MajorLink</Field><Field>IsMinorShared</Field><Field>Modelling/TrafficModel</Field><Field>Modelling/MaxQueueStorage</Field><Field>TrafficType</Field><Field>HasRestrictedFlow</Field><Field>IsSignalControlled</Field><Field>IsGiveWay</Field><Field>UseRR67</Field><Field>SaturationFlow</Field><Field>Modelling/StopWeighting</Field><Field>Modelling/DelayWeighting</Field></Fields><UseInReports>true</UseInReports></Layout>", Localisation.Translator.Translate("Data entry - Link")),
        String.Format("<Layout><Name>{0}</Name><Default>false</Default><XPath>*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing/Side/Results/PedestrianSummary</XPath><Fields><Field>CalculatedFlowEnteringLTS</Field><Field>DegreeOfSaturation</Field><Field>ActualGreen</Field><Field>../FlowsAndSignals/EffectiveGreen</Field><Field>MeanDelayPerPCU</Field><Field>MeanMaxQueue</Field><Field>../FlowsAndSignals/FlowDuringBeforeGreen</Field><Field>../FlowsAndSignals/FlowDuringGreen</Field><Field>../FlowsAndSignals/FlowDuringAfterGreen</Field><Field>FlowDuringGapAccepting</Field></Fields><UseInReports>true</UseInReports></Layout>", Localisation.Translator.Translate("Results - Pedestrian"))}
    End Function

    Public Overrides Function IsResultsXPath(ByVal xPath As String) As Boolean

        If (xPath.Contains("Link/BusResults")) Then
            Return True

        ElseIf (xPath.Contains("Link/TramResults")) Then
            Return True

        ElseIf (xPath.Contains("Link/NormalResults")) Then
            Return True

        ElseIf (xPath.Contains("Link/Results")) Then
            Return True

        ElseIf (xPath.Contains("TrafficStream/BusResults")) Then
            Return True

        ElseIf (xPath.Contains("TrafficStream/TramResults")) Then
            Return True

        ElseIf (xPath.Contains("TrafficStream/NormalResults")) Then
            Return True

        ElseIf (xPath.Contains("TrafficStream/Results")) Then
            Return True

        ElseIf (xPath.Contains("PathSegment/Results")) Then
            Return True

        ElseIf (xPath.Contains("PathSegment/BusResults")) Then
            Return True

        ElseIf (xPath.Contains("PathSegment/TramResults")) Then
            Return True

        ElseIf (xPath.Contains("PathSegment/NormalResults")) Then
            Return True

        ElseIf (xPath.Contains("PedestrianCrossing/Side/Results")) Then
            Return True

        ElseIf (xPath.Contains("ControllerStream/Results")) Then
            Return True

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Column names are checked first and win over the path rules. Those three widths are minimums:
    ''' Type with dDefault 120 stays 120, but with dDefault 0 it becomes 80.
    ''' </summary>
    Public Overrides Function GetColumnWidth(ByVal name As String, ByVal xPathDataItem As String, Optional ByVal dDefault As Integer = 0) As Integer

        If (name = "Type") Then
            Return Math.Max(dDefault, 80)

        ElseIf (name = "Graph type") Then
            Return Math.Max(dDefault, 150)

        ElseIf (name = "Source") Then
            Return Math.Max(dDefault, 30)

        ElseIf (xPathDataItem.Contains("/FuelConsumption/")) Then
            'fuel consumption coefficients are all still in ./A/Value format when this is called
            If (xPathDataItem.EndsWith("/A")) Or (xPathDataItem.EndsWith("/B")) _
                Or (xPathDataItem.EndsWith("/C")) Or (xPathDataItem.EndsWith("/D")) _
                Or (xPathDataItem.EndsWith("/E")) Then
                ' Fuel-consumption widths are fixed rather than minimums: .../FuelConsumption/A
                ' gives 80 whatever dDefault is, and ECoefficientMode gives 100.
                Return 80

            ElseIf (xPathDataItem.EndsWith("/ECoefficientMode")) Then
                Return 100
            End If
            ' Other fuel-consumption fields, and every path that no rule matches, keep the
            ' caller's default.
            Return dDefault

        Else
            Return dDefault
        End If

    End Function

End Class
End Namespace
