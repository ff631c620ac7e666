' Keeps the current validation results for one data file and answers questions about them.
' Revalidate gets issues from the shared rule set in ValidatorRulesProvider and adds them to a
' fresh pending IssueSet. It then replaces the current set in one assignment, so readers never see
' a half-filled set. Until the first Revalidate, the current set is empty and Valid is True. The
' shared helpers map a severity to a translated label and a colour for display.
Namespace ValidationResults
    ''' <summary>
    ''' Manages file validation and related issues.
    ''' Maintains a list of the current validation issues.
    ''' </summary>
    Public Class FileValidator

        ''' <summary>
        ''' The checks are independent, but at most one can match. Critical2 is shown as "Last Run",
        ''' and the chosen label is passed through the translator.
        ''' </summary>
        Public Shared Function GetSeverityName(severity As ViewMode) As String

            Dim severityString As String = ""

            If severity = ViewMode.Error2 Then severityString = "Error"
            If severity = ViewMode.Warning Then severityString = "Warning"
            If severity = ViewMode.Information Then severityString = "Info"
            If severity = ViewMode.Critical2 Then severityString = "Last Run"
            If severity = ViewMode.SignalsWarning Then severityString = "Signals Warning"

            Return Localisation.Translator.Translate(severityString)

        End Function

        ''' <summary>
        ''' Warning, Critical2 and SignalsWarning share the label colour. Any severity not listed
        ''' falls back to the default text colour.
        ''' </summary>
        Public Shared Function GetSeverityStyle(severity As ViewMode) As App.Utilities.Colour

            Dim category As App.Utilities.Colour

            If severity = ViewMode.Error2 Then
                category = App.Common.AppState.TitleTextColor
            ElseIf severity = ViewMode.Warning Then
                category = App.Common.AppState.LabelTextColor
            ElseIf severity = ViewMode.Critical2 Then
                category = App.Common.AppState.LabelTextColor
            ElseIf severity = ViewMode.Information Then
                category = App.Common.AppState.HeaderTextColor
            ElseIf severity = ViewMode.SignalsWarning Then
                category = App.Common.AppState.LabelTextColor
            Else
                category = App.Common.AppState.DefaultTextColor
            End If

            Return category

        End Function

        Public Delegate Sub ValidationSucceededHandler()

        ''' <summary>
        ''' Raised from CommitResults after a revalidation finds no Error2 issue, so a pass with
        ''' only warnings still raises it.
        ''' </summary>
        Public Event ValidationSuceeded As ValidationSucceededHandler

        Public ReadOnly Property Valid As Boolean
            Get
                Return validationResults.Valid
            End Get
        End Property

        ''' <summary>
        ''' Errors, Warnings and Informations return the live lists of the current set, which a
        ''' later Revalidate replaces rather than changes. AllIssues builds a new list on each read.
        ''' </summary>
        Public ReadOnly Property Errors As System.Collections.Generic.IList(Of Framework.FileValidation.FileValidatorIssue)
            Get
                Return validationResults.Errors
            End Get
        End Property

        Public ReadOnly Property Warnings As System.Collections.Generic.IList(Of Framework.FileValidation.FileValidatorIssue)
            Get
                Return validationResults.Warnings
            End Get
        End Property

        Public ReadOnly Property Informations As System.Collections.Generic.IList(Of Framework.FileValidation.FileValidatorIssue)
            Get
                Return validationResults.Informations
            End Get
        End Property

        Public ReadOnly Property AllIssues As System.Collections.Generic.IList(Of Framework.FileValidation.FileValidatorIssue)
            Get
                Return validationResults.AllIssues
            End Get
        End Property

        Private _dataFile As Framework.DataFileNS.DataFile
        Private validationResults As IssueSet
        Private tempValidationResults As IssueSet

        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
            _dataFile = dataFileIn
            validationResults = New IssueSet(dataFileIn)
        End Sub

        Public Sub Dispose()
            _dataFile = Nothing
        End Sub

        ''' <summary>
        ''' Returns the one issue IssueSet kept under this exact key, or Nothing.
        ''' </summary>
        Public Function GetIssue(ByVal dataNode As Core.IModelObject) As Framework.FileValidation.FileValidatorIssue
            Return validationResults.GetIssueForNode(dataNode)
        End Function

        ''' <summary>
        ''' Unlike GetIssue, this scans every issue and matches nodes with IsDescendantOf, returning all
        ''' matches ordered errors, warnings, informations.
        ''' </summary>
        Public Function GetIssuesForNode(ByVal dataNode As Core.IModelObject) As System.Collections.Generic.IList(Of Framework.FileValidation.FileValidatorIssue)
            Dim validationResultList As New System.Collections.Generic.List(Of Framework.FileValidation.FileValidatorIssue)()

            ' Each issue's own DataNode is tested here, not the related node that IssueSet keys
            ' by, so results can differ from GetIssue.
            For Each fileValidatorIssue As Framework.FileValidation.FileValidatorIssue In validationResults.Errors
                If Utilities.DataModelUtilities.UtilDataModel.IsDescendantOf(fileValidatorIssue.DataNode, dataNode) Then
                    validationResultList.Add(fileValidatorIssue)
                End If
            Next

            For Each fileValidatorIssue As Framework.FileValidation.FileValidatorIssue In validationResults.Warnings
                If Utilities.DataModelUtilities.UtilDataModel.IsDescendantOf(fileValidatorIssue.DataNode, dataNode) Then
                    validationResultList.Add(fileValidatorIssue)
                End If
            Next

            For Each fileValidatorIssue As Framework.FileValidation.FileValidatorIssue In validationResults.Informations
                If Utilities.DataModelUtilities.UtilDataModel.IsDescendantOf(fileValidatorIssue.DataNode, dataNode) Then
                    validationResultList.Add(fileValidatorIssue)
                End If
            Next

            Return validationResultList
        End Function

        Public Function Run(ByVal silent As Boolean) As Boolean
            ' The action text is the translated "run {0}" filled in with the application title, so
            ' the refusal message says the application cannot be run.
            Return CanProceed(silent, String.Format(Localisation.Translator.Translate("run {0}"), My.Application.Info.Title))
        End Function

        ''' <summary>
        ''' Only errors block, since warnings and informations leave Valid True. When silent, the
        ''' result is returned without showing the message box.
        ''' </summary>
        Public Function CanProceed(ByVal silent As Boolean, ByVal actionDescription As String) As Boolean
            If Not Valid Then
                If Not silent Then
                    MsgBox(String.Format(Localisation.Translator.Translate("Cannot {0} because there are errors in the data - see the Errors and Warnings screen."), actionDescription), MsgBoxStyle.Exclamation, My.Application.Info.Title)
                End If
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Pending results are reset first so that issues from an earlier pass never carry over.
        ''' Adding each issue through IssueSet numbers them 1, 2, 3 in the order the rules return
        ''' them.
        ''' </summary>
        Public Sub Revalidate(ByVal unselectAll As Boolean, ByVal lastItem As Object)
            ResetPendingResults()

            For Each fileValidatorIssue As Framework.FileValidation.FileValidatorIssue In ValidatorRulesProvider.FileValidatorRules.Validate(_dataFile, unselectAll, lastItem)
                tempValidationResults.Add(fileValidatorIssue)
            Next

            CommitResults()
            App.Common.AppState.StatusManager.ResetStatus()
        End Sub

        Private Sub ResetPendingResults()
            tempValidationResults = New IssueSet(_dataFile)
        End Sub

        ''' <summary>
        ''' The pending set becomes current without being copied, so ResetPendingResults must create
        ''' a new one before the next pass, which Revalidate does.
        ''' </summary>
        Private Sub CommitResults()
            validationResults = tempValidationResults

            If validationResults.Valid Then
                RaiseEvent ValidationSuceeded()
            End If
        End Sub

    End Class
End Namespace
