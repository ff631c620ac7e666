' Holds the immutable name and default flag of one stored window layout; ToString appends a
' translated [Default] tag for display in lists.
Imports Framework.DataFileNS
Imports Localisation

Namespace FrameworkGui.DataFileNS


Public Class WindowLayout
	Public ReadOnly Name As String
	Public ReadOnly IsDefault As Boolean


	Public Overrides Function ToString() As String
		Dim str As String = Name
		If IsDefault Then
			str &= " " & Translator.Translate("[Default]")
		End If
		Return str
	End Function

	Public Sub New(ByVal nameIn As String, ByVal defaultIn As Boolean)
		Name = nameIn
		IsDefault = defaultIn
	End Sub
End Class
End Namespace
