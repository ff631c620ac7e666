' Sorts validation issues into error, warning and information lists, numbers them in order of
' arrival, and keeps the most severe issue per model node for lookup. Valid starts True, turns
' False on the first Error2 and never turns back. Critical2 and SignalsWarning issues are stored
' in the warnings list.
Namespace ValidationResults
	''' <summary>
	''' Manages the issues that can be used to validate an FDM file
	''' </summary>
	Friend Class IssueSet

		Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
			_dataFile = dataFileIn
			_errors = New List(Of Framework.FileValidation.FileValidatorIssue)()
			_warnings = New List(Of Framework.FileValidation.FileValidatorIssue)()
			_informations = New List(Of Framework.FileValidation.FileValidatorIssue)()
			_issuesByNode = New Dictionary(Of Core.IModelObject, Framework.FileValidation.FileValidatorIssue)()
		End Sub

		''' <summary>
		''' Re-adds the other set's issues (errors, then warnings, then informations), so each gets
		''' a new ID in this set. The issue objects are shared, so their IDs change as seen from the
		''' other set too.
		''' </summary>
		Public Sub Add(ByVal other As IssueSet)
			For Each issue As Framework.FileValidation.FileValidatorIssue In other.Errors
				Add(issue)
			Next

			For Each issue As Framework.FileValidation.FileValidatorIssue In other.Warnings
				Add(issue)
			Next

			For Each issue As Framework.FileValidation.FileValidatorIssue In other.Informations
				Add(issue)
			Next
		End Sub

		Public Sub Add(ByVal issue As Framework.FileValidation.FileValidatorIssue)
			' IDs start at 1. The ID is set before the severity check, so an issue with an unknown
			' severity still uses up a number before the throw.
			_nextId += 1
			Framework.FileValidation.FileValidatorIssue.SetId(_nextId, issue)

			Select Case issue.SeverityValue
				Case ViewMode.Error2
					_valid = False

					_errors.Add(issue)
					Exit Select
				Case ViewMode.Warning
					_warnings.Add(issue)
					Exit Select
				Case ViewMode.Critical2
					_warnings.Add(issue)
					Exit Select
				Case ViewMode.Information
					_informations.Add(issue)
					Exit Select
				Case ViewMode.SignalsWarning
					_warnings.Add(issue)
					Exit Select
				Case Else
					Throw New Exception("Invalid Status")
			End Select

			' The key is the related node from the shared rules, falling back to the issue's own
			' node when none is found.
			Dim node_still_exists As Core.IModelObject = ValidatorRulesProvider.FileValidatorRules.FindRelatedNode(_dataFile, issue.DataNode)

			If node_still_exists Is Nothing Then
				node_still_exists = issue.DataNode
			End If

			If Not _issuesByNode.ContainsKey(node_still_exists) Then
				_issuesByNode.Add(node_still_exists, issue)
				Return
			End If

			' A later issue replaces the kept one only if it is more severe. Error2 replaces any
			' non-error, while Warning or Critical2 replace Information, Critical2 or
			' SignalsWarning. For example, Information, then Critical2, then Warning on one node
			' leaves the Warning kept, and a second Warning leaves the first one in place.
			' SignalsWarning and Information never replace.
			Dim firstIssueForNode As Framework.FileValidation.FileValidatorIssue = _issuesByNode(node_still_exists)

			If issue.SeverityValue = ViewMode.Error2 And firstIssueForNode.SeverityValue <> ViewMode.Error2 Then
				_issuesByNode.Remove(node_still_exists)
				_issuesByNode.Add(node_still_exists, issue)
				Return
			End If

			If (issue.SeverityValue = ViewMode.Warning Or issue.SeverityValue = ViewMode.Critical2) And firstIssueForNode.SeverityValue <> ViewMode.Error2 And firstIssueForNode.SeverityValue <> ViewMode.Warning Then
				_issuesByNode.Remove(node_still_exists)
				_issuesByNode.Add(node_still_exists, issue)
			End If
		End Sub

		Public Function GetIssueForNode(ByVal dataNode As Core.IModelObject) As Framework.FileValidation.FileValidatorIssue
			' The argument is used as the key directly, without going through FindRelatedNode.
			If Not _issuesByNode.ContainsKey(dataNode) Then
				Return Nothing
			End If

			Return _issuesByNode(dataNode)
		End Function

		Public ReadOnly Property Valid() As Boolean
			Get
				Return _valid
			End Get
		End Property

		Public ReadOnly Property AllIssues() As System.Collections.Generic.IList(Of Framework.FileValidation.FileValidatorIssue)
			Get
				' Builds a new list on each call, with errors first, then warnings, then
				' informations.
				Return _errors.Concat(_warnings).Concat(_informations).ToList()
			End Get
		End Property

		Public ReadOnly Property Errors() As System.Collections.Generic.IList(Of Framework.FileValidation.FileValidatorIssue)
			Get
				Return _errors
			End Get
		End Property

		Public ReadOnly Property Warnings() As System.Collections.Generic.IList(Of Framework.FileValidation.FileValidatorIssue)
			Get
				Return _warnings
			End Get
		End Property

		Public ReadOnly Property Informations() As System.Collections.Generic.IList(Of Framework.FileValidation.FileValidatorIssue)
			Get
				Return _informations
			End Get
		End Property

		Private _dataFile As Framework.DataFileNS.DataFile
		Private _valid As Boolean = True
		Private _nextId As Integer
		Private _errors As List(Of Framework.FileValidation.FileValidatorIssue)
		Private _warnings As List(Of Framework.FileValidation.FileValidatorIssue)
		Private _informations As List(Of Framework.FileValidation.FileValidatorIssue)
		Private _issuesByNode As Dictionary(Of Core.IModelObject, Framework.FileValidation.FileValidatorIssue)

	End Class
End Namespace
