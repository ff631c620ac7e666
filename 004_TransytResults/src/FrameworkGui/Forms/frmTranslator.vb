' A form for viewing and editing the translations held by TranslationManager.LanguageManager,
' shown in five grids (all, missing, active, unsaved, hidden), each bound to its own sortable list
' of TranslationRow. loadData rebuilds every list from the language manager, applies the English
' and translation filter boxes, and then restores each grid's scroll position. A 100 ms timer
' polls the filter boxes and the active-string count, and calls loadData only when one of them has
' changed. Double-click, hide, update, save and reset actions change the language manager and then
' call loadData directly. Cell formatting colours the translation column by comparing it with the
' English column and its {0} to {8} placeholders, and edits and saves are refused until the
' translation service reports it is using the latest data from the web.
Imports System.ComponentModel
Imports App.Utilities
Imports LanguageManagement

Namespace FrameworkGui.Forms
Friend Class frmTranslator
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Declared WithEvents so t_Tick can handle its Tick event; a Timer with Interval, Start and
    ''' Tick raises Tick on the UI thread, so it can touch the grids and text boxes directly.
    ''' </summary>
    Private WithEvents t As New Timer()

    ''' <summary>
    ''' VB runs the field initializers after MyBase.New, so the five binding lists already exist
    ''' when the grids are bound below; the grids are bound while the lists are still empty and fill
    ''' through the later Clear/Add calls in loadData.
    ''' </summary>
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)

        InitializeComponent()

        dataGridViewAll.DataSource = dataBindingSourceAll

        dataGridViewAll.AllowUserToResizeRows = False
        dataGridViewAll.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 8, FontStyle.Bold)
        dataGridViewAll.AllowUserToOrderColumns = True
        dataGridViewAll.AllowUserToResizeColumns = True
        ' Fill mode shares the grid width among the generated English, Translation and Translator
        ' columns.
        dataGridViewAll.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        dataGridViewMissing.DataSource = dataBindingSourceMissing

        dataGridViewMissing.AllowUserToResizeRows = False
        dataGridViewMissing.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 8, FontStyle.Bold)
        dataGridViewMissing.AllowUserToOrderColumns = True
        dataGridViewMissing.AllowUserToResizeColumns = True
        dataGridViewMissing.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        dataGridViewActiveGathering.DataSource = dataBindingSourceActive

        dataGridViewActiveGathering.AllowUserToResizeRows = False
        dataGridViewActiveGathering.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 8, FontStyle.Bold)
        dataGridViewActiveGathering.AllowUserToOrderColumns = True
        dataGridViewActiveGathering.AllowUserToResizeColumns = True
        dataGridViewActiveGathering.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        dataGridViewUnsaved.DataSource = dataBindingSourceUnsaved

        dataGridViewUnsaved.AllowUserToResizeRows = False
        dataGridViewUnsaved.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 8, FontStyle.Bold)
        dataGridViewUnsaved.AllowUserToOrderColumns = True
        dataGridViewUnsaved.AllowUserToResizeColumns = True
        dataGridViewUnsaved.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill


        dataGridViewHidden.DataSource = dataBindingSourceHidden

        dataGridViewHidden.AllowUserToResizeRows = False
        dataGridViewHidden.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 8, FontStyle.Bold)
        dataGridViewHidden.AllowUserToOrderColumns = True
        dataGridViewHidden.AllowUserToResizeColumns = True
        dataGridViewHidden.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        'Set Timer which will monitor the Active Translations and refresh the dGV when needed
        t.Interval = 100
        ' t_Tick stops and restarts the timer, so each 100 ms wait counts from the end of the
        ' previous check.
        t.Start()

        ' Initial fill; this also records the filter texts and active count that t_Tick compares
        ' against.
        loadData()
    End Sub
    ''' <summary>
    ''' Ignores both arguments and rebuilds every grid from the language manager.
    ''' </summary>
    Protected Overrides Sub OnRefresh(ByVal boolIn As Boolean, ByVal sourceIn As Object)
        loadData()
    End Sub

    ''' <summary>
    ''' One immutable grid row; the DisplayName attributes give the column headers. The code reads
    ''' the English text from Cells(0) and colours ColumnIndex 1, so it depends on English and
    ''' Translation being generated as the first two columns.
    ''' </summary>
    Private Class TranslationRow
        <DisplayName("English")>
        Public ReadOnly Property English As String

        <DisplayName("Translation")>
        Public ReadOnly Property Translation As String

        <DisplayName("Translator")>
        Public ReadOnly Property Translator As String

        Sub New(ByVal englishIn As String, ByVal translationIn As String, ByVal translatorIn As String)
            English = englishIn
            Translation = translationIn
            Translator = translatorIn

        End Sub
    End Class


    ''' <summary>
    ''' One list per grid; loadData clears and refills each list on every reload.
    ''' </summary>
    Private dataBindingSourceAll As New SortableBindingList(Of TranslationRow)
    Private dataBindingSourceMissing As New SortableBindingList(Of TranslationRow)
    Private dataBindingSourceActive As New SortableBindingList(Of TranslationRow)
    Private dataBindingSourceUnsaved As New SortableBindingList(Of TranslationRow)
    Private dataBindingSourceHidden As New SortableBindingList(Of TranslationRow)

    ''' <summary>
    ''' The filter texts used by the last loadData; t_Tick compares the text boxes against them to
    ''' decide whether to reload.
    ''' </summary>
    Private filterEnglishLast As String = ""
    Private filterTranslationLast As String = ""
    ''' <summary>
    ''' The ActiveStrings count at the last load; t_Tick reloads when the live count differs.
    ''' </summary>
    Private activeStringCount As Integer = -1
    ''' <summary>
    ''' Records the filters and active count first, so the timer's comparisons match what is
    ''' displayed. It then saves each grid's top row, refills all five lists, restores the scroll
    ''' positions and updates the Save button caption.
    ''' </summary>
    Private Sub loadData()
        filterTranslationLast = txtFilterTranslation.Text
        filterEnglishLast = txtFilterEnglish.Text


        activeStringCount = TranslationManager.LanguageManager.TranslationService.ActiveStrings.Count

        'Store scroll positions in datagridviews
        Dim rowALL = dataGridViewAll.FirstDisplayedScrollingRowIndex()
        Dim rowMissing = dataGridViewMissing.FirstDisplayedScrollingRowIndex()
        Dim rowActive = dataGridViewActiveGathering.FirstDisplayedScrollingRowIndex()
        Dim rowUnsaved = dataGridViewUnsaved.FirstDisplayedScrollingRowIndex()
        Dim rowHidden = dataGridViewHidden.FirstDisplayedScrollingRowIndex()

        'Load ALL
        dataBindingSourceAll.Clear()
        For Each englishStringTemp In TranslationManager.LanguageManager.AllStrings
            ' A case-insensitive substring test done by lowering both sides, so the filter "SAVE"
            ' matches "Save file". An empty filter matches every string because Contains("") is
            ' True.
            If Not englishStringTemp.ToLower.Contains(filterEnglishLast.ToLower) Then Continue For
            Dim ts = TranslationManager.LanguageManager.GetEntry(englishStringTemp)
            ' Deleted entries are left out of the All, Missing and Active lists and appear only in
            ' Hidden.
            If Not ts._isDeleted Then
                Dim translationStringTest As String = ts._translation
                If translationStringTest.ToLower.Contains(filterTranslationLast.ToLower) Then
                    Dim translatorNameTemp As String = ts._translatedBy
                    dataBindingSourceAll.Add(New TranslationRow(englishStringTemp, translationStringTest, translatorNameTemp))
                End If
            End If
        Next

        'Load Missing
        dataBindingSourceMissing.Clear()
        For Each englishStringTemp In TranslationManager.LanguageManager.AllStrings
            If Not englishStringTemp.ToLower.Contains(filterEnglishLast.ToLower) Then Continue For
            Dim ts = TranslationManager.LanguageManager.GetEntry(englishStringTemp)
            If Not ts._isDeleted Then
                Dim translationStringTest As String = ts._translation
                If translationStringTest.ToLower.Contains(filterTranslationLast.ToLower) Then
                    Dim translatorNameTemp As String = ts._translatedBy
                    'Missing Translations
                    If (englishStringTemp.Trim = translationStringTest.Trim) Then
                        dataBindingSourceMissing.Add(New TranslationRow(englishStringTemp, translationStringTest, translatorNameTemp))
                    End If
                End If
            End If
        Next

        'Load Active
        dataBindingSourceActive.Clear()
        ' Same filters and deleted check as All, but the loop walks only the strings the
        ' translation service has gathered as active.
        For Each englishStringTemp In TranslationManager.LanguageManager.TranslationService.ActiveStrings
            If Not englishStringTemp.ToLower.Contains(filterEnglishLast.ToLower) Then Continue For
            Dim ts = TranslationManager.LanguageManager.GetEntry(englishStringTemp)
            If Not ts._isDeleted Then
                Dim translationStringTest As String = ts._translation
                If translationStringTest.ToLower.Contains(filterTranslationLast.ToLower) Then
                    Dim translatorNameTemp As String = ts._translatedBy
                    dataBindingSourceActive.Add(New TranslationRow(englishStringTemp, translationStringTest, translatorNameTemp))
                End If
            End If
        Next

        'Load Unsaved
        dataBindingSourceUnsaved.Clear()
        ' Unlike the other lists, no filter and no deleted check are applied, so every updated
        ' string shows whatever the filter boxes hold.
        For Each englishStringTemp In TranslationManager.LanguageManager.TranslationService.UpdatedStrings
            Dim ts = TranslationManager.LanguageManager.GetEntry(englishStringTemp)
            Dim translationStringTemp = ts._translation
            Dim translatorNameTemp = ts._translatedBy
            dataBindingSourceUnsaved.Add(New TranslationRow(englishStringTemp, translationStringTemp, translatorNameTemp))
        Next

        'Load Hidden
        dataBindingSourceHidden.Clear()
        ' The inverse of the deleted check in the other loops: only deleted entries pass into
        ' Hidden.
        For Each englishStringTemp In TranslationManager.LanguageManager.AllStrings
            If Not englishStringTemp.ToLower.Contains(filterEnglishLast.ToLower) Then Continue For
            Dim ts = TranslationManager.LanguageManager.GetEntry(englishStringTemp)
            If Not ts._isDeleted Then
                Continue For
            End If
            Dim translationStringTest As String = ts._translation
            If translationStringTest.ToLower.Contains(filterTranslationLast.ToLower) Then
                Dim translatorNameTemp As String = ts._translatedBy
                dataBindingSourceHidden.Add(New TranslationRow(englishStringTemp, translationStringTest, translatorNameTemp))
            End If
        Next

        ' Setting FirstDisplayedScrollingRowIndex outside 0..RowCount-1 throws, hence the RowCount
        ' guard and the clamp. For example, a saved row 40 with only 10 rows left becomes 9, and a
        ' saved -1 becomes 0.
        If dataGridViewAll.RowCount > 0 Then
            dataGridViewAll.FirstDisplayedScrollingRowIndex() = Math.Max(0, Math.Min(rowALL, dataGridViewAll.RowCount - 1))
        End If

        If dataGridViewActiveGathering.RowCount > 0 Then
            dataGridViewActiveGathering.FirstDisplayedScrollingRowIndex() = Math.Max(0, Math.Min(rowActive, dataGridViewActiveGathering.RowCount - 1))
        End If

        If dataGridViewMissing.RowCount > 0 Then
            dataGridViewMissing.FirstDisplayedScrollingRowIndex() = Math.Max(0, Math.Min(rowMissing, dataGridViewMissing.RowCount - 1))
        End If

        If dataGridViewUnsaved.RowCount > 0 Then
            dataGridViewUnsaved.FirstDisplayedScrollingRowIndex() = Math.Max(0, Math.Min(rowUnsaved, dataGridViewUnsaved.RowCount - 1))
        End If

        If dataGridViewHidden.RowCount > 0 Then
            dataGridViewHidden.FirstDisplayedScrollingRowIndex() = Math.Max(0, Math.Min(rowHidden, dataGridViewHidden.RowCount - 1))
        End If

        ' Shows the number of pending updates, for example "Save To Web (3 Unsaved)".
        btnSave.Text = $"Save To Web ({TranslationManager.LanguageManager.TranslationService.UpdatedStrings.Count} Unsaved)"
    End Sub

    ''' <summary>
    ''' Returns False when any placeholder {0} to {8} in the first argument is absent from the
    ''' second. cellFormatting passes English first, so English "Found {0} of {1}" against the
    ''' translation "Found {0}" fails at i = 1. Placeholders from {9} up are not checked.
    ''' </summary>
    Private Function formatMatches(ByVal matchToBeFormatted As String, ByVal refrenceString As String) As Boolean
        For i As Integer = 0 To 8
            If matchToBeFormatted.Contains("{" & i & "}") Then
                If Not refrenceString.Contains("{" & i & "}") Then
                    Return False
                End If
            End If
        Next i
        Return True
    End Function

    ''' <summary>
    ''' The reverse test: it returns False when a placeholder in the second argument (the
    ''' translation) is absent from the first (the English). For example, English "Found {0}"
    ''' against the translation "{0} found in {1}" fails at i = 1.
    ''' </summary>
    Private Function formatMatchesOld(ByVal matchToBeFormatted As String, ByVal refrenceString As String) As Boolean
        For i As Integer = 0 To 8
            If refrenceString.Contains("{" & i & "}") Then
                If Not matchToBeFormatted.Contains("{" & i & "}") Then
                    Return False
                End If
            End If
        Next i
        Return True
    End Function

    ''' <summary>
    ''' Clearing ActiveStrings and reloading also resets activeStringCount, so the next tick does
    ''' not reload a second time.
    ''' </summary>
    Private Sub btnResetActive_Click(sender As Object, e As EventArgs) Handles btnResetActive.Click
        TranslationManager.LanguageManager.TranslationService.ActiveStrings.Clear()
        loadData()
    End Sub

    ''' <summary>
    ''' Stopping first keeps the timer from firing again while loadData or this check is running.
    ''' </summary>
    Private Sub t_Tick(sender As Object, e As EventArgs) Handles t.Tick

        t.Stop()
        Dim changed As Boolean = False

        'only reload data every so often
        If txtFilterTranslation.Text <> filterTranslationLast Then
            changed = True
        End If
        If txtFilterEnglish.Text <> filterEnglishLast Then
            changed = True
        End If
        ' Only the count is compared, so changes that leave the number of active strings unchanged
        ' do not trigger a reload here.
        If TranslationManager.LanguageManager.TranslationService.ActiveStrings.Count <> activeStringCount Then
            changed = True
        End If

        If changed Then
            loadData()
        End If

        t.Start()

    End Sub

#Region "Double click to translate"

    ''' <summary>
    ''' Each grid passes itself to the shared handler, so the row index is read from the grid that
    ''' was clicked.
    ''' </summary>
    Private Sub dataGridViewAll_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGridViewAll.CellDoubleClick
        cellDoubleClick(e, dataGridViewAll)
    End Sub
    Private Sub dataGridViewMissing_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGridViewMissing.CellDoubleClick
        cellDoubleClick(e, dataGridViewMissing)
    End Sub
    Private Sub dataGridViewActiveGathering_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGridViewActiveGathering.CellDoubleClick
        cellDoubleClick(e, dataGridViewActiveGathering)
    End Sub
    Private Sub dataGridViewUnsaved_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGridViewUnsaved.CellDoubleClick
        cellDoubleClick(e, dataGridViewUnsaved)
    End Sub
    Private Sub dataGridViewHidden_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGridViewHidden.CellDoubleClick
        cellDoubleClick(e, dataGridViewHidden)
    End Sub
    ''' <summary>
    ''' RowIndex is -1 for a double-click on the column header, which is ignored. Column 0 holds the
    ''' English key.
    ''' </summary>
    Private Sub cellDoubleClick(ByVal dataGridViewCellEventArgs As DataGridViewCellEventArgs, ByVal dataGridView As DataGridView)
        If dataGridViewCellEventArgs.RowIndex < 0 Then Exit Sub
        Dim englishString = dataGridView.Rows(dataGridViewCellEventArgs.RowIndex).Cells(0).Value.ToString()
        doubleClickCell(englishString)
    End Sub
    ''' <summary>
    ''' Refuses edits until the service is using the latest web data. An InputBox prefilled with the
    ''' current translation returns "" on Cancel, and blank or whitespace input changes nothing.
    ''' Otherwise the trimmed text is stored, so "  Abrir " is saved as "Abrir".
    ''' </summary>
    Private Sub doubleClickCell(ByVal englishString As String)
        If Not TranslationManager.LanguageManager.TranslationService.UsingLatestFromWeb Then
            MsgBox("Translations must be updated from the Web Service before any changes are made.")
            Exit Sub
        End If

        Dim currentTranslation = TranslationManager.LanguageManager.GetEntry(englishString)._translation
        Dim newTranslation = InputBox($"Enter new Translation{vbNewLine}'{englishString}'", "Translate", currentTranslation) 'returns "" if user presses cancel

        If newTranslation.Trim().Length <> 0 Then
            TranslationManager.LanguageManager.SetTranslation(englishString, newTranslation.Trim())
            loadData()
        End If

    End Sub
