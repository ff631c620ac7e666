Imports TRANSYT.DataFileNS
Imports Framework.DataFileNS

Namespace TRANSYT_GUI.Forms.TimeDistance
Public Class frmTimeDistance

    ''' <summary>
    ''' Pairs a plot mode with its translated label. The combo shows ToString, so Display is the
    ''' visible text.
    ''' </summary>
    Private Class PlotModeItem

        Public ReadOnly PlotMode As TddPlotting.Weight
        Public ReadOnly Display As String

        Public Sub New(ByVal grapeTypeIn As TddPlotting.Weight, ByVal displayIn As String)

            PlotMode = grapeTypeIn
            Display = displayIn

        End Sub

        ''' <summary>
        ''' Returns a <see cref="T:System.String" /> that represents this instance.
        ''' </summary>
        ''' <returns>
        ''' A <see cref="T:System.String" /> that represents this instance.
        ''' </returns>
        ''' <version>04.00.00</version>
        Public Overrides Function ToString() As String

            Return Display

        End Function

    End Class

    ''' <summary>
    ''' Pairs a traffic mode with its translated label for cboTrafficMode.
    ''' </summary>
    Private Class TrafficModeItem

        Public ReadOnly TrafficMode As TddPlotting.TddTrafficMode
        Public ReadOnly Display As String

        Public Sub New(ByVal grapeTypeIn As TddPlotting.TddTrafficMode, ByVal displayIn As String)

            TrafficMode = grapeTypeIn
            Display = displayIn

        End Sub

        ''' <summary>
        ''' Returns a <see cref="T:System.String" /> that represents this instance.
        ''' </summary>
        ''' <returns>
        ''' A <see cref="T:System.String" /> that represents this instance.
        ''' </returns>
        ''' <version>04.00.00</version>
        Public Overrides Function ToString() As String

            Return Display

        End Function

    End Class

    ''' <summary>
    ''' Pairs an effective/actual green choice with its translated label for cmbGreenStyle.
    ''' </summary>
    Private Class GraphSignalComboItem

        Public ReadOnly UseEffectiveGreens As Boolean
        Public ReadOnly Display As String

        Public Sub New(useEffectiveGreensIn As Boolean, ByVal displayIn As String)

            UseEffectiveGreens = useEffectiveGreensIn
            Display = displayIn

        End Sub

        ''' <summary>
        ''' Returns a <see cref="T:System.String" /> that represents this instance.
        ''' </summary>
        ''' <returns>
        ''' A <see cref="T:System.String" /> that represents this instance.
        ''' </returns>
        ''' <version>04.00.00</version>
        Public Overrides Function ToString() As String

            Return Display

        End Function

    End Class

    ''' <summary>
    ''' Pairs an orientation with its translated label for cboOrientation.
    ''' </summary>
    Private Class OrientationItem

        Public ReadOnly Orientation As TddPlotting.TddOrientation
        Public ReadOnly Display As String

        Public Sub New(ByVal orientationIn As TddPlotting.TddOrientation, ByVal displayIn As String)

            Orientation = orientationIn
            Display = displayIn

        End Sub

        ''' <summary>
        ''' Returns a <see cref="T:System.String" /> that represents this instance.
        ''' </summary>
        ''' <returns>
        ''' A <see cref="T:System.String" /> that represents this instance.
        ''' </returns>
        ''' <version>04.00.00</version>
        Public Overrides Function ToString() As String

            Return Display

        End Function

    End Class

    Private Sub frmTimeDistance_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        chkShowAllLinks.Checked = True
        cboOrientation.SelectedIndex = 0
        cboNumberOfCycles.SelectedIndex = 0

        ' isLoaded is still False, so TextChanged does not re-parse this text or redraw.
        txtFlowThreshold.Text = Convert.ToString(ctlGraph.FlowThreshold, Globalization.CultureInfo.InvariantCulture)


        ' The offset slider spans one network cycle, in the same units as NetworkCycleTime.
        trkHorizontalOffset.Minimum = 0
        trkHorizontalOffset.Maximum = ctlGraph.NetworkCycleTime

        UpdateSelection()

        ctlGraph.RedrawAfterScaleChange(True)

        ' Record and reload the Traffic Green setting after restarting
        ctlGraph.UseEffectiveGreens = App.Startup.AppState.settings.UseEffectiveGreensInGraphs

        ' greenStyles holds both True and False, so FirstOrDefault always finds a match. This is
        ' set before isLoaded, so the handler neither redraws nor writes the setting back.
        cmbGreenStyle.SelectedItem = (From item In greenStyles Where item.UseEffectiveGreens = ctlGraph.UseEffectiveGreens).FirstOrDefault
        ' isLoaded turns True only after the controls above are set, so the change events those
        ' settings raise return early instead of redrawing once per control.
        isLoaded = True

        ' Index 4 is "Non-Cumulative Reset" (Weight.Normal) in the order the constructor builds
        ' plotModes, which matches the graph's designer FlowMode. Reordering that list changes the
        ' mode the window opens with.
        cboPlotMode.SelectedIndex = 4

        ' Called directly so the plot-mode setup always runs once isLoaded is True, whether or not
        ' the index assignment above raised the event.
        cboPlotMode_SelectedIndexChanged(Me, Nothing)

        UpdateControlsForPlotMode(CType(cboPlotMode.SelectedItem, frmTimeDistance.PlotModeItem).PlotMode)
    End Sub

    ''' <summary>
    ''' Releases the graph and padlock controls when the window is released
    ''' </summary>
    ''' <version>03.03.00</version>
    Protected Overrides Sub OnRelease()


        MyBase.OnRelease()


        If ctlGraph IsNot Nothing Then

            ctlGraph.Dispose()

        End If

        If pdlMain IsNot Nothing Then

            pdlMain.Dispose()

        End If

        ' After release both fields are Nothing, so nothing that uses them may run after this.
        ctlGraph = Nothing
        pdlMain = Nothing

    End Sub

    ''' <summary>
    ''' Updates the selection when the active items change, unless the screen is locked
    ''' </summary>
    ''' <param name="activeItems">The changed items</param>
    Protected Overrides Sub OnActiveItemsChanged(ByVal activeItems As Object)

        MyBase.OnActiveItemsChanged(activeItems)

        ' While locked, the graph keeps its items, and pdlMain_StateChanged applies the selection
        ' on unlock.
        If Not pdlMain.Locked Then
            UpdateSelection()
        End If

    End Sub

    ''' <summary>
    ''' Resets the range of the horizontal offset when the data is refreshed
    ''' </summary>
    ''' <param name="refreshAll">Passed on to the base window</param>
    ''' <param name="source">Passed on to the base window</param>
    Protected Overrides Sub OnRefresh(ByVal refreshAll As Boolean, ByVal source As Object)

        MyBase.OnRefresh(refreshAll, source)

        ' Keeps the offset slider spanning one network cycle, from 0 to NetworkCycleTime.
        trkHorizontalOffset.Minimum = 0
        trkHorizontalOffset.Maximum = ctlGraph.NetworkCycleTime

    End Sub

    ''' <summary>
    ''' Updates the selections for the dataform
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateSelection()


        Dim timeSegment As Integer

        Dim linkItems As List(Of ActiveDataNavigation.ActiveElement) = New List(Of ActiveDataNavigation.ActiveElement)()
        Dim collectionItems As List(Of ActiveDataNavigation.ActiveElement) = New List(Of ActiveDataNavigation.ActiveElement)()

        Dim matrixPathItems As List(Of ActiveDataNavigation.ActiveElement) = New List(Of ActiveDataNavigation.ActiveElement)()
        Dim item As ActiveDataNavigation.ActiveElement = Nothing


        For Each item In Me.dataFile.SelectedItems.ActiveDataItems

            ' Each item is tested against all three kind groups, with pdlMain passed along to
            ' ResolveSelection.
            Dim typeTypeList As List(Of App.FileLoading.DataItemKind) = New List(Of App.FileLoading.DataItemKind) From {App.FileLoading.DataItemKind.Link, App.FileLoading.DataItemKind.PathSegment}

            If App.Base.UtilityRegistry.UtilSelection.ResolveSelection(Me.dataFile, item, pdlMain, typeTypeList) IsNot Nothing Then

                linkItems.Add(item)

            End If

            typeTypeList = New List(Of App.FileLoading.DataItemKind) From {App.FileLoading.DataItemKind.Collection}

            If App.Base.UtilityRegistry.UtilSelection.ResolveSelection(Me.dataFile, item, pdlMain, typeTypeList) IsNot Nothing Then

                collectionItems.Add(item)

            End If

            typeTypeList = New List(Of App.FileLoading.DataItemKind) From {App.FileLoading.DataItemKind.ODMatrixPath, App.FileLoading.DataItemKind.AssignmentMatrixPath}
            If App.Base.UtilityRegistry.UtilSelection.ResolveSelection(Me.dataFile, item, pdlMain, typeTypeList) IsNot Nothing Then

                matrixPathItems.Add(item)

            End If

        Next

        timeSegment = dataFile.TimeSegmentManager.CurrentTimeSegment
        ' While locked, the segment captured by chkLockTimeSegment is used instead of the current
        ' one.
        If Me.ctlGraph.LockTimeSegment = True Then

            timeSegment = Me.ctlGraph.LockedTimeSegmentNumber

        End If

        ' Only the first non-empty group is passed: OD and assignment paths, then collections, then
        ' links and path segments. One item can land in more than one list.
        If matrixPathItems.Count > 0 Then

            ctlGraph.ItemController.SetItems(matrixPathItems, timeSegment)

        ElseIf collectionItems.Count > 0 Then

            Me.ctlGraph.ItemController.SetItems(collectionItems, timeSegment)

        ElseIf linkItems.Count > 0 Then

            Me.ctlGraph.ItemController.SetItems(linkItems, timeSegment)

        Else

            ' SetItems is called on every path, with an empty list when nothing matches.
            Me.ctlGraph.ItemController.SetItems(New List(Of ActiveDataNavigation.ActiveElement), timeSegment)

        End If

    End Sub

    Private Sub cboPlotMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPlotMode.SelectedIndexChanged

        If isLoaded Then

            UpdateControlsForPlotMode(CType(cboPlotMode.SelectedItem, frmTimeDistance.PlotModeItem).PlotMode)

            ' With no ValueMember set, SelectedValue is the PlotModeItem itself. Traffic mode
            ' applies only to Heavy and Heaviest, the two Flow Mode entries.
            If CType(cboPlotMode.SelectedValue, frmTimeDistance.PlotModeItem).PlotMode = TddPlotting.Weight.Heavy Or CType(cboPlotMode.SelectedValue, frmTimeDistance.PlotModeItem).PlotMode = TddPlotting.Weight.Heaviest Then

                cboTrafficMode.Enabled = True

            Else

                cboTrafficMode.Enabled = False

            End If

            lblTrafficMode.Enabled = cboTrafficMode.Enabled

            ctlGraph.FlowMode = CType(cboPlotMode.SelectedItem, frmTimeDistance.PlotModeItem).PlotMode

            ctlGraph.RedrawDiagram()

        End If

    End Sub

    Private Sub UpdateControlsForPlotMode(ByVal plotMode As TddPlotting.Weight)

        ' Returns before Load completes. Load calls this again once isLoaded is True.
        If isLoaded = False Then

            Return

        End If

        ' Enabled first so that returning to TopLeft brings them back. The orientation check below
        ' turns them off again for rotated views.
        trkVerticalScale.Enabled = True

        trkVerticalOffset.Enabled = True

        lblScale.Enabled = True

        ' Light and Heaviest accept a typed threshold. Heavy and Heaviest show the threshold.
        ' Only Lightest and Normal reach Case Else, which allows dispersion.
        Select Case plotMode

            Case TddPlotting.Weight.Heavy

                lblFlowThreshold.Enabled = False
                txtFlowThreshold.Enabled = False
                ctlGraph.ShowFlowThreshold = True
                chkShowDispersion.Enabled = False

            Case TddPlotting.Weight.Heaviest

                lblFlowThreshold.Enabled = True
                txtFlowThreshold.Enabled = True
                ctlGraph.ShowFlowThreshold = True
                chkShowDispersion.Enabled = False

            Case TddPlotting.Weight.Light

                lblFlowThreshold.Enabled = True
                txtFlowThreshold.Enabled = True
                ctlGraph.ShowFlowThreshold = False
                chkShowDispersion.Enabled = False

            Case Else

                lblFlowThreshold.Enabled = False
                txtFlowThreshold.Enabled = False
                ctlGraph.ShowFlowThreshold = False
                chkShowDispersion.Enabled = True

        End Select

        ' Any orientation but TopLeft ("Normal (interactive)") disables vertical offset and scale,
        ' overriding the enabling at the top of this method.
        If Not currentOrientation = TddPlotting.TddOrientation.TopLeft Then

            trkVerticalOffset.Enabled = False
            trkVerticalScale.Enabled = False
            lblScale.Enabled = False

        End If
        ctlGraph.RedrawDiagram()

    End Sub

    '''<summary>Hides the offset tooltip</summary>
    '''<param name="sender">Sender object</param>
    '''<param name="e">Event argument - maybe ignored</param>
    '''<version>8.8.9473.21142</version>
    Private Sub trkHorizontalOffset_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles trkHorizontalOffset.MouseLeave

        offsetToolTip.Hide(trkHorizontalOffset)

    End Sub

