' Copies or pastes a screen's data across every demand set, every time segment, or both at once.
' It does this by changing the data file's current demand set or time segment, refreshing, and
' calling the active MDI child's CopyData or PasteData. The clipboard is both the output of
' copying and the carrier for each paste: the paste routines read the user's clipboard text, cut
' it into blocks in the layout the copy routines write, and put each block on the clipboard before
' calling PasteData. Block sizes come from a fresh CopyData of the current screen, so the screen
' must show data of the same shape as when the text was copied. btnOK_Click picks the one routine
' to run from the check boxes.
Imports App.Base
Imports App.Common
Imports AuditTrail
Imports DataEditorFields
Imports Framework.FrameworkData
Imports Utilities

Namespace FrameworkGui.Forms
Public Class frmCopyPasteAll

    ''' <summary>
    ''' Data file whose current demand set and time segment are switched while copying or pasting;
    ''' each routine relies on RaiseRefresh making _activeForm show the new selection before
    ''' CopyData or PasteData is called.
    ''' </summary>
    Private _dataFile As Framework.DataFileNS.DataFile
    ''' <summary>
    ''' Screen whose CopyData and PasteData do the per-block work; most routines do nothing when it
    ''' is Nothing.
    ''' </summary>
    Private _activeForm As frmTemplateMDIChild

    ''' <summary>
    ''' Both arguments are kept for the life of the dialog and never replaced, so the passed form
    ''' stays the one copied from or pasted to.
    ''' </summary>
    Sub New(currentFileIn As Framework.DataFileNS.DataFile, currentFormIn As frmTemplateMDIChild)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._dataFile = currentFileIn
        Me._activeForm = currentFormIn
    End Sub

    ''' <summary>
    ''' Pastes the clipboard into every demand set of the current time segment, using the layout
    ''' CopyAllDemandSets writes.
    ''' </summary>
    Private Sub PasteAllDemandSets()
        ' Demo mode shows its message and returns before the clipboard or the data file is
        ' touched.
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Return
        End If

        If Not Me._activeForm Is Nothing Then
            ' The user's clipboard text is kept so Finally can restore it, because each block is
            ' pasted by overwriting the clipboard.
            Dim savedClipboard As String = Clipboard.GetText()
            Dim transYTInputFileDataInActiveForm As String = Me._activeForm.CopyData(True)
            Dim stringReader As IO.StringReader = New IO.StringReader(transYTInputFileDataInActiveForm)
            ' screenLineCount is the number of lines the current screen copies to, and it is taken
            ' as the height of every demand set's block in the clipboard.
            Dim screenLineCount As Integer = 0
            Do While Not (stringReader.ReadLine() Is Nothing)
                screenLineCount += 1
            Loop
            Dim clipboardReader As IO.StringReader = New IO.StringReader(savedClipboard)
            Try
                ' Sets are walked in the same display order the copy uses, so the nth block in the
                ' clipboard goes to the nth set.
                For Each iFrameworkDemandSet As IFrameworkDemandSet In DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of IFrameworkDemandSet)(_dataFile.Data.DemandSets.DemandSet, Nothing)
                    Dim blockText As String = ""
                    clipboardReader.ReadLine()
                    clipboardReader.ReadLine()
                    For lineNumber As Integer = 1 To screenLineCount
                        ' Peek guards the end of the text: a short last block is pasted with fewer
                        ' lines, and a set with no lines left gets an empty block.
                        If clipboardReader.Peek() <> -1 Then blockText = blockText & clipboardReader.ReadLine() & vbCrLf
                    Next
                    ' These three reads pass over the separator lines that follow each block.
                    clipboardReader.ReadLine()
                    clipboardReader.ReadLine()
                    clipboardReader.ReadLine()
                    ' An empty block stops the loop; sets already handled keep their pasted data.
                    If blockText = "" Then
                        MsgBox(Localisation.Translator.Translate("Some or all data cannot be pasted because the number of rows is unexpected.  Make sure that the format of data being pasted is in exactly the same format as data originally copied from the screen."), MsgBoxStyle.Exclamation, Nothing)
                        Exit For
                    Else
                        _dataFile.DemandSetManager.SelectDemandSet(iFrameworkDemandSet, False, False)
                        _dataFile.RaiseRefresh(True, Me)
                        ' PasteData reads from the clipboard, so the block is placed there just
                        ' before the call.
                        Clipboard.SetText(blockText)
                        Me._activeForm.PasteData(True)
                    End If
                Next
                MsgBox(Localisation.Translator.Translate("Data has been pasted."), MsgBoxStyle.Information, Nothing)
            Catch exception1 As Exception
                MsgBox(Localisation.Translator.Translate("Unexpected clipboard format.  Cannot paste."), MsgBoxStyle.Critical, Nothing)
            Finally
                ' An empty saved clipboard is not written back, so the clipboard then keeps the
                ' last pasted block.
                If savedClipboard <> "" Then
                    Clipboard.SetText(savedClipboard)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes each demand set's heading line, a blank line, its screen copy and three line breaks,
    ''' which is the layout PasteAllDemandSets expects. The last set stays selected afterward.
    ''' </summary>
    Private Sub CopyAllDemandSets()
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Return
        End If

        If Not Me._activeForm Is Nothing Then
            Dim str As String = ""
            For Each iFrameworkDemandSet As IFrameworkDemandSet In DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of IFrameworkDemandSet)(_dataFile.Data.DemandSets.DemandSet, Nothing)
                str = str & String.Concat("DEMAND SET: ", PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(_dataFile, iFrameworkDemandSet).Heading)
                str = str & vbCrLf & vbCrLf
                _dataFile.DemandSetManager.SelectDemandSet(iFrameworkDemandSet, False, False)
                _dataFile.RaiseRefresh(True, Me)
                str = str & Me._activeForm.CopyData(True)
                str = str & vbCrLf & vbCrLf & vbCrLf
            Next
            Clipboard.SetText(str)
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no active form. Each segment, numbered from 1, adds
    ''' its formatted name, a blank line, the screen copy and three line breaks, and the current
    ''' segment on the data file changes as it goes.
    ''' </summary>
    Private Function BuildAllTimeSegmentsText() As String
        Dim str As String = "", _
            timeSegmentShortName_ As String
        If Not Me._activeForm Is Nothing Then
            Dim numberOfTimeSegments As Integer = _dataFile.TimeSegmentManager.NumberOfTimeSegments
            For i As Integer = 1 To numberOfTimeSegments
                timeSegmentShortName_ = _dataFile.TimeSegmentManager.FormatTimeSegment(i, False)
                str = str & timeSegmentShortName_
                str = str & vbCrLf & vbCrLf
                _dataFile.TimeSegmentManager.SetCurrentTimeSegment(i)
                _dataFile.RaiseRefresh(True, Me)
                str = str & Me._activeForm.CopyData(True)
                str = str & vbCrLf & vbCrLf & vbCrLf
            Next
        End If

        Return str
    End Function

    Private Sub CopyAllTimeSegments()
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Return
        End If

        Clipboard.SetText(Me.BuildAllTimeSegmentsText())
        ' BuildAllTimeSegmentsText leaves the last time segment selected, so go back to segment 1.
        _dataFile.TimeSegmentManager.SetCurrentTimeSegment(1)
        _dataFile.RaiseRefresh(True, Me)
    End Sub

    ''' <summary>
    ''' Pastes the clipboard into every time segment of the current demand set, using the layout
    ''' BuildAllTimeSegmentsText writes.
    ''' </summary>
    Private Sub PasteAllTimeSegments()
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Return
        End If

        If Not Me._activeForm Is Nothing Then
            Dim savedClipboard As String = Clipboard.GetText()
            ' As in PasteAllDemandSets, the current screen's copied line count fixes the height of
            ' each segment's block.
            Dim transYTInputFileDataInActiveForm As String = Me._activeForm.CopyData(True)
            Dim stringReader As IO.StringReader = New IO.StringReader(transYTInputFileDataInActiveForm)
            Dim screenLineCount As Integer = 0
            Do While Not (stringReader.ReadLine() Is Nothing)
                screenLineCount += 1
            Loop
            Dim clipboardReader As IO.StringReader = New IO.StringReader(savedClipboard)
            Try
                Dim numberOfTimeSegments As Integer = _dataFile.TimeSegmentManager.NumberOfTimeSegments
                For i As Integer = 1 To numberOfTimeSegments
                    Dim blockText As String = ""
                    ' Skips the segment-name line and blank line that start each block.
                    clipboardReader.ReadLine()
                    clipboardReader.ReadLine()
                    For lineNumber As Integer = 1 To screenLineCount
                        If clipboardReader.Peek() <> -1 Then blockText = blockText & clipboardReader.ReadLine() & vbCrLf
                    Next
                    clipboardReader.ReadLine()
                    clipboardReader.ReadLine()
                    clipboardReader.ReadLine()
                    ' A segment with no lines left ends the loop; segments after it keep their
                    ' data.
                    If blockText = "" Then
                        MsgBox(Localisation.Translator.Translate("Some or all data cannot be pasted because the number of rows is unexpected.  Make sure that the format of data being pasted is in exactly the same format as data originally copied from the screen."), MsgBoxStyle.Exclamation, Nothing)
                        Exit For
                    Else
                        _dataFile.TimeSegmentManager.SetCurrentTimeSegment(i)
                        _dataFile.RaiseRefresh(True, Me)
                        Clipboard.SetText(blockText)
                        Me._activeForm.PasteData(True)
                    End If
                Next
                MsgBox(Localisation.Translator.Translate("Data has been pasted."), MsgBoxStyle.Information, Nothing)
            Catch exception1 As Exception
                MsgBox(Localisation.Translator.Translate("Unexpected clipboard format.  Cannot paste."), MsgBoxStyle.Critical, Nothing)
            Finally
                If savedClipboard <> "" Then
                    Clipboard.SetText(savedClipboard)
                End If
            End Try

            ' The last pasted segment is still current after the loop, so segment 1 is selected
            ' again whether or not the paste completed.
            _dataFile.TimeSegmentManager.SetCurrentTimeSegment(1)
            _dataFile.RaiseRefresh(True, Me)
        End If
    End Sub

    Private Sub CopyEverything()
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Return
        End If

        Dim maxFieldCount As Integer = 0
        Dim maxLineCount As Integer = 0
        Dim setLines As List(Of List(Of String)) = New List(Of List(Of String))()
        For Each iFrameworkDemandSet As IFrameworkDemandSet In DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of IFrameworkDemandSet)(_dataFile.Data.DemandSets.DemandSet, Nothing)
            ' The header ends with three line breaks, so it splits into the heading line and two
            ' empty lines, which PasteEverything skips with its first three reads.
            Dim setHeader As String = String.Concat(String.Concat("", "DEMAND SET: ", PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(_dataFile, iFrameworkDemandSet).Heading), vbCrLf & vbCrLf & vbCrLf)
            _dataFile.DemandSetManager.SelectDemandSet(iFrameworkDemandSet, False, False)
            _dataFile.RaiseRefresh(False, Me)
            ' Each set's text is its "DEMAND SET:" line, two blank lines, then the per-segment
            ' blocks from BuildAllTimeSegmentsText. It is split into lines so the sets can be laid out in parallel
            ' columns.
            Dim lines As List(Of String) = (setHeader & Me.BuildAllTimeSegmentsText()).Split(New String() {vbCrLf}, StringSplitOptions.None).ToList()
            setLines.Add(lines)
            For Each line As String In lines
                ' maxFieldCount is the widest tab-split line and maxLineCount the longest line list over all sets.
                ' Together they size the side-by-side grid built below.
                maxFieldCount = System.Math.Max(maxFieldCount, line.Split(New [Char]() {Chr(9)}).Count)
            Next
            maxLineCount = System.Math.Max(maxLineCount, lines.Count)
        Next

        Dim text As String = ""
        ' Output row i joins row i of every set; a set with fewer lines adds an empty line so that
        ' later sets keep their columns.
        For i As Integer = 0 To maxLineCount - 1
            Dim setLine As String
            For Each list As List(Of String) In setLines
                setLine = ""
                If (i < list.Count) Then
                    setLine = list(i)
                End If

                text = text & setLine
                Dim fieldCount As Integer = setLine.Split(New [Char]() {Chr(9)}).Count
                ' Pad each set's line to maxFieldCount fields and add one empty separator field, so every
                ' set takes maxFieldCount + 1 columns. With maxFieldCount = 4, "a<tab>b" gets 2 padding tabs plus 2
                ' more, 5 tabs in all.
                For j As Integer = 1 To maxFieldCount - fieldCount
                    text = text & Chr(9)
                Next
                text = text & Chr(9) & Chr(9)
            Next
            text = text & vbCrLf
        Next
        Clipboard.SetText(text)
    End Sub

    ''' <summary>
    ''' Pastes the layout written by CopyEverything. Each time segment is one block of clipboard rows,
    ''' split by columns into one paste per demand set.
    ''' </summary>
    Private Sub PasteEverything()
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
            Return
        End If

        If Not Me._activeForm Is Nothing Then
            Try
                Dim clipboardText As String = Clipboard.GetText()
                Dim transYTInputFileDataInActiveForm As String = Me._activeForm.CopyData(True)
                Dim stringReader As IO.StringReader = New IO.StringReader(transYTInputFileDataInActiveForm)
                ' For each of the form's copy-paste items, this holds how many screen lines the
                ' item spans. The counts size each item's rows and also how many fields each set's
                ' part of a row holds.
                Dim itemLineCounts As List(Of Integer) = New List(Of Integer)()
                Dim screenLine As String = stringReader.ReadLine()
                ' Item boundaries are found by the text "Local Matrix ID": counting stops at the
                ' first line that contains it. When the form has a description, the current line
                ' and the next one are skipped before counting.
                For i As Integer = 0 To Me._activeForm.NumberOfItemsForCopyPaste - 1
                    If Me._activeForm.FormDataHasDescription Then
                        screenLine = stringReader.ReadLine()
                        screenLine = stringReader.ReadLine()
                    End If
                    Dim lineCount As Integer = 0
                    Do While Not (screenLine Is Nothing)
                        If (Not screenLine.Contains("Local Matrix ID")) Then
                            lineCount += 1
                            screenLine = stringReader.ReadLine()
                        Else
                            Exit Do
                        End If
                    Loop
                    itemLineCounts.Add(lineCount)
                Next
                Dim clipboardReader As IO.StringReader = New IO.StringReader(clipboardText)
                ' The first three rows are the DEMAND SET heading row and the two empty rows,
                ' which CopyEverything writes side by side for all sets.
                clipboardReader.ReadLine()
                clipboardReader.ReadLine()
                clipboardReader.ReadLine()
                Dim timeSegment As Integer = 1
                ' One pass per time segment. The loop's only exit is reading past the end of the
                ' clipboard text in an item row, so running out of rows is how it normally
                ' finishes.
                Do
                    Dim setRows As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)()
                    ' Skips the segment-name row and its blank row.
                    clipboardReader.ReadLine()
                    clipboardReader.ReadLine()

                    For i As Integer = 0 To Me._activeForm.NumberOfItemsForCopyPaste - 1
                        If (Me._activeForm.FormDataHasDescription) Then
                            clipboardReader.ReadLine()
                            clipboardReader.ReadLine()
                        End If

                        Dim itemLineCount As Integer = itemLineCounts(i)
                        For j As Integer = 1 To itemLineCount
                            Dim clipboardRow As String = clipboardReader.ReadLine()

                            ' Exit Do leaves the whole segment loop; the rows collected for this
                            ' partial segment are not pasted.
                            If clipboardRow Is Nothing Then
                                Exit Do
                            End If

                            Dim fields As List(Of String) = clipboardRow.Split(New [Char]() {Chr(9)}).ToList()
                            Dim fieldIndex As Integer = 0
                            ' A row holds every set's fields side by side in display order, and
                            ' fieldIndex walks across them.
                            For Each iFrameworkDemandSet As IFrameworkDemandSet In DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of IFrameworkDemandSet)(_dataFile.Data.DemandSets.DemandSet, Nothing)
                                Dim setFields As String = ""
                                ' The number of fields taken per set equals the item's line count,
                                ' so each item is read as a square block of lines by fields.
                                Dim itemFieldCount As Integer = itemLineCounts(i)
                                For fieldNumber As Integer = 1 To itemFieldCount
                                    setFields = setFields & fields(fieldIndex) & Chr(9)
                                    fieldIndex = fieldIndex + 1
                                Next

                                Dim maxItemLineCount As Integer = itemLineCounts.OrderByDescending(Function(item) item).First()

                                ' Skipping max − count + 1 fields moves to the next set's column,
                                ' a stride of max + 1 fields per set. With item line counts 3 and
                                ' 5, item 0 takes 3 fields and skips 3, and item 1 takes 5 and
                                ' skips 1, both a stride of 6. This lines up with CopyEverything's
                                ' layout when its widest row has as many fields as the largest
                                ' count.
                                fieldIndex = fieldIndex + (maxItemLineCount - itemLineCounts(i) + 1)

                                ' Rows are grouped by the set's Index value, so all of one set's
                                ' item rows join into a single text to paste.
                                If Not setRows.ContainsKey(iFrameworkDemandSet.Index.Value) Then
                                    setRows.Add(iFrameworkDemandSet.Index.Value, "")
                                End If
                                setRows(iFrameworkDemandSet.Index.Value) = setRows(iFrameworkDemandSet.Index.Value) & setFields & vbCrLf
                            Next
                        Next
                    Next
                    ' These three reads pass the separator rows at the end of each segment.
                    clipboardReader.ReadLine()
                    clipboardReader.ReadLine()
                    clipboardReader.ReadLine()
                    For Each iFrameworkDemandSet As IFrameworkDemandSet In DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of IFrameworkDemandSet)(_dataFile.Data.DemandSets.DemandSet, Nothing)
                        _dataFile.DemandSetManager.SelectDemandSet(iFrameworkDemandSet, False, False)
                        _dataFile.RaiseRefresh(False, Me)
                        AppState.StatusManager.ShowStatus("Pasting.", True)
                        ' Segments in the clipboard beyond the file's segment count are read but
                        ' not pasted.
                        If (timeSegment <= _dataFile.TimeSegmentManager.NumberOfTimeSegments) Then
                            _dataFile.TimeSegmentManager.SetCurrentTimeSegment(timeSegment)
                            _dataFile.RaiseRefresh(False, Me)
                            AppState.StatusManager.ShowStatus("Pasting...", True)
                            Clipboard.SetText(setRows(iFrameworkDemandSet.Index.Value))
                            Me._activeForm.PasteData(True)
                        End If

                    Next
                    timeSegment += 1
                Loop

                MsgBox(Localisation.Translator.Translate("Data has been pasted."), MsgBoxStyle.Information, Nothing)
            Catch ex As ArgumentException
                MsgBox(Localisation.Translator.Translate(ex.Message), MsgBoxStyle.OkOnly, My.Application.Info.Title)
            End Try

            ' Segment 1 is selected again whether the paste completed or stopped.
            _dataFile.TimeSegmentManager.SetCurrentTimeSegment(1)
            _dataFile.RaiseRefresh(True, Me)
        End If

        ' Clears the Pasting status shown during the loop, including when there was no active
        ' form.
        AppState.StatusManager.ResetStatus()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        MyBase.Close()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' flag stays True when no routine ran, which includes a cancelled confirmation; the
        ' not-valid message is then shown instead of closing.
        Dim flag As Boolean = True
        ' The dialog is disabled while the routine runs and enabled again before any result
        ' message.
        Me.Enabled = False
        ' An unchecked copy box means paste. The options are tried in order (demand sets, then
        ' time segments, then everything), and the first checked one decides, even when the screen
        ' cannot do it.
        If (Not Me.chkCopy.Checked) Then
            If MsgBox(Localisation.Translator.Translate("If pasting, you may not be able to undo afterwards.  If in doubt, cancel this screen and save the file first.  Do you want to continue anyway?"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, My.Application.Info.Title) = MsgBoxResult.Ok Then
                EventLogHelper.LogEvent(_dataFile, Localisation.Translator.Translate("Paste all"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

                If Me.chkDemandsets.Checked Then
                    If (Me._activeForm.CanPasteAllDemandSets) Then
                        Me.PasteAllDemandSets()
                        flag = False
                    End If
                Else
                    If Me.chkTimeSegments.Checked Then
                        If (Me._activeForm.CanPasteAllTimeSegments) Then
                            Me.PasteAllTimeSegments()
                            flag = False
                        End If
                    Else
                        ' Everything needs both the demand-set and time-segment capability; And
                        ' evaluates both properties.
                        If Me.chkEverything.Checked AndAlso (Me._activeForm.CanPasteAllDemandSets And Me._activeForm.CanPasteAllTimeSegments) Then
                            Me.PasteEverything()
                            flag = False
                        End If
                    End If
                End If
            End If
        Else

            If Me.chkDemandsets.Checked Then
                If (Me._activeForm.CanCopyAllDemandSets) Then
                    Me.CopyAllDemandSets()
                    flag = False
                End If
            Else
                If Me.chkTimeSegments.Checked Then
                    If (Me._activeForm.CanCopyAllTimeSegments) Then
                        Me.CopyAllTimeSegments()
                        flag = False
                    End If
                Else
                    If (Me.chkEverything.Checked AndAlso (Me._activeForm.CanCopyAllDemandSets And Me._activeForm.CanCopyAllTimeSegments)) Then
                        Me.CopyEverything()
                        flag = False
                    End If
                End If
            End If
        End If

        Me.Enabled = True
        Me._activeForm.ResetFormState()
        If (flag) Then
            MsgBox(Localisation.Translator.Translate("The action you requested is not valid for the current screen or tab, or is not possible with the currently selected options."), MsgBoxStyle.Exclamation, My.Application.Info.Title)
        Else
            ' The paste routines show their own result message, so only the copy path reports
            ' success here.
            If Me.chkCopy.Checked Then
                UtilityRegistry.UtilUsageTracking.TrackEvent("Copy all demand sets/time segments", Nothing, Nothing)
                MsgBox(Localisation.Translator.Translate("Data has been copied to the clipboard."), MsgBoxStyle.Information, My.Application.Info.Title)
            ElseIf (Me.chkPaste.Checked) Then
                UtilityRegistry.UtilUsageTracking.TrackEvent("Paste all demand sets/time segments", Nothing, Nothing)
            End If
            MyBase.Close()
        End If

    End Sub
End Class
End Namespace
