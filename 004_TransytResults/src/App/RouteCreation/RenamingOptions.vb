' Holds the choices for one renaming action and derives two strings from them. The window title is
' chosen by the first included object type in a fixed priority order. The validation message is
' empty when the options are usable.
Namespace App.RouteCreation
	Public Class RenamingOptions
		Property IncludeNodes As Boolean
		Property IncludeControllers As Boolean
		Property IncludeLinkIds As Boolean
		Property IncludeArmIds As Boolean
		Property IncludePedestrianCrossings As Boolean
		Property Scope As RenamingScope
		Property UseRoundaboutMode As Boolean
		Property SelectionRenamingPrefix As String
		Property ParentForNaming As RenamingItemType
		Property UseCompassNamingMode As Boolean
		Property AddMovementsToTrafficStreams As Boolean

		''' <summary>
		''' Returns a window header depending on what is being renamed
		''' </summary>
		Public Function GetActionTitle() As String
			Dim sRet As String
			' The checks run in priority order, so when several types are included only the first
			' one decides the title. For example, with IncludeArmIds and IncludeLinkIds both set,
			' the title is the arms one.
			If Me.IncludeNodes Then
				sRet = Localisation.Translator.Translate("Rename Nodes")
			ElseIf Me.IncludeControllers Then
				sRet = Localisation.Translator.Translate("Rename Controller Streams")
			ElseIf Me.IncludeArmIds Then
				sRet = Localisation.Translator.Translate("Rename Arms")
			ElseIf Me.IncludeLinkIds Then
				sRet = Localisation.Translator.Translate("Rename Links")
			ElseIf Me.IncludePedestrianCrossings Then
				sRet = Localisation.Translator.Translate("Rename Pedestrain Crossings")
			Else
				sRet = "Rename items"
			End If
			GetActionTitle = sRet
		End Function

		''' <summary>
		''' Returns an information text describing what is required
		''' </summary>
		Public Function GetValidationMessage() As String

			' Setting either AddMovementsToTrafficStreams or UseRoundaboutMode skips both checks,
			' so those modes pass with no object type and an UNSPECIFIED parent.
			If Not Me.AddMovementsToTrafficStreams And Not UseRoundaboutMode Then
				If Not (Me.IncludeArmIds Or Me.IncludeControllers Or Me.IncludeLinkIds Or Me.IncludeNodes Or Me.IncludePedestrianCrossings) Then
					Return Localisation.Translator.Translate("No object type selected")
				End If

				If Me.ParentForNaming = RenamingItemType.UNSPECIFIED Then
					Return Localisation.Translator.Translate("No naming method selected")
				End If

			End If

			' An empty string means no check failed; any non-empty value is the message from the
			' first failing check.
			Return String.Empty

		End Function

	End Class
End Namespace
