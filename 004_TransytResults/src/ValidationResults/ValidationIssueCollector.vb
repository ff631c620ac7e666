' Gathers validation issues into a list in the order they are added. AddIssue builds each
' FileValidatorIssue, which reads the data file for its display path straight away.
Namespace ValidationResults
	''' <summary>
	''' Collects the validation issues found in a data file.
	''' </summary>
	Public Class ValidationIssueCollector

		Public Sub New()
			_issues = New List(Of Framework.FileValidation.FileValidatorIssue)()
		End Sub

		''' <summary>
		''' Returns the live list, not a copy.
		''' </summary>
		Public ReadOnly Property Issues() As System.Collections.Generic.ICollection(Of Framework.FileValidation.FileValidatorIssue)
			Get
				Return _issues
			End Get
		End Property

		Public Sub AddIssue(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal severity As ViewMode, ByVal area As String, ByVal problem As String, ByVal screen As String, ByVal dataItem As Core.IModelObject)
			_issues.Add(New Framework.FileValidation.FileValidatorIssue(dataFile, severity, area, problem, screen, dataItem))
		End Sub

		Private _issues As List(Of Framework.FileValidation.FileValidatorIssue)

	End Class
End Namespace
