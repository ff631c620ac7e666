' Hides and locks schema elements for a TRANSYT data file by overriding the rule evaluator's
' per-element hook. Each check only clears the editable and visible flags passed in by reference
' and never sets them, so the checks are independent and an element ends up hidden if any one
' matches. The conditions are result elements, one flows lookup path, certain element names, the
' traffic model chosen in the network options, and whether a lane analysis is running.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel

Namespace App.Transyt.Filters
Friend Class TransytElementFilter
    Inherits DataFileRules.RuleEvaluator
	Public Sub New()

	End Sub
	Protected Overrides Sub ApplyRuleOverrides(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal modelObject As Core.IModelObject, ByVal element As SchemaModel.SchemaElement, ByRef editable As Boolean, ByRef visible As Boolean)
		' The cast throws if the file is not a DataFileTransyt, before any flag is touched.
		Dim dataFileTransyt As DataFileTransyt = CType(dataFile, DataFileTransyt)
        If (element.Result) Then
            editable = False
            visible = False
        End If
        If (element.Lookup = "*/TRANSYTNetwork/Links/Link/Flows/Flows") Then
            editable = False
            visible = False
        End If
		If (element.Name = "GreenPeriod" Or element.Name = "Stage") Then
			editable = False
			visible = False
		End If
		If (element.Name = "Movement") Then
			editable = False
			visible = False
		End If

        Select Case dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value 'Turn off nodes for VISSIM
            ' Under AIMSUN or VISSIM the listed network elements are hidden, while any other model
            ' skips this block.
            Case MetaEnumTrafficModel.AIMSUN, MetaEnumTrafficModel.VISSIM
                If (element.Name = "Link" Or element.Name = "Arm" Or element.Name = "TrafficNode" Or  _
                    element.Name = "ControllerStream" Or element.Name = "Phase" Or element.Name = "Source" Or _
                    element.Name = "Flare" Or element.Name = "Conflict" Or element.Name = "Movement" Or _
                    element.Name = "PathSegment" Or element.Name = "TrafficStream" Or element.Name = "PerPath" Or _
                    element.Name = "Lane" Or element.Name = "Route" Or element.Name = "Entry" Or _
                    element.Name = "ODMatrix" Or element.Name = "Location" Or _
                    element.Name = "Path" Or element.Name = "Roundabout" Or element.Name = "TJunction" Or _
                    element.Name = "ResultItem" Or element.Name = "FuelParameters" Or element.Name = "AnalysisSet" Or element.Name = "DemandSet") Then
                    editable = False
                    visible = False
                End If

            Case Else

        End Select

        ' While a lane analysis runs, every element is hidden and locked whatever the checks above
        ' decided.
        If dataFileTransyt.LaneAnalysisRunner IsNot Nothing Then
			If dataFileTransyt.LaneAnalysisRunner.Running Then
				editable = False
				visible = False
			End If
		End If
	End Sub

End Class
End Namespace
