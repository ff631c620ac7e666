' Lets the user build a list of file comparisons, each pairing an open data file with one analysis
' set and one demand set (or the entire file for either), and gives each entry its own display
' colour. The file dropdown drives the set dropdowns: changing the selected file refills both, and
' every add or delete refills them again. The refill makes entries consistent, so that a list
' either uses whole files or uses specific sets, never a mix. The grid is bound to a shared list
' of entries. ChosenFiles turns that list into a comparison group whose basis is the entry for the
' current file.
Imports Framework.FrameworkData
Imports Framework.DataFileNS
Imports System.ComponentModel
Imports Annotations
Imports App.Base
Imports App.Common
Imports App.FileManagement
Imports App.RunSets
Imports App.Utilities
Imports DataEditorFields
Imports Localisation

Namespace FrameworkGui.Forms
Friend Class frmCompareFiles
    ''' <summary>
    ''' Controls exist only after InitializeComponent, so translation, the checkbox setting and
    ''' Initialise must all come after it.
    ''' </summary>
    Public Sub New(ByVal fileManagerIn As OpenFileManager)
        fileManager = fileManagerIn

        InitializeComponent()

        Translator.TranslateFormAndComponents(Me, components)

        ' Setting Checked raises CheckedChanged, which writes the same value back to the settings.
        chkOnlyShowDifferences.Checked = AppHost.SettingsFramework.Compare_show_only_differences

        Initialise()
    End Sub

    ''' <summary>
    ''' Sets up the grid and dropdowns, then leaves OK disabled until at least one entry has been
    ''' added.
    ''' </summary>
    Private Sub Initialise()

        ' The list must exist before FillFileDropdown runs, because selecting a file fills the set
        ' dropdowns, and those read the list.
        mcollReportFiles = New SortableBindingList(Of ComparisonEntry)

        DataGridViewFiles.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewFiles.RowsDefaultCellStyle.Font = New Drawing.Font("Tahoma", 8)
        DataGridViewFiles.ColumnHeadersDefaultCellStyle.Font = New Drawing.Font("Tahoma", 8, Drawing.FontStyle.Bold)
        DataGridViewFiles.RowTemplate.Height = 18
        DataGridViewFiles.RowHeadersVisible = False
        DataGridViewFiles.SelectionMode = DataGridViewSelectionMode.CellSelect
        DataGridViewFiles.MultiSelect = False
        DataGridViewFiles.AllowUserToResizeRows = False

        ' Binding generates one column per public property of ComparisonEntry. Public fields are
        ' not bound, and FileToRun is hidden by Browsable(False). That is why a column named
        ' "Colour" exists here.
        DataGridViewFiles.DataSource = mcollReportFiles
        ' The colour cell is read-only because colours are changed only through the colour dialog
        ' on double-click.
        DataGridViewFiles.Columns("Colour").ReadOnly = True
        DataGridViewFiles.Refresh()

        Me.FillFileDropdown()

        ' The run-files option is shown only when the report utility supports running out-of-date
        ' files.
        chkRunFiles.Visible = UtilityRegistry.UtilReport.CanRunFileIfNotUptoDate
        btnOK.Enabled = False
    End Sub

    ''' <summary>
    ''' Setting SelectedItem to the current file raises SelectedIndexChanged, which fills the
    ''' analysis and demand dropdowns. If the current file is not among the open files, nothing is
    ''' selected and those dropdowns stay unfilled.
    ''' </summary>
    Private Sub FillFileDropdown()
        cmbFile.Items.Clear()

        For Each f As DataFile In fileManager.CurrentOpenFiles
            cmbFile.Items.Add(New FileChoice(f))
        Next

        For Each i As FileChoice In cmbFile.Items
            If i._dataFile.Equals(fileManager.CurrentFile) Then
                cmbFile.SelectedItem = i
            End If
        Next
    End Sub

    ''' <summary>
    ''' Offers "entire file" (a Nothing set) only while no entry uses a specific analysis set, and
    ''' offers the specific sets only while no entry uses the whole file. For example, once an entry
    ''' for set A exists, only named sets are listed. On an empty list, both kinds are offered.
    ''' </summary>
    Private Sub FillAnalysisSetDropdown()
        Dim dataFile As DataFile = CType(cmbFile.SelectedItem, FileChoice)._dataFile

        Dim currentSet As IFrameworkAnalysisSet = Nothing
        ' The previous choice is remembered so it can be reselected after the items are rebuilt. A
        ' Nothing here matches the entire-file choice.
        If cmbAnalysis.SelectedItem IsNot Nothing Then currentSet = CType(cmbAnalysis.SelectedItem, AnalysisSetChoice)._analysisSet

        Dim canAddAllSetsCurrentFile As Boolean = True
        Dim canAddAllSetsOtherFiles As Boolean = True
        For Each compFile As ComparisonEntry In mcollReportFiles
            If compFile._analysisSet IsNot Nothing Then
                canAddAllSetsCurrentFile = False
            Else : canAddAllSetsOtherFiles = False
            End If
        Next

        Me.cmbAnalysis.Items.Clear()
        If canAddAllSetsCurrentFile Then
            cmbAnalysis.Items.Add(New AnalysisSetChoice(dataFile, Nothing))
        End If

        If canAddAllSetsOtherFiles Then
            Dim sets As New List(Of Framework.FrameworkData.IFrameworkAnalysisSet)
            sets.AddRange(dataFile.Data.AnalysisSets.AnalysisSet)
            ' Sets are sorted for display only; the underlying collection order is not changed.
            sets.Sort(AppHost.ElvitroApplication.ComparerUniversal)

            For Each c As IFrameworkAnalysisSet In sets
                cmbAnalysis.Items.Add(New AnalysisSetChoice(dataFile, c))
            Next
        End If

        ' The add-all link appears only when the list already holds per-set entries and no
        ' whole-file entry.
        If Not canAddAllSetsCurrentFile And canAddAllSetsOtherFiles Then
            btnAddAllAnalysisSets.Visible = True
        Else : btnAddAllAnalysisSets.Visible = False
        End If

        ' The match is by reference, so the old selection survives only if the same set object is
        ' still offered.
        For Each set_ As AnalysisSetChoice In cmbAnalysis.Items
            If set_._analysisSet Is currentSet Then
                cmbAnalysis.SelectedItem = set_
            End If
        Next

        ' If the previous choice is no longer offered, selection falls back to the first item.
        If cmbAnalysis.SelectedItem Is Nothing Then
            cmbAnalysis.SelectedItem = cmbAnalysis.Items(0)
        End If
    End Sub

    ''' <summary>
    ''' Same rules as FillAnalysisSetDropdown, applied to demand sets and the entries' demand sets.
    ''' </summary>
    Private Sub FillDemandSetDropdown()
        Dim dataFile As DataFile = CType(cmbFile.SelectedItem, FileChoice)._dataFile

        Dim currentSet As IFrameworkDemandSet = Nothing
        If cmbDemand.SelectedItem IsNot Nothing Then currentSet = CType(cmbDemand.SelectedItem, DemandSetChoice)._demandSet

        Dim canAddAllSetsCurrentFile As Boolean = True
        Dim canAddAllSetsOtherFiles As Boolean = True
        For Each compFile As ComparisonEntry In mcollReportFiles
            If compFile._demandSet IsNot Nothing Then
                canAddAllSetsCurrentFile = False
            Else : canAddAllSetsOtherFiles = False
            End If
        Next

        Me.cmbDemand.Items.Clear()
        If canAddAllSetsCurrentFile Then
            cmbDemand.Items.Add(New DemandSetChoice(dataFile, Nothing))
        End If

        If canAddAllSetsOtherFiles Then
            Dim sets As New List(Of Framework.FrameworkData.IFrameworkDemandSet)
            sets.AddRange(dataFile.Data.DemandSets.DemandSet)
            sets.Sort(AppHost.ElvitroApplication.ComparerUniversal)

            For Each c As IFrameworkDemandSet In sets
                cmbDemand.Items.Add(New DemandSetChoice(dataFile, c))
            Next
        End If

        If Not canAddAllSetsCurrentFile And canAddAllSetsOtherFiles Then
            btnAddAllDemandSets.Visible = True
        Else : btnAddAllDemandSets.Visible = False
        End If

        For Each set_ As DemandSetChoice In cmbDemand.Items
            If set_._demandSet Is currentSet Then
                cmbDemand.SelectedItem = set_
            End If
        Next

        If cmbDemand.SelectedItem Is Nothing Then
            cmbDemand.SelectedItem = cmbDemand.Items(0)
        End If
    End Sub

    Private Sub DataGridViewFiles_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewFiles.CellDoubleClick
        ' The binding manager's Current is the entry for the clicked row, since clicking a cell
        ' moves the current position there.
        Dim bm As BindingManagerBase = DataGridViewFiles.BindingContext(DataGridViewFiles.DataSource, DataGridViewFiles.DataMember)
        ' Header double-clicks (row index -1) and clicks on columns other than Colour are ignored.
        If e.RowIndex >= 0 AndAlso Not bm.IsBindingSuspended AndAlso DataGridViewFiles.Columns(e.ColumnIndex).Name = "Colour" Then
            Dim reportingFile As ComparisonEntry = CType(bm.Current, ComparisonEntry)
            Dim c As New ColorDialog
            c.Color = reportingFile.Colour
            Dim result As DialogResult = c.ShowDialog()
            If result = DialogResult.OK Then
                reportingFile.Colour = c.Color
                ' Refresh re-runs CellFormatting so the cell background shows the new colour.
                DataGridViewFiles.Refresh()
            End If
        End If
    End Sub

    Private Sub DataGridViewFiles_CellFormatting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridViewFiles.CellFormatting
        ' Paints each Colour cell's background with its entry's colour, so the cell shows a swatch
        ' rather than only text.
        Dim rf As ComparisonEntry = DirectCast(DataGridViewFiles(e.ColumnIndex, e.RowIndex).OwningRow.DataBoundItem, ComparisonEntry)

        If DataGridViewFiles.Columns(e.ColumnIndex).Name = "Colour" Then
            DataGridViewFiles(e.ColumnIndex, e.RowIndex).Style.BackColor = rf.Colour
        End If
    End Sub

    Private Sub cmbFile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFile.SelectedIndexChanged
        Me.FillAnalysisSetDropdown()
        Me.FillDemandSetDropdown()
    End Sub

    Private Sub chkOnlyShowDifferences_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOnlyShowDifferences.CheckedChanged
        AppHost.SettingsFramework.Compare_show_only_differences = chkOnlyShowDifferences.Checked
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim dataFile As DataFile = CType(cmbFile.SelectedItem, FileChoice)._dataFile
        Dim analysisSet As IFrameworkAnalysisSet = CType(cmbAnalysis.SelectedItem, AnalysisSetChoice)._analysisSet
        Dim demandSet As IFrameworkDemandSet = CType(cmbDemand.SelectedItem, DemandSetChoice)._demandSet

        Me.AddReportFile(dataFile, analysisSet, demandSet)
    End Sub

    ''' <summary>
    ''' Picks the first palette colour not already used by an entry, adds the entry, and refreshes
    ''' the dropdowns so they follow the new list contents.
    ''' </summary>
    Private Sub AddReportFile(ByVal dataFile As DataFile, ByVal analysisSet As IFrameworkAnalysisSet, ByVal demandSet As IFrameworkDemandSet)
        Dim index As Integer = 0
        Dim colour As Color

        Dim existingColours As New List(Of Color)

        For Each compFile As ComparisonEntry In mcollReportFiles
            existingColours.Add(compFile.Colour)
        Next

        ' Index values 1 to 7 try palette slots 0 to 6 in turn. From 8 onward, random opaque
        ' colours are tried until one is unused. For example, if DarkBlue and Red are taken, index
        ' 1 and index 2 are rejected, and index 3 yields Green.
        Do
            index += 1
            If index >= 8 Then
                ' Rnd()*255 rounded gives each channel a value from 0 to 255; alpha 255 keeps the
                ' colour fully opaque.
                colour = Color.FromArgb(255, CInt(Rnd() * 255), CInt(Rnd() * 255), CInt(Rnd() * 255))
            Else
                colour = GetColour(index - 1)
            End If
        Loop While existingColours.Contains(colour)

        Dim newReport As New ComparisonEntry(dataFile, colour, analysisSet, demandSet)
        mcollReportFiles.Add(newReport)

        FillAnalysisSetDropdown()
        FillDemandSetDropdown()

        ' Once an entry has been added, the count is above zero, so OK becomes enabled.
        btnOK.Enabled = (mcollReportFiles.Count > 0)
    End Sub

    ''' <summary>
    ''' Adds one entry per analysis set of the selected file, in file order, each paired with the
    ''' currently selected demand set. A set is skipped when an entry with that exact
    ''' analysis/demand pair already exists.
    ''' </summary>
    Private Sub btnAddAllAnalysisSets_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles btnAddAllAnalysisSets.LinkClicked
        Dim dataFile As DataFile = CType(cmbFile.SelectedItem, FileChoice)._dataFile
        Dim analysisSet As IFrameworkAnalysisSet = CType(cmbAnalysis.SelectedItem, AnalysisSetChoice)._analysisSet
        Dim demandSet As IFrameworkDemandSet = CType(cmbDemand.SelectedItem, DemandSetChoice)._demandSet

        For Each aSet As IFrameworkAnalysisSet In dataFile.Data.AnalysisSets.AnalysisSet
            Dim found As Boolean = False
            For Each compFile As ComparisonEntry In mcollReportFiles
                If compFile._analysisSet Is aSet And compFile._demandSet Is demandSet Then found = True
            Next
            ' Each AddReportFile call refills both dropdowns, so the current selections may be
            ' rebuilt during this loop.
            If Not found Then AddReportFile(dataFile, aSet, demandSet)
        Next
    End Sub

    ''' <summary>
    ''' Mirrors the analysis-set version, adding each demand set paired with the currently selected
    ''' analysis set.
    ''' </summary>
    Private Sub btnAddAllDemandSets_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles btnAddAllDemandSets.LinkClicked
        Dim dataFile As DataFile = CType(cmbFile.SelectedItem, FileChoice)._dataFile
        Dim analysisSet As IFrameworkAnalysisSet = CType(cmbAnalysis.SelectedItem, AnalysisSetChoice)._analysisSet
        Dim demandSet As IFrameworkDemandSet = CType(cmbDemand.SelectedItem, DemandSetChoice)._demandSet

        For Each dSet As IFrameworkDemandSet In dataFile.Data.DemandSets.DemandSet
            Dim found As Boolean = False
            For Each compFile As ComparisonEntry In mcollReportFiles
                If compFile._demandSet Is dSet And compFile._analysisSet Is analysisSet Then found = True
            Next
            If Not found Then AddReportFile(dataFile, analysisSet, dSet)
        Next
    End Sub

    ''' <summary>
    ''' Gathers the distinct entries behind the selected cells and removes them. With MultiSelect
    ''' off, at most one cell is selected, so at most one entry goes.
    ''' </summary>
    Private Sub btnDelete_LinkClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.LinkClicked
        ' Get selected files
        Dim filesToRemove As New List(Of ComparisonEntry)
        Dim f As ComparisonEntry
        For Each c As DataGridViewCell In DataGridViewFiles.SelectedCells
            f = CType(DataGridViewFiles.Rows(DataGridViewFiles.SelectedCells(0).RowIndex).DataBoundItem, ComparisonEntry)
            If Not filesToRemove.Contains(f) Then filesToRemove.Add(f)
        Next

        For Each f In filesToRemove
            mcollReportFiles.Remove(f)
        Next

        ' After removal, the whole-file/specific-set restrictions may lift, so both dropdowns are
        ' rebuilt.
        FillAnalysisSetDropdown()
        FillDemandSetDropdown()

        btnOK.Enabled = (mcollReportFiles.Count > 0)
    End Sub

