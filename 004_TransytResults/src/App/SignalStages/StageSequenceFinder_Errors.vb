' Turns the numeric status left by the last run into a translated message. An error code takes
' precedence over a warning, and Nothing means neither is set.
Namespace App.SignalStages
    Partial Class StageSequenceFinder
        Public Function GetStatusMessage() As String
            If ErrNum > 0 Then
                Return GetErrorText(ErrNum)
            ElseIf WarnNum > 0 Then
                Return GetWarningText(WarnNum)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' The parameter hides the field of the same name; any code not listed gives the
        ''' unknown-error text.
        ''' </summary>
        Private Function GetErrorText(ByVal ErrNum As Integer) As String

            Dim aa$

            Select Case ErrNum
                Case 0
                    aa = Localisation.Translator.Translate("There was no error")
                Case 3
                    aa = Localisation.Translator.Translate("Error: All phases are compatible with each other.  In this case you should set up stages manually.")
                Case 4
                    aa = Localisation.Translator.Translate("Error: Property NumberOfPhases has not been set up correctly")
                Case 5
                    aa = Localisation.Translator.Translate("Error: Property NumberOfStages has not been set up correctly")
                Case 6
                    aa = Localisation.Translator.Translate("Error: The amount of internal stack space used has exceeded the maximum available")
                Case Else
                    aa = Localisation.Translator.Translate("Error: Unknown error encountered")
            End Select


            GetErrorText = aa

        End Function

        ''' <summary>
        ''' Code 1 is set on stage overflow in FindPhases, and code 2 on sequence overflow in
        ''' BuildSequences or StoreSequence.
        ''' </summary>
        Private Function GetWarningText(ByVal WarnNum As Integer) As String
            Dim aa$

            Select Case WarnNum
                Case 0
                    aa = Localisation.Translator.Translate("There was no warning")
                Case 1
                    aa = Localisation.Translator.Translate("Warning: The number of stages generated has exceeded the maximum.  (You can increase this maximum by changing your user preferences.) ")
                Case 2
                    aa = Localisation.Translator.Translate("Warning: The number of sequences generated has exceeded the maximum. ")
                Case Else
                    aa = Localisation.Translator.Translate("Warning: Unknown warning encountered")
            End Select


            GetWarningText = aa

        End Function

    End Class
End Namespace