#Region "Copy Support"

    ''' <summary>
    ''' When overridden in a derived class this method is used to determine whether this window supports "Copy" operations.
    ''' 
    ''' The default implementation of this method will return FALSE.
    ''' </summary>
    ''' <value></value>
    ''' <returns>TRUE if this window supports copying, FALSE otherwise.</returns>
    ''' <version>03.03.00</version>
    Public Overrides ReadOnly Property CanCopy() As Boolean
        Get

            Return True

        End Get

    End Property

#End Region

#Region "Printing (GraphForm isn't suitable for this control)"


    ''' <summary>
    ''' When overridden in a derived class this method is used to determine whether this window supports print previewing.
    ''' 
    ''' The default implementation of this method will return FALSE.
    ''' </summary>
    ''' <value></value>
    ''' <returns>TRUE if this window supports print previewing, FALSE otherwise.</returns>
    ''' <version>04.03.00</version>
    Public Overrides ReadOnly Property CanPrintPreview() As Boolean
        Get

            Return True

        End Get

    End Property


    ''' <summary>
    ''' When overridden in a derived class this method is used to determine whether this window supports printing.
    ''' 
    ''' The default implementation of this method will return FALSE.
    ''' </summary>
    ''' <value></value>
    ''' <returns>TRUE if this window supports printing, FALSE otherwise.</returns>
    ''' <version>04.03.00</version>
    Public Overrides ReadOnly Property CanPrint() As Boolean
        Get

            Return True

        End Get

    End Property

    ''' <summary>
    ''' Copies the graph
    ''' </summary>
    ''' <param name="copyAll"></param>
    ''' <version>04.03.00</version>
    Public Overrides Function CopyData(Optional copyAll As Boolean = False) As String

        ctlGraph.CopyToClipboard(Graphing.ctrGraphBase.ClipboardImageFormat.Bitmap)

        ' No text is returned. The copy is made by the graph call above.
        Return ""

    End Function

    ''' <summary>
    '''  Prints the current form
    ''' </summary>
    ''' <version>04.03.00</version>
    Public Overrides Sub Print()

        ' The handler is attached only for this call, so print jobs from other windows on the
        ' shared PrintDocument don't draw this graph. RemoveHandler matches by method and
        ' instance, so the new delegate removes the one added.
        AddHandler App.Common.AppState.PrintDocument.PrintPage, New System.Drawing.Printing.PrintPageEventHandler(AddressOf OnPrintPage)

        Try
            App.FileLoading.PrintHelper.PrintDirect()
        Finally
            RemoveHandler App.Common.AppState.PrintDocument.PrintPage, New System.Drawing.Printing.PrintPageEventHandler(AddressOf OnPrintPage)
        End Try

    End Sub

    ''' <summary>
    ''' Prints the preview version of the graph
    ''' </summary>
    ''' <version>04.03.00</version>
    Public Overrides Sub PrintPreview()

        ' Same attach-and-detach pattern as Print, around the preview call.
        AddHandler App.Common.AppState.PrintDocument.PrintPage, New System.Drawing.Printing.PrintPageEventHandler(AddressOf OnPrintPage)

        Try
            App.FileLoading.PrintHelper.PrintPreview()
        Finally
            RemoveHandler App.Common.AppState.PrintDocument.PrintPage, New System.Drawing.Printing.PrintPageEventHandler(AddressOf OnPrintPage)
        End Try

    End Sub

    ''' <summary>
    ''' Attaches to the print page event and prints the graph
    ''' </summary>
    ''' <param name="sender">Sender object</param>
    ''' <param name="e">Event argument - maybe ignored</param>
    ''' <version>1.15.8</version>
    Public Sub OnPrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim rectangle As Rectangle
        rectangle = e.MarginBounds

        Dim printArea As Rectangle = e.MarginBounds
        ' The graph is drawn within the margins, as a picture.
        App.FileLoading.PrintHelper.DrawAsPicture(e.Graphics, printArea, AddressOf Me.ctlGraph.RenderToArea)

    End Sub

#End Region

    ''' <summary>
    ''' Applies the show dispersion checkbox
    ''' </summary>
    ''' <param name="sender">Sender object</param>
    ''' <param name="e">Event argument - maybe ignored</param>
    Private Sub chkShowDispersion_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowDispersion.CheckedChanged

        If Me.isLoaded = False Then
            Return
        End If


        ' Set the property of our control
        ctlGraph.ShowDispersion = chkShowDispersion.Checked

        ' And redraw the graph to reflect the changes...
        ctlGraph.RedrawDiagram()

    End Sub

    '''<summary>
    ''' Gets a display string that can be prefixed or suffixed to the window title.
    ''' </summary>
    ''' <name>GetWindowTitle</name>
    ''' <param name="currentTitle" typeparamref="String">The current window title</param>
    ''' <returns typeparamref="String">A string to be used within the window title</returns>
    ''' <version>04.10.00</version>
    Private Function GetWindowTitle(ByVal currentTitle As String) As String

        Return String.Format(Localisation.Translator.Translate("Time Distance Diagram (TDD) - {0}"), currentTitle)

    End Function

    ''' <summary>
    ''' Only allow 0-9 in the flow threshold box
    ''' </summary>
    ''' <param name="sender">The object that spawned this event</param>
    ''' <param name="e">The event arguments</param>
    Private Sub txtFlowThreshold_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFlowThreshold.KeyPress

        ' The 10-character limit counts the whole text, so a digit is refused at 10 characters
        ' even when it would replace a selection. Pasted text never reaches this handler and is
        ' only handled by TextChanged.
        Select Case e.KeyChar

            ' numeric 0-9
            Case "0"c To "9"c

                ' only allow numbers < 10 digits
                If txtFlowThreshold.Text.Length < 10 Then
                    e.Handled = False
                Else
                    e.Handled = True
                End If

                ' navigation keys
            Case "n"c, "."c, ControlChars.Back

                ' These characters pass unchecked, so the resulting text may not parse.
                e.Handled = False

            Case Else

                e.Handled = True

        End Select

    End Sub

    ''' <summary>
    ''' Changes to flow threshold
    ''' </summary>
    ''' <param name="sender">The object that spawned this event</param>
    ''' <param name="e">The event arguments</param>
    Private Sub txtFlowThreshold_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFlowThreshold.TextChanged

        If isLoaded = False Then
            Return
        End If


        Dim threshold As Double

        ' Any text that fails to parse, including an empty box, a lone "." or "n", sets the
        ' threshold to 0. TryParse uses the invariant culture, so "." is the decimal separator.
        If Double.TryParse(txtFlowThreshold.Text, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, threshold) Then
            ctlGraph.FlowThreshold = threshold
        Else
            ctlGraph.FlowThreshold = 0
        End If


        ctlGraph.RedrawDiagram()

    End Sub

    ''' <summary>
    ''' Updates the selection when the padlock is unlocked
    ''' </summary>
    ''' <version>03.01.00.05</version>
    Private Sub pdlMain_StateChanged() Handles pdlMain.StateChanged

        If pdlMain.Locked Then
            ' Do nothing
        Else
            ' Unlocking reapplies the current selection, which may have changed while locked.
            UpdateSelection()
        End If

    End Sub

    Private offsetToolTip As New ToolTip()

    ''' <summary>
    '''  Sets the horizontal offset
    ''' </summary>
    ''' <param name="sender">The object that spawned this event</param>
    ''' <param name="e">The event arguments</param>
    Private Sub trkHorizontalOffset_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkHorizontalOffset.Scroll

        ' The graph offset is the negated slider value, so slider 30 gives -30. Returning when
        ' nothing changed skips a redraw and a tooltip refresh.
        If ctlGraph.HorizontalOffset = -trkHorizontalOffset.Value Then
            Return
        End If


        ctlGraph.HorizontalOffset = -trkHorizontalOffset.Value

        ctlGraph.RedrawAfterOffsetChange()

        ' Shows the size of the offset in seconds to one decimal, so an offset of -30 shows
        ' "30.0s".
        Dim tipText As String = String.Format("{0}s", Format(Math.Abs(ctlGraph.HorizontalOffset), "0.0"))

        ' Places the tip in proportion to the thumb position across the width less 30 px. For
        ' example, width 180, range 0..90, value 45 gives 150 / 90 * 45 = 75.
        Dim tipX As Integer = CInt(CDbl((trkHorizontalOffset.Width - 30)) / CDbl((trkHorizontalOffset.Maximum - trkHorizontalOffset.Minimum)) * trkHorizontalOffset.Value)

        ' A y of 35 puts the tip below the 20 px high bar.
        Me.offsetToolTip.Show(tipText, trkHorizontalOffset, tipX, 35)


        Me.ctlGraph.RedrawDiagram()

        Refresh()

    End Sub

    ''' <summary>
    ''' Sets the vertical offset
    ''' </summary>
    ''' <param name="sender">The object that spawned this event</param>
    ''' <param name="e">The event arguments</param>
    Private Sub trkVerticalOffset_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkVerticalOffset.Scroll

        ' The slider range is negative up to 0 (set by the scale handler), so Abs gives a
        ' non-negative offset. Before the first scale change, the designer range 0..100 applies.
        ctlGraph.VerticalOffset = Math.Abs(trkVerticalOffset.Value)
        ctlGraph.RedrawAfterOffsetChange()

        Refresh()

    End Sub

    ''' <summary>
    ''' Sets the vertical scale
    ''' </summary>
    ''' <param name="sender">The object that spawned this event</param>
    ''' <param name="e">The event arguments</param>
    Private Sub trkVerticalScale_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkVerticalScale.Scroll

        ctlGraph.BitmapScale = trkVerticalScale.Value

        ctlGraph.RedrawAfterScaleChange(True)

        ' The range runs from minus the rounded graph height up to 0, so a height of 352.3 gives a
        ' Minimum of -353.
        trkVerticalOffset.Minimum = -CInt(ctlGraph.GraphSize.y + 0.5)
        trkVerticalOffset.Maximum = 0

    End Sub

    Private Sub cboTrafficMode_SelectedValueChanged(sender As Object, e As EventArgs) Handles cboTrafficMode.SelectedValueChanged

        If isLoaded Then

            ' List order differs from enum order, so the mode is read from the item, never from
            ' the index.
            ctlGraph.ItemController.TrafficMode = CType(cboTrafficMode.SelectedItem, frmTimeDistance.TrafficModeItem).TrafficMode

            ctlGraph.RedrawDiagram()

        End If

    End Sub

    Private Sub cboNumberOfCycles_SelectedValueChanged(sender As Object, e As EventArgs) Handles cboNumberOfCycles.SelectedValueChanged

        If isLoaded Then

            ' SelectedValue is the Integer itself, taken from the array 1 to 4.
            ctlGraph.numberOfCyclesToDisplay = CInt(cboNumberOfCycles.SelectedValue)
            ctlGraph.RedrawDiagram()

        End If

    End Sub

    Private Sub chkLockTimeSegment_CheckedChanged(sender As Object, e As EventArgs) Handles chkLockTimeSegment.CheckedChanged

        ctlGraph.LockTimeSegment = chkLockTimeSegment.Checked
        If chkLockTimeSegment.Checked Then

            ' The segment is captured at the moment of locking, so later changes of the current
            ' segment don't move it. After unchecking, the number remains but UpdateSelection
            ' ignores it.
            ctlGraph.LockedTimeSegmentNumber = Me.dataFile.TimeSegmentManager.CurrentTimeSegment

        End If
        ctlGraph.RedrawDiagram()

    End Sub

    Private Sub cmbGreenStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGreenStyle.SelectedIndexChanged

        If isLoaded Then

            ctlGraph.UseEffectiveGreens = CType(cmbGreenStyle.SelectedItem, GraphSignalComboItem).UseEffectiveGreens

            ' Record the Traffic Green setting so that it is reloaded after restarting
            App.Startup.AppState.settings.UseEffectiveGreensInGraphs = ctlGraph.UseEffectiveGreens

            ctlGraph.RedrawDiagram()


        End If

    End Sub


    Private Sub cboOrientation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboOrientation.SelectedIndexChanged


        If isLoaded Then

            ctlGraph.Orientation = CType(cboOrientation.SelectedValue, OrientationItem).Orientation


            If Not ctlGraph.Orientation = TddPlotting.TddOrientation.TopLeft Then

                ' Rotated views start with offsets and scale at 0.
                ctlGraph.HorizontalOffset = 0
                ctlGraph.VerticalOffset = 0
                ctlGraph.BitmapScale = 0

            End If

            ctlGraph.RedrawAfterScaleChange(True)
            ' currentOrientation must be updated before UpdateControlsForPlotMode, which reads it
            ' to decide whether the scale and vertical offset controls stay enabled.
            currentOrientation = ctlGraph.Orientation


            UpdateControlsForPlotMode(CType(cboPlotMode.SelectedItem, frmTimeDistance.PlotModeItem).PlotMode)



        End If

    End Sub

    ''' <summary>
    ''' Guards every change handler until Load finishes.
    ''' </summary>
    Private isLoaded As Boolean = False
    Private plotModes As List(Of frmTimeDistance.PlotModeItem)
    Private trafficModes As List(Of frmTimeDistance.TrafficModeItem)
    Private greenStyles As List(Of frmTimeDistance.GraphSignalComboItem)
    Private orientations As List(Of frmTimeDistance.OrientationItem)

    ''' <summary>
    '''  Creates a new instance of frmTimeDistance
    ''' </summary>
    Public Sub New(ByVal dataFileIn As DataFile)

        MyBase.New(dataFileIn)

        InitializeComponent()
        Localisation.Translator.TranslateFormAndComponents(Me, Me.components)

        ' Order matters, because Load selects the opening plot mode by position (index 4).
        plotModes = New List(Of frmTimeDistance.PlotModeItem)
        plotModes.Add(New frmTimeDistance.PlotModeItem(TddPlotting.Weight.Light, Localisation.Translator.Translate("Cumulative Progression")))
        plotModes.Add(New frmTimeDistance.PlotModeItem(TddPlotting.Weight.Heavy, Localisation.Translator.Translate("Flow Mode")))
        plotModes.Add(New frmTimeDistance.PlotModeItem(TddPlotting.Weight.Heaviest, Localisation.Translator.Translate("Flow Mode (Tolerance)")))
        plotModes.Add(New frmTimeDistance.PlotModeItem(TddPlotting.Weight.Lightest, Localisation.Translator.Translate("Non-Cumulative")))
        plotModes.Add(New frmTimeDistance.PlotModeItem(TddPlotting.Weight.Normal, Localisation.Translator.Translate("Non-Cumulative Reset")))
        ' Binding a DataSource can select the first item and raise change events. isLoaded is
        ' still False here, so the handlers ignore them.
        cboPlotMode.DataSource = plotModes

        trafficModes = New List(Of frmTimeDistance.TrafficModeItem)
        trafficModes.Add(New frmTimeDistance.TrafficModeItem(TddPlotting.TddTrafficMode.None, Localisation.Translator.Translate("All")))

        trafficModes.Add(New frmTimeDistance.TrafficModeItem(TddPlotting.TddTrafficMode.Down, Localisation.Translator.Translate("Buses")))
        trafficModes.Add(New frmTimeDistance.TrafficModeItem(TddPlotting.TddTrafficMode.Up, Localisation.Translator.Translate("Normal")))
        trafficModes.Add(New frmTimeDistance.TrafficModeItem(TddPlotting.TddTrafficMode.Right, Localisation.Translator.Translate("Pedestrian")))
        trafficModes.Add(New frmTimeDistance.TrafficModeItem(TddPlotting.TddTrafficMode.Left, Localisation.Translator.Translate("Trams")))
        cboTrafficMode.DataSource = trafficModes

        greenStyles = New List(Of GraphSignalComboItem)
        greenStyles.Add(New GraphSignalComboItem(True, Localisation.Translator.Translate("Effective Green")))
        greenStyles.Add(New GraphSignalComboItem(False, Localisation.Translator.Translate("Actual Green")))
        cmbGreenStyle.DataSource = greenStyles

        orientations = New List(Of frmTimeDistance.OrientationItem)
        orientations.Add(New frmTimeDistance.OrientationItem(TddPlotting.TddOrientation.TopLeft, Localisation.Translator.Translate("Normal (interactive)")))
        orientations.Add(New frmTimeDistance.OrientationItem(TddPlotting.TddOrientation.TopRight, Localisation.Translator.Translate("Rotate 90 degrees")))
        orientations.Add(New frmTimeDistance.OrientationItem(TddPlotting.TddOrientation.BottomLeft, Localisation.Translator.Translate("Rotate 180 degrees")))
        orientations.Add(New frmTimeDistance.OrientationItem(TddPlotting.TddOrientation.BottomRight, Localisation.Translator.Translate("Rotate 270 degrees")))

        cboOrientation.DataSource = orientations

        cboNumberOfCycles.DataSource = New Integer() {1, 2, 3, 4}

        ' dataFileIn must be a DataFileTransyt, or CType throws InvalidCastException.
        ctlGraph.SetDataFile(CType(dataFileIn, DataFileTransyt))

    End Sub

    ''' <summary>
    ''' Starts at TopLeft to match the designer Orientation and cboOrientation index 0.
    ''' </summary>
    Private currentOrientation As TddPlotting.TddOrientation = TddPlotting.TddOrientation.TopLeft

End Class
End Namespace