#Region "Types"

    ''' <summary>
    ''' Wraps a data file for the combo box, which shows each item through ToString.
    ''' </summary>
    Private Class FileChoice
        Public ReadOnly _dataFile As DataFile

        Public Sub New(ByVal fileIn As DataFile)
            _dataFile = fileIn
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayNames.GetFileDisplayName(_dataFile)
        End Function
    End Class

    ''' <summary>
    ''' An analysis-set choice whose set is Nothing stands for the entire file.
    ''' </summary>
    Private Class AnalysisSetChoice
        Public ReadOnly _dataFile As DataFile
        Public ReadOnly _analysisSet As IFrameworkAnalysisSet

        Public Sub New(ByVal dataFileIn As DataFile, ByVal analysisSetIn As IFrameworkAnalysisSet)
            _dataFile = dataFileIn
            _analysisSet = analysisSetIn
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayNames.GetAnalysisSetDisplayName(_dataFile, _analysisSet)
        End Function
    End Class

    ''' <summary>
    ''' A demand-set choice whose set is Nothing stands for the entire file.
    ''' </summary>
    Private Class DemandSetChoice
        Public ReadOnly _dataFile As DataFile
        Public ReadOnly _demandSet As IFrameworkDemandSet

        Public Sub New(ByVal dataFileIn As DataFile, ByVal demandSetIn As IFrameworkDemandSet)
            _dataFile = dataFileIn
            _demandSet = demandSetIn
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayNames.GetDemandSetDisplayName(_dataFile, _demandSet)
        End Function
    End Class

    ''' <summary>
    ''' One row of the grid. Its public properties become the bound columns, and the readonly fields
    ''' keep the underlying file and set objects for matching by reference.
    ''' </summary>
    Private Class ComparisonEntry

        Private mColour As Color
        Public ReadOnly _dataFile As DataFile
        Public ReadOnly _analysisSet As IFrameworkAnalysisSet
        Public ReadOnly _demandSet As IFrameworkDemandSet

        ' Locally defined as only shows the data file name
        <LocalisedDisplayName("File")> Public ReadOnly Property Name() As String
            Get
                Return DisplayNames.GetFileDisplayName(_dataFile)
            End Get
        End Property

        ' Locally defined, as analysis set might be null
        <LocalisedDisplayName("Analysis Set")> Public ReadOnly Property AnalysisSetName() As String
            Get
                Return DisplayNames.GetAnalysisSetDisplayName(_dataFile, _analysisSet)
            End Get
        End Property

        ' Locally defined, as demand set might be null
        <LocalisedDisplayName("Demand Set")> Public ReadOnly Property DemandSetName() As String
            Get
                Return DisplayNames.GetDemandSetDisplayName(_dataFile, _demandSet)
            End Get
        End Property

        <LocalisedDisplayName("Colour")> Public Property Colour() As Color
            Get
                Return mColour
            End Get
            Set(ByVal value As Color)
                mColour = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a new ComparisonFile on each read, capturing the colour at that moment.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property FileToRun() As ComparisonFile
            Get
                Return New ComparisonFile(_dataFile, Colour, _analysisSet, _demandSet)
            End Get
        End Property

        Public Sub New(ByVal dataFileIn As DataFile, ByVal colourIn As Color, ByVal analysisSetIn As IFrameworkAnalysisSet, ByVal demandSetIn As IFrameworkDemandSet)
            _dataFile = dataFileIn
            mColour = colourIn
            _analysisSet = analysisSetIn
            _demandSet = demandSetIn
        End Sub
    End Class

    Private Class DisplayNames

        Public Shared Function GetFileDisplayName(ByVal dataFile As DataFile) As String
            ' Shows the file name shortened by GetAbbreviatedFileName with an argument of 10.
            Return dataFile.FileName.GetAbbreviatedFileName(10)
        End Function

        ''' <summary>
        ''' A Nothing set shows a translated "[Entire file]" label. Otherwise, the heading comes
        ''' from the item node that the presentation rules build for the set.
        ''' </summary>
        Public Shared Function GetAnalysisSetDisplayName(ByVal dataFile As DataFile, ByVal analysisSet As IFrameworkAnalysisSet) As String
            Dim result As String
            If analysisSet Is Nothing Then
                result = Translator.Translate("[Entire file]")
            Else
                result = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, analysisSet).Heading
            End If
            Return result
        End Function

        Public Shared Function GetDemandSetDisplayName(ByVal dataFile As DataFile, ByVal demandSet As IFrameworkDemandSet) As String
            Dim result As String
            If demandSet Is Nothing Then
                result = Translator.Translate("[Entire file]")
            Else
                result = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, demandSet).Heading
            End If
            Return result
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Maps palette slots 0 to 7 to fixed colours and throws for any other index.
    ''' </summary>
    Private Function GetColour(ByVal fileIndex As Integer) As Color
        Dim result As Color

        Select Case fileIndex
            Case 0
                result = Color.DarkBlue
            Case 1
                result = Color.Red
            Case 2
                result = Color.Green
            Case 3
                result = Color.Purple
            Case 4
                result = Color.Cyan
            Case 5
                result = Color.Orange
            Case 6
                result = Color.DarkSeaGreen
            Case 7
                result = Color.RosyBrown
            Case Else
                Throw New ApplicationException(String.Format("Comparison tool : Can not return colour for file {0}, file should not exist", fileIndex))
        End Select

        Return result
    End Function

