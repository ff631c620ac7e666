' Adjusts how each field of a TRANSYT data screen is shown by passing its display state through a
' chain of rule functions, and swaps the file's own bus and tram names into tooltips.
' PostProcessFieldValue first applies the results and traffic model rules, then looks up each kind
' of enclosing object and, for each one found, hands the state to that object's rules. Each rule
' receives the state returned by the one before, so the call order decides which rule has the last
' word when two touch the same setting. FormatTooltip is shared and reads only the file's traffic
' options.
Imports TRANSYT.DataFileNS

Namespace TRANSYT.Presentation
''' <summary>
''' Presentation helpers shared by the field rules of the TRANSYT data screens.
''' </summary>
Public Class FieldPresentationRulesTransyt
    Inherits DataEditorFields.SchemaFieldBuilder

    ''' <summary>
    ''' The TRANSYT field rules: the results and traffic model rules apply to every field, then the
    ''' rules of each object the field lies in (options, OD matrix, junction, link, traffic stream,
    ''' assignment matrix, controller stream, crossing, crossing connector, traffic node).
    ''' </summary>
    Protected Overrides Function PostProcessFieldValue(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal rowData As Core.IXmlTextSerializable, ByVal fieldInfo As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
        ' Only TRANSYT files carry these rules; any other data file gets back the display state it
        ' passed in, unchanged.
        Dim transytFile As DataFileTransyt = TryCast(dataFile, DataFileTransyt)
        If transytFile Is Nothing Then Return fieldInfo
        Dim hierarchy = Global.Utilities.DataModelUtilities.UtilDataModel

        ' These two rules run for every field, before any object lookup, so the object rules below
        ' can override what they set.
        fieldInfo = FieldRules.RulesResults.ApplyResultRules(transytFile, rowData, fieldInfo)
        fieldInfo = App.TrafficStreamValidation.TrafficModelValidator.ApplyTrafficModelRules(transytFile, rowData, fieldInfo)

        ' Each lookup starts at the field's parent. A field can sit inside more than one of these
        ' objects at once, and then every matching rule runs in the order written here. An object
        ' that is not found just skips its rule.
        Dim options As TransytResults.NetworkOptionsSection = hierarchy.FindAncestorByType(Of TransytResults.NetworkOptionsSection)(rowData.Parent)
        If options IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.OptionChangeImpactRules.ApplyOptionChangeImpact(transytFile, options, rowData, fieldInfo)
        Dim odMatrix As TRANSYTDataModel.TRANSYTData.ODMatrix = hierarchy.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ODMatrix)(rowData.Parent)
        If odMatrix IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.OdMatrixChangeImpactRules.ApplyOdMatrixChangeImpact(transytFile, odMatrix, rowData, fieldInfo)
        Dim junction As TransytResults.JunctionBase = hierarchy.FindAncestorByType(Of TransytResults.JunctionBase)(rowData.Parent)
        If junction IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.JunctionChangeImpactRules.ApplyJunctionChangeImpact(transytFile, junction, rowData, fieldInfo)
        Dim link As TRANSYTDataModel.TRANSYTData.ILink = hierarchy.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ILink)(rowData.Parent)
        If link IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.LinkRuleEvaluator.EvaluateLinkRules(transytFile, link, rowData, fieldInfo)
        Dim trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = hierarchy.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.TrafficStream)(rowData.Parent)
        If trafficStream IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.StreamFieldValidator.ValidateTrafficStreamField(transytFile, trafficStream, rowData, fieldInfo)
        Dim assignmentMatrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix = hierarchy.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.AssignmentMatrix)(rowData.Parent)
        If assignmentMatrix IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.AssignmentMatrixChangeChecker.ApplyAssignmentChanges(transytFile, assignmentMatrix, rowData, fieldInfo)
        Dim controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = hierarchy.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ControllerStream)(rowData.Parent)
        If controllerStream IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.ControllerStreamChecker.ApplyControllerStreamChanges(transytFile, controllerStream, rowData, fieldInfo)
        Dim crossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing = hierarchy.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(rowData.Parent)
        If crossing IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.CrossingChangeChecker.ApplyPedestrianCrossingChanges(transytFile, crossing, rowData, fieldInfo)
        Dim connector As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector = hierarchy.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)(rowData.Parent)
        If connector IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.CrossingChangeChecker.ApplyPedestrianConnectorChanges(transytFile, connector, rowData, fieldInfo)
        Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = hierarchy.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.TrafficNode)(rowData.Parent)
        If trafficNode IsNot Nothing Then fieldInfo = App.TrafficStreamValidation.TrafficModelChecker.ApplyTrafficModelChanges(transytFile, trafficNode, rowData, fieldInfo)

        ' The state returned is the output of the last rule that ran, or the state from the
        ' traffic model rules if no enclosing object was found.
        Return fieldInfo
    End Function

    ''' <summary>
    ''' Puts the file's own bus and tram names, set in its traffic options, in place of the words
    ''' "Bus" and "Tram" in a field's tooltip, so the tooltip matches the field's label.
    ''' </summary>
    Public Shared Function FormatTooltip(ByVal dataFile As DataFileTransyt, ByVal tooltip As String) As String
        ' A null or empty tooltip is returned as it is, before the file's options are read.
        If String.IsNullOrEmpty(tooltip) Then Return tooltip
        Dim advanced = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced
        Dim busName As String = advanced.BusParameters.Name.Value
        Dim tramName As String = advanced.TramParameters.Name.Value
        Dim result As String = tooltip
        ' The \b word boundaries and the case-sensitive match mean only the whole word "Bus" is
        ' replaced. For example, with a bus name of "Coach", "Bus lane flow" becomes "Coach lane
        ' flow", while "Buses" and "bus" stay as they are. If the name is empty, the word is left
        ' in place.
        If Not String.IsNullOrEmpty(busName) Then result = System.Text.RegularExpressions.Regex.Replace(result, "\bBus\b", busName)
        ' This runs on the text already changed above, with the same whole-word, case-sensitive
        ' matching for "Tram".
        If Not String.IsNullOrEmpty(tramName) Then result = System.Text.RegularExpressions.Regex.Replace(result, "\bTram\b", tramName)
        Return result
    End Function

End Class
End Namespace
