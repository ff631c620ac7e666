' Shows and edits the flow overlay settings of a TRANSYT network view: which arrows to draw, local
' or wide-area matrix filters, colouring, labels and box width. Load and each refresh run
' LoadOptionsIntoControls, which copies the view's ViewSettings into the controls, fills the
' matrix and location lists, and sets which panels are enabled. User changes go through the
' handlers into _graphicsSettings, then UpdateOverlay writes the list picks and box width and
' recalculates the diagram. Two flags, suspendedCheckBox_ and updatingfiller_, keep handlers from
' redrawing while the code itself is setting controls. The actual and lost arrow styles can prompt
' the user to switch on path segment results, and closing the form switches that option off.
Namespace FlowOverlay
Partial Friend Class frmFlowOptions
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Every network lookup in this form goes through this property.
    ''' </summary>
    Public ReadOnly Property DataFileTransyt() As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return Me.dataFile
        End Get
    End Property
    ''' <summary>
    ''' Returns netconData_ as the TRANSYT view type.
    ''' </summary>
    Public ReadOnly Property NetconDataTransyt() As App.Views.TransytNetconView
        Get
            Return Me.netconData_
        End Get
    End Property


    ''' <summary>
    ''' Only stores the view and wires events; the controls get their values later, in the Load
    ''' handler.
    ''' </summary>
    Public Sub New(ByVal netconDataIn As App.Views.TransytNetconView)
        MyBase.New(netconDataIn.DataFile)

        Me.netconData_ = netconDataIn
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Deal with any translations
        Localisation.Translator.TranslateFormAndComponents(Me, components)
        ' Add any initialization after the InitializeComponent() call.
        MdiParent = Nothing
        ' Both matrix lists share one handler, which uses the sender to pick which from and to
        ' lists to refill.
        AddHandler Me.cmbLocalMatrix.SelectedIndexChanged, AddressOf Me.cmbMatrix_SelectedIndexChanged
        AddHandler Me.cmbWAMatrix.SelectedIndexChanged, AddressOf Me.cmbMatrix_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Holds the view passed to the constructor; NetconDataTransyt exposes it as a
    ''' TransytNetconView, and UpdateOverlay recalculates its diagram.
    ''' </summary>
    Private netconData_ As DiagramRendering.NetconDataBase
    ''' <summary>
    ''' True for the whole of LoadOptionsIntoControls, so that no handler writes settings or redraws
    ''' while the controls are being set from those same settings.
    ''' </summary>
    Private suspendedCheckBox_ As Boolean

#Region "Settings form visibility"

    ''' <summary>
    ''' The view's settings, set in LoadOptionsIntoControls; handlers write user choices into it and
    ''' UpdateOverlay reads it back.
    ''' </summary>
    Private _graphicsSettings As ViewSettings
    ''' <summary>
    ''' Set True the first time UpdateOverlay finds path segment results off under actual or lost
    ''' arrows, whatever the user answers, so the prompt shows at most once per form.
    ''' </summary>
    Private bDoubleWidthBoxAlert As Boolean = False
    ''' <summary>
    ''' True while the matrix and location lists are being filled, so that selection changes made by
    ''' the code do not redraw the overlay.
    ''' </summary>
    Private updatingfiller_ As Boolean

#End Region