#End Region

#Region "Colours"

    ''' <summary>
    ''' Colours only column 1 (the translation). The checks run in order and a later one overwrites
    ''' the colour: yellow for text equal to the English, orange for a dropped English placeholder,
    ''' red for an extra one. For example, English "Found {0}" with the translation "Hallado {2}"
    ''' ends up red, and an identical translation stays yellow.
    ''' </summary>
    Private Sub cellFormatting(ByVal dataGridViewCellFormattingEventArgs As DataGridViewCellFormattingEventArgs, ByVal dataGridView As DataGridView)
        If dataGridViewCellFormattingEventArgs.ColumnIndex <> 1 Then Exit Sub

        ' Value is called with ToString with no null check, so a translation cell without a value
        ' would throw here.
        Dim fromCell As String = dataGridViewCellFormattingEventArgs.Value.ToString().Trim()
        Dim refCell As String = dataGridView.Rows(dataGridViewCellFormattingEventArgs.RowIndex).Cells(0).Value.ToString().Trim()

        'Format background
        If fromCell = refCell Then
            dataGridViewCellFormattingEventArgs.CellStyle.BackColor = Color.Yellow 'bad: same as refrence string
        End If

        If Not formatMatches(refCell, fromCell) Then
            dataGridViewCellFormattingEventArgs.CellStyle.BackColor = Color.Orange 'bad: missing params
        End If

        If Not formatMatchesOld(refCell, fromCell) Then
            dataGridViewCellFormattingEventArgs.CellStyle.BackColor = Color.Red 'bad: too many params
        End If

    End Sub

    ''' <summary>
    ''' Each grid routes to the shared helper with itself, so Cells(0) is read from the grid being
    ''' painted.
    ''' </summary>
    Private Sub dataGridViewAll_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dataGridViewAll.CellFormatting
        cellFormatting(e, dataGridViewAll)
    End Sub
    Private Sub dataGridViewMissing_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dataGridViewMissing.CellFormatting
        cellFormatting(e, dataGridViewMissing)

    End Sub
    Private Sub dataGridViewActiveGathering_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dataGridViewActiveGathering.CellFormatting
        cellFormatting(e, dataGridViewActiveGathering)
    End Sub

    Private Sub dataGridViewUnsaved_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dataGridViewUnsaved.CellFormatting
        cellFormatting(e, dataGridViewUnsaved)

    End Sub
    Private Sub dataGridViewHidden_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dataGridViewHidden.CellFormatting
        cellFormatting(e, dataGridViewHidden)
    End Sub