#Region "Properties"

    ''' <summary>
    ''' Supplies the open files and the current file, which is used both for the initial dropdown
    ''' selection and for choosing the basis file.
    ''' </summary>
    Private fileManager As OpenFileManager
    ''' <summary>
    ''' Shared state for the grid binding, the dropdown rules, colour selection and ChosenFiles.
    ''' </summary>
    Private mcollReportFiles As SortableBindingList(Of ComparisonEntry)

    ''' <summary>
    ''' The basis is the first entry whose data file equals the current file, or the first entry if
    ''' none does. It is removed from the rest. For example, for entries B, C(current), D, the basis
    ''' is C and the others are B and D. First requires at least one entry.
    ''' </summary>
    Public ReadOnly Property ChosenFiles() As ComparisonGroup
        Get
            Dim reportFiles As New List(Of ComparisonFile)
            For Each file As ComparisonEntry In mcollReportFiles
                reportFiles.Add(file.FileToRun)
            Next

            Dim basisFile As ComparisonFile = reportFiles.First
            For Each file As ComparisonFile In reportFiles
                If file.DataFile.Equals(fileManager.CurrentFile) Then
                    basisFile = file
                    Exit For
                End If
            Next
            reportFiles.Remove(basisFile)

            Return New ComparisonGroup(basisFile, reportFiles)
        End Get
    End Property

    ''' <summary>
    ''' Reads the checkbox directly, so it is meaningful only when that option was made visible.
    ''' </summary>
    Public ReadOnly Property RunFilesIfNotUptoDate() As Boolean
        Get
            Return chkRunFiles.Checked
        End Get
    End Property

#End Region

End Class
End Namespace