#Region "Form events"
    Private Sub frmFlowOptions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close, so path segment results end up off even if the prompt in
        ' UpdateOverlay switched them on.
        Me.DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.CalculatePathSegmentResults.Value = False
    End Sub

    ''' <summary>
    ''' The controls hold no settings until this first load.
    ''' </summary>
    Private Sub frmFlowOptions_Load(sender As Object, e As EventArgs) Handles Me.Load

        Me.LoadOptionsIntoControls()

    End Sub

#End Region

#Region "User interface"

    Protected Overrides Sub OnRefresh(ByVal workspaceIn As Boolean, ByVal objIn As Object)
        MyBase.OnRefresh(workspaceIn, objIn)

        ' Reloading on refresh puts the controls back in step with the view's settings and the
        ' network's current matrices.
        Me.LoadOptionsIntoControls()
    End Sub

    Public Sub LoadOptionsIntoControls()

        ' With no view nothing is loaded, and the suspend flag is left as it was.
        If Not Me.NetconDataTransyt Is Nothing Then

            ' Suspend updates, while we set everything to the correct state
            Me.suspendedCheckBox_ = True

            ' Set the selected graphics options
            Me._graphicsSettings = Me.NetconDataTransyt.GraphicsOptionsTransyt

            ' Initialize radiobuttons and checboxes according to _graphicSettings
            Select Case Me._graphicsSettings.ArrowStyle
                ' An arrow style outside these five cases leaves every button as it was.
                Case ViewSettings.ArrowStyleKind.Option0 : Me.optNone.Checked = True
                Case ViewSettings.ArrowStyleKind.Option1 : Me.optDemand.Checked = True
                Case ViewSettings.ArrowStyleKind.Option2 : Me.optDemandScaled.Checked = True
                Case ViewSettings.ArrowStyleKind.Option3 : Me.optActual.Checked = True
                Case ViewSettings.ArrowStyleKind.Option4 : Me.optLost.Checked = True
            End Select
            ' Each radio button below is checked only when its setting equals that button's value;
            ' for example, a view mode other than these two leaves both optLocal and optWide
            ' unchecked.
            Me.chkUseFilters.Checked = Me._graphicsSettings.Options.IsVisible
            Me.optLocal.Checked = Me._graphicsSettings.Options.ViewMode = DisplayOptions.ViewModeKind.Option0
            Me.optWide.Checked = Me._graphicsSettings.Options.ViewMode = DisplayOptions.ViewModeKind.Option1
            Me.optColourOrigin.Checked = Me._graphicsSettings.Options.ColorScheme = DisplayOptions.ColorSchemeKind.Option0
            Me.optColourDest.Checked = Me._graphicsSettings.Options.ColorScheme = DisplayOptions.ColorSchemeKind.Option1
            Me.optColourNone.Checked = Me._graphicsSettings.Options.ColorScheme = DisplayOptions.ColorSchemeKind.Option2
            Me.optBoxes.Checked = Me._graphicsSettings.Options.LabelMode = DisplayOptions.LabelModeKind.Option0
            Me.optBandwidth.Checked = Me._graphicsSettings.Options.LabelMode = DisplayOptions.LabelModeKind.Option1

            ' The box width is kept in the file's graphics options, not in _graphicsSettings.
            Me.sldOverlayBoxWidth.ValueIn = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value
            ' FillMatrices reads ViewMode and the stored texts from _graphicsSettings, so it has
            ' to run after that field is set.
            Me.FillMatrices()

            ' Update the state of the filter and width boxes
            Me.UpdateFiltersAndValues()

            ' And unsuspend UI feedback
            Me.suspendedCheckBox_ = False

        End If

    End Sub

    ''' <summary>
    ''' Fills the local and wide-area matrix lists with the matrix IDs and picks the matrix, from
    ''' and to locations the settings hold for the shown kind of matrix, or the first entries.
    ''' </summary>
    Private Sub FillMatrices()
        ' Blocks redraws from the selection changes below; FillLocations keeps this True because
        ' it restores the value it found.
        Me.updatingfiller_ = True

        Dim network = Me.DataFileTransyt.TransytData.Network
        Dim options As DisplayOptions = Me._graphicsSettings.Options
        ' The settings store one matrix and one from and to pair, and ViewMode says which kind of
        ' matrix they belong to.
        Dim isLocal As Boolean = options.ViewMode = DisplayOptions.ViewModeKind.Option0

        Me.cmbLocalMatrix.Items.Clear()
        For Each matrix As TRANSYTDataModel.TRANSYTData.ODMatrix In network.ODMatrices.ODMatrixs
            Me.cmbLocalMatrix.Items.Add(DirectCast(matrix, Core.IUniquelyIdentified).UniqueID.Value)
        Next
        Me.cmbWAMatrix.Items.Clear()
        For Each matrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix In network.AssignmentMatrices.AssignmentMatrixs
            Me.cmbWAMatrix.Items.Add(matrix.UniqueID.Value)
        Next

        ' Only the list for the stored kind gets the stored matrix; for example, in wide-area mode
        ' with PrimaryText "A3", the local list falls to its first entry and the wide-area list
        ' picks "A3" if it is listed.
        Me.SelectText(Me.cmbLocalMatrix, If(isLocal, options.PrimaryText, Nothing))
        Me.SelectText(Me.cmbWAMatrix, If(isLocal, Nothing, options.PrimaryText))
        ' Changing a selection above may already have refilled these lists through
        ' cmbMatrix_SelectedIndexChanged; calling here also fills them when a matrix list is empty
        ' and SelectText returned early.
        Me.FillLocations(Me.cmbLocalMatrix)
        Me.FillLocations(Me.cmbWAMatrix)
        ' The other from and to pair stays on "All", as FillLocations left it.
        If isLocal Then
            Me.SelectText(Me.cmbFrom, options.SecondaryText)
            Me.SelectText(Me.cmbTo, options.TertiaryText)
        Else
            Me.SelectText(Me.cmbFromWA, options.SecondaryText)
            Me.SelectText(Me.cmbToWA, options.TertiaryText)
        End If

        Me.updatingfiller_ = False
    End Sub

    ''' <summary>
    ''' Refills the from and to lists of the matrix list that changed, then redraws the overlay
    ''' unless the lists are being loaded.
    ''' </summary>
    Private Sub cmbMatrix_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The location lists are refilled even during a load; only the redraw is held back.
        Me.FillLocations(DirectCast(sender, ComboBox))
        If Not (Me.suspendedCheckBox_ Or Me.updatingfiller_) Then
            UpdateOverlay()
        End If
    End Sub

    ''' <summary>
    ''' The from and to lists of a matrix list hold an "All" entry first, which the settings store
    ''' as an empty string, then the location IDs of the picked matrix.
    ''' </summary>
    Private Sub FillLocations(ByVal matrixList As ComboBox)
        ' Saving and restoring the flag keeps it True when this runs inside FillMatrices, and back
        ' to False after a user change, so that the caller's check can redraw.
        Dim wasUpdating As Boolean = Me.updatingfiller_
        Me.updatingfiller_ = True

        ' Any list other than cmbLocalMatrix is treated as the wide-area one.
        Dim isLocal As Boolean = matrixList Is Me.cmbLocalMatrix
        Dim fromList As ComboBox = If(isLocal, Me.cmbFrom, Me.cmbFromWA)
        Dim toList As ComboBox = If(isLocal, Me.cmbTo, Me.cmbToWA)
        fromList.Items.Clear()
        toList.Items.Clear()
        ' "All" is always at index 0; UpdateOverlay stores index 0 as an empty string, whatever
        ' the translated text is.
        fromList.Items.Add(Localisation.Translator.Translate("All"))
        toList.Items.Add(Localisation.Translator.Translate("All"))

        ' SelectedItem is Nothing when the matrix list is empty; the location lists then keep only
        ' "All" unless some matrix has a matching ID.
        Dim matrixId As String = If(matrixList.SelectedItem Is Nothing, "", matrixList.SelectedItem.ToString())
        Dim network = Me.DataFileTransyt.TransytData.Network
        Dim locationIds As New List(Of String)
        If isLocal Then
            For Each matrix As TRANSYTDataModel.TRANSYTData.ODMatrix In network.ODMatrices.ODMatrixs
                ' Every matrix with a matching ID adds its locations, so matrices that share an ID
                ' give a combined list, possibly with repeated entries.
                If DirectCast(matrix, Core.IUniquelyIdentified).UniqueID.Value = matrixId Then
                    locationIds.AddRange(matrix.Locations.Locations.Select(Function(location) location.UniqueID.Value))
                End If
            Next
        Else
            For Each matrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix In network.AssignmentMatrices.AssignmentMatrixs
                If matrix.UniqueID.Value = matrixId Then
                    locationIds.AddRange(matrix.Locations.Locations.Select(Function(location) location.UniqueID.Value))
                End If
            Next
        End If
        For Each locationId As String In locationIds
            fromList.Items.Add(locationId)
            toList.Items.Add(locationId)
        Next
        ' Index 0 always exists because of the "All" entry, even when no location was added.
        fromList.SelectedIndex = 0
        toList.SelectedIndex = 0

        Me.updatingfiller_ = wasUpdating
    End Sub

    ''' <summary>
    ''' Picks the entry with the given text, or the first entry when the text is empty or not
    ''' listed.
    ''' </summary>
    Private Sub SelectText(ByVal list As ComboBox, ByVal text As String)
        ' An empty list keeps its selection state unchanged.
        If list.Items.Count = 0 Then Return
        ' For example, with items "All", "L1", "L2": text "L2" gives 2, an empty text gives -1,
        ' and a text not listed gives -1 from IndexOf.
        Dim index As Integer = If(String.IsNullOrEmpty(text), -1, list.Items.IndexOf(text))
        ' Raising -1 to 0 selects the first entry.
        list.SelectedIndex = Math.Max(index, 0)
    End Sub

    ''' <summary>
    ''' Update whether the filter and width boxes are enabled
    ''' </summary>
    Private Sub UpdateFiltersAndValues()

        ' optNone stands for ArrowStyle Option0, so with no arrows the demand panel and width
        ' slider are greyed.
        Me.pnlDemandByPath.Enabled = Not Me.optNone.Checked
        Me.pnlFilters.Enabled = Me.chkUseFilters.Checked
        Me.pnlFilterLocal.Enabled = Me.optLocal.Checked
        Me.pnlFilterWA.Enabled = Me.optWide.Checked
        Me.sldOverlayBoxWidth.Enabled = Not Me.optNone.Checked

        ' Actual and lost arrows allow only the local matrix.
        If Me.optActual.Checked Or Me.optLost.Checked Then
            'Demand by path and wide area matrices are set and will not be translated and run in Transyt.
            Me.optLocal.Checked = True
            ' If optLocal was not already checked, this raises its CheckedChanged; outside a load
            ' that stores the local view mode and runs UpdateOverlay again.
            Me.optWide.Enabled = False
        Else
            'If optNone or optDemand selected then wide-area matrices are an option.
            Me.optWide.Enabled = True
        End If

        'Disable the widearea option if no widearea matrices.
        If Me.DataFileTransyt.TransytData.Network.AssignmentMatrices.AssignmentMatrixs.Count = 0 Then
            ' This overrides the line above: without assignment matrices, wide-area stays off for
            ' every arrow style.
            Me.optWide.Enabled = False
        End If
        'Disable the Wide-area label if no wide-area matrices.
        Me.Label4.Enabled = Me.optWide.Enabled

    End Sub
    ''' <summary>
    ''' Writes the list picks and box width into the settings, then recalculates the diagram so it
    ''' redraws with them; every user change ends here.
    ''' </summary>
    Private Sub UpdateOverlay()

        ' Runs first so that a switch forced to local for actual or lost arrows is in place before
        ' optLocal is read below.
        Me.UpdateFiltersAndValues()

        ' Update graphics settings
        Me._graphicsSettings.Options.IsVisible = Me.chkUseFilters.Checked

        'These two mutually exclusive options should be set independently.
        If Me.optLocal.Checked Then
            ' Only the pair for the current mode is written, and an empty list keeps the old
            ' stored value.
            If Me.cmbLocalMatrix.SelectedItem IsNot Nothing Then Me._graphicsSettings.Options.PrimaryText = Me.cmbLocalMatrix.SelectedItem.ToString
            If Me.cmbFrom.SelectedItem IsNot Nothing Then Me._graphicsSettings.Options.SecondaryText = Me.cmbFrom.SelectedItem.ToString
            If Me.cmbTo.SelectedItem IsNot Nothing Then Me._graphicsSettings.Options.TertiaryText = Me.cmbTo.SelectedItem.ToString
            ' For example, with "All" picked in cmbFrom, the line above stores the translated
            ' "All" text and this line replaces it with an empty string, which SelectText later
            ' maps back to index 0.
            If Me.cmbFrom.SelectedItem IsNot Nothing And Me.cmbFrom.SelectedIndex = 0 Then Me._graphicsSettings.Options.SecondaryText = ""
            If Me.cmbTo.SelectedItem IsNot Nothing And Me.cmbTo.SelectedIndex = 0 Then Me._graphicsSettings.Options.TertiaryText = ""

        Else
            If Me.cmbWAMatrix.SelectedItem IsNot Nothing Then Me._graphicsSettings.Options.PrimaryText = Me.cmbWAMatrix.SelectedItem.ToString
            If Me.cmbFromWA.SelectedItem IsNot Nothing Then Me._graphicsSettings.Options.SecondaryText = Me.cmbFromWA.SelectedItem.ToString
            If Me.cmbToWA.SelectedItem IsNot Nothing Then Me._graphicsSettings.Options.TertiaryText = Me.cmbToWA.SelectedItem.ToString
            If Me.cmbFromWA.SelectedItem IsNot Nothing And Me.cmbFromWA.SelectedIndex = 0 Then Me._graphicsSettings.Options.SecondaryText = ""
            If Me.cmbToWA.SelectedItem IsNot Nothing And Me.cmbToWA.SelectedIndex = 0 Then Me._graphicsSettings.Options.TertiaryText = ""
        End If

        'save values
        Me.NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value = Me.sldOverlayBoxWidth.ValueIn

        ' Recalculating comes after all settings are written so the diagram is built from the new
        ' values.
        Me.netconData_.DiagramDataInternal.World.Recalculate()

        ' Option3 and Option4 are the styles set by optActual and optLost.
        If ((Me._graphicsSettings.ArrowStyle = ViewSettings.ArrowStyleKind.Option3) Or (Me._graphicsSettings.ArrowStyle = ViewSettings.ArrowStyleKind.Option4)) Then
            ' ColorScheme Option2 is what optColourNone sets, and with it no path segment results
            ' are asked for.
            If Me._graphicsSettings.Options.ColorScheme <> DisplayOptions.ColorSchemeKind.Option2 Then
                'Checks that the CalculatePathResults option is on for the demand_by_path options.
                If (Not DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.CalculatePathSegmentResults.Value) Then
                    'CalculatePathSegmentResults is switched off but required.
                    If bDoubleWidthBoxAlert = False Then
                        'ask to switch the CalculatePathSegmentResults option on.
                        If MsgBoxResult.Yes = MsgBox(String.Format(Localisation.Translator.Translate("The selected option requires 'Network Options>Traffic Options>Advanced>Calculate Results For Path Segments' to be switched on.{0}{0}Do this now?"), vbNewLine), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) Then
                            'Switch the CalculatePathSegmentResults option on.
                            Me.DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.CalculatePathSegmentResults.Value = True
                            ' The file refresh is raised with this form as the source, after the
                            ' option has been changed.
                            Me.DataFileTransyt.RaiseRefreshFileData(True, Me)
                            MsgBox(String.Format(Localisation.Translator.Translate("'Network Options>Traffic Options>Advanced>Calculate Results For Path Segments' has been switched on.{0}{0}NOTE: you must re-run the file to populate the data."), vbNewLine), vbInformation)
                        End If
                    End If
                    'NOTE: this prevents re-asking this person if when more than one option is selected such as the Local and Wide-area demand-by-path.
                    bDoubleWidthBoxAlert = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each arrow style handler stores the style its button stands for and redraws; they are
    ''' skipped during a load but not while lists are being filled.
    ''' </summary>
    Private Sub optNone_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optNone.CheckedChanged
        If Not Me.suspendedCheckBox_ Then
            ' Update graphics settings
            Me._graphicsSettings.ArrowStyle = ViewSettings.ArrowStyleKind.Option0
            UpdateOverlay()
        End If
    End Sub

    Private Sub optDemand_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDemand.CheckedChanged
        If Not Me.suspendedCheckBox_ Then
            ' Update graphics settings
            Me._graphicsSettings.ArrowStyle = ViewSettings.ArrowStyleKind.Option1
            UpdateOverlay()
        End If
    End Sub

    Private Sub optDemandScaled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDemandScaled.CheckedChanged
        If Not Me.suspendedCheckBox_ Then
            ' Update graphics settings
            Me._graphicsSettings.ArrowStyle = ViewSettings.ArrowStyleKind.Option2
            UpdateOverlay()
        End If
    End Sub

    Private Sub optActual_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optActual.CheckedChanged
        If Not Me.suspendedCheckBox_ Then
            ' Update graphics settings
            Me._graphicsSettings.ArrowStyle = ViewSettings.ArrowStyleKind.Option3
            UpdateOverlay()
        End If
    End Sub

    Private Sub optLost_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLost.CheckedChanged
        If Not Me.suspendedCheckBox_ Then
            ' Update graphics settings
            Me._graphicsSettings.ArrowStyle = ViewSettings.ArrowStyleKind.Option4
            UpdateOverlay()
        End If
    End Sub


    ''' <summary>
    ''' The sender picks the mode: optLocal gives Option0, and any other sender is taken as optWide
    ''' and gives Option1.
    ''' </summary>
    Private Sub optMatrix_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLocal.CheckedChanged, optWide.CheckedChanged
        If Not Me.suspendedCheckBox_ Then
            ' Update graphics settings
            If sender Is Me.optLocal Then
                Me._graphicsSettings.Options.ViewMode = DisplayOptions.ViewModeKind.Option0
            Else
                Me._graphicsSettings.Options.ViewMode = DisplayOptions.ViewModeKind.Option1
            End If
            UpdateOverlay()
        End If
    End Sub


    ''' <summary>
    ''' One handler serves all three colour buttons, and the sender picks the scheme.
    ''' </summary>
    Private Sub optColourOrigin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optColourOrigin.CheckedChanged, optColourDest.CheckedChanged, optColourNone.CheckedChanged
        If Not Me.suspendedCheckBox_ Then
            If sender Is Me.optColourOrigin Then
                ' Update graphics settings
                Me._graphicsSettings.Options.ColorScheme = DisplayOptions.ColorSchemeKind.Option0
            ElseIf sender Is Me.optColourDest Then
                ' Update graphics settings
                Me._graphicsSettings.Options.ColorScheme = DisplayOptions.ColorSchemeKind.Option1
            ElseIf sender Is Me.optColourNone Then
                ' Update graphics settings
                Me._graphicsSettings.Options.ColorScheme = DisplayOptions.ColorSchemeKind.Option2
            End If

            UpdateOverlay()
        End If
    End Sub

    ''' <summary>
    ''' optBoxes gives label mode Option0, and any other sender is taken as optBandwidth and gives
    ''' Option1.
    ''' </summary>
    Private Sub optDisplay_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBoxes.CheckedChanged, optBandwidth.CheckedChanged
        If Not Me.suspendedCheckBox_ Then
            ' Update graphics settings
            If sender Is Me.optBoxes Then
                Me._graphicsSettings.Options.LabelMode = DisplayOptions.LabelModeKind.Option0
            Else
                Me._graphicsSettings.Options.LabelMode = DisplayOptions.LabelModeKind.Option1
            End If
            UpdateOverlay()
        End If
    End Sub


    ''' <summary>
    ''' Covers both from and to pairs and the filter check box; it is blocked while lists are
    ''' filled, so the resets to index 0 in FillLocations do not each redraw.
    ''' </summary>
    Private Sub filter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFrom.SelectedIndexChanged, cmbTo.SelectedIndexChanged, chkUseFilters.CheckedChanged, cmbToWA.SelectedIndexChanged, cmbFromWA.SelectedIndexChanged
        If Not (Me.suspendedCheckBox_ Or Me.updatingfiller_) Then


            UpdateOverlay()

        End If

    End Sub

    ''' <summary>
    ''' UpdateOverlay reads the width back from the slider and saves it to the file's graphics
    ''' options.
    ''' </summary>
    Private Sub sldOverlayBoxWidth_ValueChanged(ByVal sender As Object, ByVal caption As String, ByVal value As Double) Handles sldOverlayBoxWidth.ValueChanged
        If Not Me.suspendedCheckBox_ Then
            UpdateOverlay()
        End If
    End Sub

#End Region

End Class
End Namespace
