Namespace ValidationResults
	''' <summary>
	''' File validation rules, used to determine what validations are done by the FileValidator.
	''' </summary>
	Friend Class ValidatorRulesProvider

		''' <summary>
		''' Singleton instance representing rules for validation. May be accessed from plugins to change rule-set used.
		''' </summary>
		Public Shared Property FileValidatorRules As DataFileValidator = New DataFileValidator()

	End Class
End Namespace
