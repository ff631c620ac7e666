' A first-run wizard form that loads the current application settings into its controls, steps the
' user through four panels, and writes the controls back to the shared settings object when Finish
' is pressed. The constructor translates the form and fills the application title into its labels,
' loads the controls with DisplayInitialSettings, then shows panel 0. Prev and Next change
' inumCurrentPanel and call ChangeVisiblePanel, the one place that decides which panel and which
' buttons are shown. The country buttons only change controls; App.Startup.AppState.settings is
' assigned only in FinalSave, and Cancel closes the form without calling it.
Imports Framework.Utilities.App_Options
Imports TRANSYT.Utilities

Namespace TRANSYT_GUI.Forms
''' <summary>
''' A wizard to prompt a first time user for simple options and demonstrate the advanced options.
''' </summary>
Friend Class frmWelcomeWizard

    ''' <summary>
    ''' Which panel is currently displayed.
    ''' </summary>
    Dim inumCurrentPanel As Integer

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Localisation.Translator.TranslateFormAndComponents(Me, components)
        ' Translation runs before the String.Format calls below, so the title is placed into the
        ' translated text; text with no {0} placeholder comes back unchanged, but a stray brace
        ' would make String.Format throw a FormatException.
        Me.Text = My.Application.Info.Title

        Me.Label7.Text = String.Format(Label7.Text, My.Application.Info.Title)
        Me.lblAdvanceBasicTitle.Text = String.Format(lblAdvanceBasicTitle.Text, My.Application.Info.Title)

        Label10.Text = String.Format(Label10.Text, My.Application.Info.Title)
        Label13.Text = String.Format(Label13.Text, My.Application.Info.Title)
        Label15.Text = String.Format(Label15.Text, My.Application.Info.Title)
        ToolTip1.ToolTipTitle = String.Format(ToolTip1.ToolTipTitle, My.Application.Info.Title)

        ' Controls are filled before any panel is shown; DisplayInitialSettings throws
        ' NotImplementedException on an unrecognised enum value, which makes construction fail.
        DisplayInitialSettings()

        ' Start on the welcome panel, where ChangeVisiblePanel disables Prev.
        inumCurrentPanel = 0
        ChangeVisiblePanel()

    End Sub

    ''' <summary>
    ''' Change the visible panel based on which panel is meant to be displayed.
    ''' </summary>
    Private Sub ChangeVisiblePanel()

        ' Hide every panel first, so exactly one is visible after the branch below.
        pnlBasicAdvanced.Visible = False
        pnlCountry.Visible = False
        pnlLibraryFiles.Visible = False
        pnlWelcome.Visible = False

        ' All panels are stacked at pnlCountry's position, so the visible one appears in the same
        ' place whatever its position in the designer.
        pnlBasicAdvanced.Location = pnlCountry.Location
        pnlLibraryFiles.Location = pnlCountry.Location
        pnlWelcome.Location = pnlCountry.Location

        ' Reset the buttons to their middle-page state on every call, so changes made for the
        ' first or last panel do not carry over to the next one shown.
        btnNext.Enabled = True
        btnNext.Visible = True
        btnPrev.Enabled = True
        btnFinish.Visible = False

        ' Finish is moved on top of Next, so on the last panel it appears where Next was.
        btnFinish.Location = btnNext.Location

        ' Panel 0 disables Prev and panel 3 hides Next and shows Finish; panels 1 and 2 keep the
        ' defaults set above.
        If inumCurrentPanel = 0 Then
            pnlWelcome.Visible = True
            btnPrev.Enabled = False
        ElseIf inumCurrentPanel = 1 Then
            pnlBasicAdvanced.Visible = True
        ElseIf inumCurrentPanel = 2 Then
            pnlCountry.Visible = True
        ElseIf inumCurrentPanel = 3 Then
            pnlLibraryFiles.Visible = True
            btnNext.Enabled = False
            btnNext.Visible = False
            btnFinish.Visible = True
        Else
            ' Any index outside 0 to 3, such as -1 or 4, is reset to 0 and the method calls itself
            ' once to show the welcome panel.
            inumCurrentPanel = 0
            ChangeVisiblePanel()
        End If

    End Sub

    ''' <summary>
    ''' Set the screen's options with the values that are currently set.
    ''' Don't forget to change DisplayInitialSettings() when adding a new feature.
    ''' </summary>
    Private Sub DisplayInitialSettings()

        If App.Startup.AppState.settings.AdvancedModeByDefault Then
            optAdvanced.Checked = True
        Else
            optBasic.Checked = True
        End If

        If App.Startup.AppState.settings.USTerminology Then
            Me.optUS.Checked = True
        Else
            Me.optBritish.Checked = True
        End If

        ' A stored value outside the two known sides throws, so the wizard cannot open on an
        ' unknown value.
        Select Case App.Startup.AppState.settings.DefaultDrivingSide
            Case EnumDefaultDrivingSide.DriveOnRight
                optRight.Checked = True
            Case EnumDefaultDrivingSide.DriveOnLeft
                optLeft.Checked = True
            Case Else
                Throw New NotImplementedException("Unknown driving side.")
        End Select

        ' Checking one of these radio buttons raises CheckedChanged, so SignalTerminologyChanged
        ' may rename the phase and stage group boxes while the form is still being constructed.
        Select Case App.Startup.AppState.settings.PhaseStageNames
            Case App_Options_TRANSYT.EnumPhaseStageNames.PhaseToPhaseAndStageToStage
                radioBtnPhaseAndStage.Checked = True
            Case App_Options_TRANSYT.EnumPhaseStageNames.PhaseToSignalGroupAndStageToPhase
                radioBtnSignalGroupAndStage.Checked = True
            Case App_Options_TRANSYT.EnumPhaseStageNames.PhaseToSignalGroup
                radioBtnSignalGroupAndPhase.Checked = True
            Case Else
                Throw New NotImplementedException("Unknown localisation value for phase and stage.")
        End Select

        ' These values are copied as they are, and FinalSave copies them back the same way.
        txtCostUnit.Text = App.Startup.AppState.settings.CostUnit
        chkSCATSSplitTime.Checked = App.Startup.AppState.settings.SCATSSplitTime
        chkShowTxCValue.Checked = App.Startup.AppState.settings.ShowTxValues
        chkUseChileanPDM.Checked = App.Startup.AppState.settings.EnableChileanPdmOption
        txtLibraryFiles.Text = App.Startup.AppState.settings.LibraryFileFolderPath

        Select Case App.Startup.AppState.settings.PhaseIDFormat
            Case PhaseStageDisplayFormat.Numbers
                radioBtnPhaseNumber.Checked = True
            Case PhaseStageDisplayFormat.Letters
                radioBtnPhaseLetters.Checked = True
            Case Else
                Throw New NotImplementedException("Unknown Phase ID type")
        End Select

        Select Case App.Startup.AppState.settings.StageIDFormat
            Case PhaseStageDisplayFormat.Numbers
                radioBtnStagesIDNumber.Checked = True
            Case PhaseStageDisplayFormat.Letters
                radioBtnStagesIDLetters.Checked = True
            Case Else
                Throw New NotImplementedException("Unknown Stage ID type")
        End Select


    End Sub

    ''' <summary>
    ''' Save the settings according to the options set by the user.
    ''' Don't forget to update DisplayInitialSettings() and Save() when adding a new feature.
    ''' </summary>
    Private Sub FinalSave()

        ' Each block here reverses a block of DisplayInitialSettings, so a field added to one must
        ' be added to the other.
        App.Startup.AppState.settings.AdvancedModeByDefault = Me.optAdvanced.Checked

        If Me.optLeft.Checked Then
            App.Startup.AppState.settings.DefaultDrivingSide = EnumDefaultDrivingSide.DriveOnLeft
        Else
            App.Startup.AppState.settings.DefaultDrivingSide = EnumDefaultDrivingSide.DriveOnRight
        End If

        If Me.optBritish.Checked Then
            App.Startup.AppState.settings.USTerminology = False
        Else
            App.Startup.AppState.settings.USTerminology = True
        End If

        ' If none of the three buttons is checked, PhaseStageNames keeps its previous value.
        If radioBtnPhaseAndStage.Checked Then
            App.Startup.AppState.settings.PhaseStageNames = App_Options_TRANSYT.EnumPhaseStageNames.PhaseToPhaseAndStageToStage
        ElseIf radioBtnSignalGroupAndPhase.Checked Then
            App.Startup.AppState.settings.PhaseStageNames = App_Options_TRANSYT.EnumPhaseStageNames.PhaseToSignalGroup
        ElseIf radioBtnSignalGroupAndStage.Checked Then
            App.Startup.AppState.settings.PhaseStageNames = App_Options_TRANSYT.EnumPhaseStageNames.PhaseToSignalGroupAndStageToPhase
        End If

        App.Startup.AppState.settings.CostUnit = txtCostUnit.Text
        App.Startup.AppState.settings.SCATSSplitTime = chkSCATSSplitTime.Checked
        App.Startup.AppState.settings.ShowTxValues = chkShowTxCValue.Checked
        App.Startup.AppState.settings.EnableChileanPdmOption = chkUseChileanPDM.Checked
        App.Startup.AppState.settings.LibraryFileFolderPath = txtLibraryFiles.Text

        ' Letters is stored only when the letters button is checked; any other state stores
        ' Numbers. The stage format below follows the same rule.
        If Me.radioBtnPhaseLetters.Checked Then
            App.Startup.AppState.settings.PhaseIDFormat = PhaseStageDisplayFormat.Letters
        Else
            App.Startup.AppState.settings.PhaseIDFormat = PhaseStageDisplayFormat.Numbers
        End If

        If Me.radioBtnStagesIDLetters.Checked Then
            App.Startup.AppState.settings.StageIDFormat = PhaseStageDisplayFormat.Letters
        Else
            App.Startup.AppState.settings.StageIDFormat = PhaseStageDisplayFormat.Numbers
        End If

        ' Save is called only after every field is assigned, so it sees the full set of choices.
        App.Startup.AppState.settings.Save()
    End Sub

    ''' <summary>
    ''' Restore any country-style default settings
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub SetUKdefaults(sender As Object, e As EventArgs) Handles btnUK.Click
        ' The country buttons change only the controls; nothing reaches the settings until Finish
        ' runs FinalSave. The UK preset is left-hand driving, British terms, the pound sign,
        ' letters for phases and numbers for stages.
        optLeft.Checked = True
        optBritish.Checked = True
        radioBtnPhaseAndStage.Checked = True
        txtCostUnit.Text = "£"

        radioBtnPhaseLetters.Checked = True
        radioBtnPhaseNumber.Checked = False
        radioBtnStagesIDLetters.Checked = False
        radioBtnStagesIDNumber.Checked = True

        chkUseChileanPDM.Checked = False
    End Sub

    ''' <summary>
    ''' Restore any country-style default settings
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub SetUSAdefaults(sender As Object, e As EventArgs) Handles btnUSA.Click
        ' The USA preset is right-hand driving with US terms and reverses the UK ID formats:
        ' numbers for phases and letters for stages.
        optRight.Checked = True
        optUS.Checked = True
        radioBtnPhaseAndStage.Checked = True
        txtCostUnit.Text = "$"

        radioBtnPhaseLetters.Checked = False
        radioBtnPhaseNumber.Checked = True
        radioBtnStagesIDLetters.Checked = True
        radioBtnStagesIDNumber.Checked = False

        chkUseChileanPDM.Checked = False
    End Sub

    ''' <summary>
    ''' Restore any country-style default settings
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub SetChiledefaults(sender As Object, e As EventArgs) Handles btnChile.Click
        ' The Chile preset uses the UK ID formats and British terms but right-hand driving, and it
        ' is the only preset that turns on the Chilean PDM option.
        optRight.Checked = True
        optBritish.Checked = True
        radioBtnPhaseAndStage.Checked = True
        txtCostUnit.Text = "CLP$"

        radioBtnPhaseLetters.Checked = True
        radioBtnPhaseNumber.Checked = False
        radioBtnStagesIDLetters.Checked = False
        radioBtnStagesIDNumber.Checked = True

        chkUseChileanPDM.Checked = True
    End Sub

    ''' <summary>
    ''' Move back a page.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnPrev_Click(sender As Object, e As EventArgs) Handles btnPrev.Click
        ' Prev is disabled on panel 0, so this does not normally go below 0; ChangeVisiblePanel
        ' would reset -1 to 0 if it did.
        inumCurrentPanel -= 1
        ChangeVisiblePanel()
    End Sub

    ''' <summary>
    ''' Move on 1 page
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        ' Next is hidden on panel 3, so this does not normally go past 3.
        inumCurrentPanel += 1
        ChangeVisiblePanel()
    End Sub

    ''' <summary>
    ''' Save and exit
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnFinish_Click(sender As Object, e As EventArgs) Handles btnFinish.Click
        ' The settings are assigned and saved before the form closes, while the controls still
        ' hold the user's choices.
        FinalSave()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel and exit
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Closing here skips FinalSave, so changes made in the wizard are dropped.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Open browse file dialog so as to enable users to choose the folder containing model libraries.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnBrowseLibraryFolder_Click(sender As Object, e As EventArgs) Handles btnBrowseLibraryFolder.Click
        ' The dialog opens at the folder already in the text box; if the user cancels, the text
        ' box keeps its value.
        FolderBrowserDialog1.SelectedPath = txtLibraryFiles.Text
        FolderBrowserDialog1.ShowNewFolderButton = True

        If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then txtLibraryFiles.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    ''' <summary>
    ''' Change the name of the labels to be consistent with the the options
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub SignalTerminologyChanged(sender As Object, e As EventArgs) Handles radioBtnPhaseAndStage.CheckedChanged, radioBtnSignalGroupAndPhase.CheckedChanged, radioBtnSignalGroupAndStage.CheckedChanged
        ' The sender tells which of the three buttons raised the event; for example,
        ' radioBtnSignalGroupAndPhase labels the groups "Signal Group" and "Phase".
        If sender Is radioBtnPhaseAndStage Then
            Me.grpPhases.Text = "Phase"
            Me.grpStages.Text = "Stage"
        ElseIf sender Is radioBtnSignalGroupAndPhase Then
            Me.grpPhases.Text = "Signal Group"
            Me.grpStages.Text = "Phase"
        ElseIf sender Is radioBtnSignalGroupAndStage Then
            Me.grpPhases.Text = "Signal Group"
            Me.grpStages.Text = "Stage"
        End If
    End Sub
End Class
End Namespace