#End Region 'Colours

    ''' <summary>
    ''' No direct reload: the next timer tick sees the text boxes differ from the last filters and
    ''' calls loadData.
    ''' </summary>
    Private Sub btnClearFilter_Click(sender As Object, e As EventArgs) Handles btnClearFilter.Click
        txtFilterTranslation.Clear()
        txtFilterEnglish.Clear()
    End Sub

    ''' <summary>
    ''' Pulls the current language from the web service, then rebuilds the grids before confirming.
    ''' </summary>
    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        TranslationManager.LanguageManager.TranslationService.PullLatest(TranslationManager.LanguageManager.CurrentLanguage)
        loadData()
        MsgBox("Update from web service finished", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "Translator")
    End Sub

    ''' <summary>
    ''' Pushing uses the same latest-data gate as editing; the reload afterwards refreshes the
    ''' Unsaved tab and the count in the button caption.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If Not TranslationManager.LanguageManager.TranslationService.UsingLatestFromWeb Then
            MsgBox("Translations must be updated from the Web Service before any changes are made.", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "Translator")
            Exit Sub
        End If

        TranslationManager.LanguageManager.TranslationService.PushUpdates(TranslationManager.LanguageManager.CurrentLanguage)
        loadData()
        MsgBox("Save to web service finished", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "Translator")
    End Sub

    ''' <summary>
    ''' Picks the grid matching the selected tab and returns column 0 of its current row. When there
    ''' is no current row, CurrentRow is Nothing, the exception is swallowed and "" is returned; ""
    ''' is also returned when no tab matches.
    ''' </summary>
    Private Function getCurrentEnglishString() As String
        Dim englishStringTemp As String = ""
        Try
            Select Case tabs.SelectedIndex()
                Case tabs.TabPages.IndexOf(tabALL)
                    englishStringTemp = dataGridViewAll.CurrentRow.Cells(0).Value.ToString()
                Case tabs.TabPages.IndexOf(tabMissing)
                    englishStringTemp = dataGridViewMissing.CurrentRow.Cells(0).Value.ToString()
                Case tabs.TabPages.IndexOf(tabActive)
                    englishStringTemp = dataGridViewActiveGathering.CurrentRow.Cells(0).Value.ToString()
                Case tabs.TabPages.IndexOf(tabUnsaved)
                    englishStringTemp = dataGridViewUnsaved.CurrentRow.Cells(0).Value.ToString()
                Case tabs.TabPages.IndexOf(tabHidden)
                    englishStringTemp = dataGridViewHidden.CurrentRow.Cells(0).Value.ToString()
            End Select
        Catch
            'Nothing selected
        End Try

        Return englishStringTemp
    End Function

    ''' <summary>
    ''' Wired to Button1; shows the translation service's history text for the selected string, and
    ''' does nothing when no row is selected.
    ''' </summary>
    Private Sub btnViewHistory_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim englishStringTemp As String = getCurrentEnglishString()

        If englishStringTemp <> "" Then
            MsgBox(TranslationManager.LanguageManager.TranslationService.GetHistory(englishStringTemp), MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "Translator")
        End If

    End Sub

    ''' <summary>
    ''' Wired to Button2; toggling the deleted flag moves the string between the Hidden tab and the
    ''' others on the reload.
    ''' </summary>
    Private Sub btnHide_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim englishStringTemp As String = getCurrentEnglishString()

        If englishStringTemp <> "" Then
            TranslationManager.LanguageManager.ToggleDeleted(englishStringTemp)
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' The file name and result are read before the dialog helper is disposed. Nothing is written
    ''' unless the user confirms with OK.
    ''' </summary>
    Private Sub btnExportStrings_Click(sender As Object, e As EventArgs) Handles btnExportStrings.Click

        Dim saveFileDialog As New FrameworkGui.Controls.SaveFileDialogHelper()
        saveFileDialog.Filter = "Text File | *.txt"
        Dim res = saveFileDialog.ShowDialog()
        Dim nameOfFile = saveFileDialog.Filename
        saveFileDialog.Dispose()

        If res = DialogResult.OK Then

            Using myOutput As New IO.StreamWriter(nameOfFile)

            ' Deleted entries are skipped, so the file matches the All tab without its filters.
            For Each englishStringTemp In TranslationManager.LanguageManager.AllStrings
                Dim ts = TranslationManager.LanguageManager.GetEntry(englishStringTemp)

                If Not ts._isDeleted Then
                    ' One entry per line with "¬" between the English and the translation, for
                    ' example "Open¬Abrir".
                    myOutput.WriteLine(englishStringTemp & "¬" & ts._translation)
                End If
            Next

            End Using
        End If
    End Sub
End Class
End Namespace
