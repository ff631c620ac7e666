' Copy, paste and refresh logic for the OD matrix form. The shown tab decides which grid is copied
' or pasted, and BuildMatrixList decides whether the operation covers the selected matrix or every
' matrix in the network. Each listed matrix is made the active element in turn so the tab controls
' show it, and is then copied or pasted through that tab's control; afterwards the first matrix is
' made active again. The choice to cover all matrices is asked once and kept in _copyAllChoice and
' _pasteAllMatrices until ResetFormState clears the flag. OnRefreshData resolves the selected
' matrix, taking the padlock into account, and then either fills every tab through SetInputs or
' hides them through ShowNoMatrixState.
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYT_GUI.Forms.ODMatrixData

    Partial Public Class frmODMatrixData
        Inherits TRANSYT_GUI.Forms.frmCommonTemplate

        ''' <summary>
        ''' Number of matrices in the last list BuildMatrixList built, reported through
        ''' NumberOfItemsForCopyPaste; it stays 1 until a copy or paste has run.
        ''' </summary>
        Private _copyItemCount As Integer = 1

        ''' <summary>
        ''' VB runs field initialisers after MyBase.New, so this helper sees whatever the base
        ''' constructor stored in dataFile.
        ''' </summary>
        Private _resultantFlowsHelper As New TRANSYT.Utilities.MatrixResultantFlowsHelper(dataFileTransyt)

        ''' <summary>
        ''' While True, switching tabs does not trigger a refresh.
        ''' </summary>
        Private _isDirty As Boolean = False

        ''' <summary>
        ''' The matrix the zone drop-downs were last filled for; SetInputs compares against it by
        ''' reference so that the lists are not refilled on every refresh.
        ''' </summary>
        Private _zoneListMatrix As ODMatrix = Nothing

        Public ReadOnly Property dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt
            Get
                ' Runtime cast of the base data file; it fails with InvalidCastException if the
                ' form was given a data file that is not a DataFileTransyt.
                Return CType(CObj(dataFile), TRANSYT.DataFileNS.DataFileTransyt)
            End Get
        End Property

        ''' <summary>
        ''' Gives the base template this form's main tab control.
        ''' </summary>
        Protected Overrides Function GetTabFlowsControl() As System.Windows.Forms.TabControl
            Return TabFlows
        End Function

#Region " Constructor"

        ''' <summary>
        ''' Binds every matrix view to the data file, then sets the placeholder texts and the
        ''' starting tab, and only then calls OnRefresh, so the first load runs against fully
        ''' prepared controls.
        ''' </summary>
        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
            MyBase.New(dataFileIn)
            ' Required by the Form Designer.
            InitializeComponent()
            ' Translate the forms user interface.
            Localisation.Translator.TranslateFormAndComponents(Me, _components)
            'Initialise Objects
            dmFlowEntry.SetDataFile(dataFileIn)
            dmFlowResultant.SetDataFile(dataFileIn)

            dmJourneyTime.SetDataFile(dataFileIn)
            dmJourneyDist.SetDataFile(dataFileIn)

            ' Both grids start with manual-selection filtering; UpdateLocationsGrid later sets the
            ' node list that the locations grid filters to.
            dgvPaths.Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
            dgvPaths.CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection
            dgvLocations.Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
            dgvLocations.CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection


            Me.dmFlowEntry.DefaultGridString = Localisation.Translator.Translate("No Matrix Selected.")
            Me.dmFlowResultant.DefaultGridString = Localisation.Translator.Translate("No Matrix Selected.")

            Me.dmJourneyTime.DefaultGridString = Localisation.Translator.Translate("No Matrix Selected.")
            Me.dmJourneyDist.DefaultGridString = Localisation.Translator.Translate("Display ODMatrix Distances Disabled.")

            Me.dgvPaths.DefaultGridString = Localisation.Translator.Translate("No Matrix Selected.")
            Me.dgvLocations.DefaultGridString = Localisation.Translator.Translate("No Matrix Selected.")

            'Set the Tab to show the input data.
            Me.TabFlows.SelectedTab = Me.tabInput

            ' Stays hidden until SetInputs finds a user-equilibrium matrix.
            Me.lblWarningForUE.Visible = False

            lstOdmatrix.SetDataFile(Me.dataFile)

            ' Triggers the first load of the selected matrix into the views.
            Me.OnRefresh(True, Me)
        End Sub

        ''' <summary>
        ''' Clearing the flag makes the next BuildMatrixList ask again whether to cover all
        ''' matrices.
        ''' </summary>
        Public Overrides Sub ResetFormState()

            Me._pasteAllMatrices = False


        End Sub

#End Region

#Region " Copy Navigation Tree Node "

        Public Overrides ReadOnly Property FormDataHasDescription As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' BuildMatrixList sets this to 1 or to the number of matrices in the network.
        ''' </summary>
        Public Overrides ReadOnly Property NumberOfItemsForCopyPaste As Integer
            Get
                Return _copyItemCount
            End Get
        End Property

        Public Overrides ReadOnly Property CanCopy As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanPaste As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The shown tab's grid of each matrix BuildMatrixList gives, as PasteData reads them back:
        ''' one block per matrix, each starting with its header row, blank rows between blocks.
        ''' </summary>
        Public Overrides Function CopyData(Optional ByVal bUserAllSelectedItems As Boolean = False) As String

            ' The list always holds at least the selected matrix; BuildMatrixList throws when no
            ' matrix is selected.
            Dim selectedMatrices As List(Of ODMatrix) = BuildMatrixList(bUserAllSelectedItems)
            Dim copiedBlocks As New List(Of String)

            For Each selectedMatrix In selectedMatrices

                ' Each matrix is made active before its copy, because the tab controls show
                ' whichever matrix is current.
                dataFile.SelectedItems.SetActiveItem(Nothing, New ActiveDataNavigation.ActiveElement(dataFile, selectedMatrix.FlowMatrix.Parent, False))

                ' The shown tab decides which control is copied. The General tab has nothing to
                ' copy and ends the copy at once with an empty string, even when several matrices
                ' were listed. An unknown tab throws.
                Select Case TabFlows.SelectedTab.Name
                    Case tabGeneral.Name
                        Return ""
                    Case tabInput.Name
                        copiedBlocks.Add(dmFlowEntry.Copy)
                    Case tabOutput.Name
                        copiedBlocks.Add(dmFlowResultant.Copy)
                    Case tabJourneyTime.Name
                        copiedBlocks.Add(dmJourneyTime.Copy)
                    Case tabJourneyDist.Name
                        copiedBlocks.Add(dmJourneyDist.Copy)
                    Case tabLocations.Name
                        copiedBlocks.Add(dgvLocations.Copy)
                    Case tabPaths.Name
                        copiedBlocks.Add(dgvPaths.Copy)
                    Case Else
                        Throw New NotImplementedException("Tab Error")
                End Select

            Next

            ' The loop leaves the last matrix active, so the first one is made active again; in
            ' the single-matrix case this restores the user's own selection.
            dataFile.SelectedItems.SetActiveItem(Nothing,
                New ActiveDataNavigation.ActiveElement(dataFile, selectedMatrices.First.FlowMatrix.Parent, False))

            ' Example: blocks "A" and "B" are joined as "A", CRLF, CRLF, "B", which produces the
            ' blank row that PasteData drops.
            Return String.Join(vbCrLf & vbCrLf, copiedBlocks)

        End Function

        Public Overrides Sub PasteData(Optional ByVal bUserAllSelectedItems As Boolean = False)

            Dim selectedMatrices As List(Of ODMatrix) = BuildMatrixList(bUserAllSelectedItems)

            ' Splits only on CRLF, so a lone LF stays inside a row. An empty clipboard gives one
            ' empty row, and nothing is pasted.
            Dim pastedRawText As List(Of String) = Clipboard.GetText.Split(New String() {vbCrLf}, StringSplitOptions.None).ToList

            ' Cuts the rows into blocks. Each row containing a backslash starts a new block, blank
            ' rows are dropped, and rows before the first backslash row are discarded. Example:
            ' rows "h\1", "1", "", "h\2", "2" give the blocks {"h\1","1"} and {"h\2","2"}.
            Dim cliboardMatrices As New List(Of List(Of String))
            For Each rowText In pastedRawText
                If rowText.Contains("\") Then
                    cliboardMatrices.Add(New List(Of String))
                End If
                ' Count must be non-zero so that Last has a block to append to.
                If cliboardMatrices.Count <> 0 And rowText <> "" Then
                    cliboardMatrices.Last.Add(rowText)
                End If
            Next

            ' With no backslash row, all non-blank rows form a single block.
            If cliboardMatrices.Count = 0 Then
                ' Example: rows "1,2", "", "3,4" become one block of two rows.
                Dim plainRows As List(Of String) = pastedRawText.Where(Function(r) r <> "").ToList
                If plainRows.Count = 0 Then
                    Return
                End If
                cliboardMatrices.Add(plainRows)
            End If

            ' Maps each target matrix to the text it receives, with the block's rows joined again
            ' by CRLF.
            Dim cliboardMatricess As New Dictionary(Of ODMatrix, String)

            ' BuildMatrixList sets this whenever an all-items request is made, even if the user
            ' answered No. In that case selectedMatrices holds one matrix, so exactly one block is
            ' accepted.
            If _pasteAllMatrices Then

                ' Blocks are paired with matrices by position, and the Yes list follows the order
                ' of ODMatrixs. Example: three matrices and two pasted blocks throw before
                ' anything is pasted.
                If selectedMatrices.Count <> cliboardMatrices.Count Then
                    Throw New ArgumentException("The number of matrices in the pasted data doesn't match the number of matrices in the file.")
                Else
                    For index = 0 To cliboardMatrices.Count - 1
                        Dim pastedString = String.Join(vbCrLf, cliboardMatrices(index))
                        cliboardMatricess.Add(selectedMatrices(index), pastedString)
                    Next
                End If

            Else

                ' With the flag clear, BuildMatrixList returned only the selected matrix, so only
                ' the first block is used and any later blocks are ignored.
                Dim pastedString = String.Join(vbCrLf, cliboardMatrices.First)
                cliboardMatricess.Add(selectedMatrices.First, pastedString)

            End If

            For Each selectedMatrix In selectedMatrices

                ' Every listed matrix has an entry, because each branch above covers the whole
                ' list.
                Dim pastedString = cliboardMatricess(selectedMatrix)

                ' Making the matrix active makes the controls show it, so the paste below lands in
                ' the matrix now on screen.
                dataFile.SelectedItems.SetActiveItem(Nothing, New ActiveDataNavigation.ActiveElement(dataFile, selectedMatrix.FlowMatrix.Parent, False))

                ' The General tab pastes nothing and returns at the first matrix. The result and
                ' journey tabs are display-only, so they show a message and paste nothing. The
                ' three editable views log an audit event before the paste is applied.
                Select Case TabFlows.SelectedTab.Name
                    Case tabGeneral.Name

                        Return

                    Case tabInput.Name

                        ' The event is logged before the assignment, so it is recorded even if the
                        ' paste setter throws.
                        AuditTrail.EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Paste Entry Flows"), "",
                                    Framework.DataFileNS.EventLogging.EnumEventType.None)

                        dmFlowEntry.Paste = pastedString

                    Case tabOutput.Name

                        MsgBox(Localisation.Translator.Translate("Cannot Paste Resultant Matrix. The Resultant Matrix is for display purposes only."),
                               MsgBoxStyle.OkOnly, My.Application.Info.Title)

                    Case tabJourneyTime.Name

                        MsgBox(
                            Localisation.Translator.Translate(
                                "Cannot Paste Journey Time Matrix. The Journey Time Matrix is for display purposes only."),
                            MsgBoxStyle.OkOnly, My.Application.Info.Title)

                    Case tabJourneyDist.Name

                        MsgBox(
                            Localisation.Translator.Translate(
                                "Cannot Paste Journey Distance Matrix. The Journey Distance Matrix is for display purposes only."),
                            MsgBoxStyle.OkOnly, My.Application.Info.Title)

                    Case tabLocations.Name

                        AuditTrail.EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Paste Local Matrix Locations"), "",
                                    Framework.DataFileNS.EventLogging.EnumEventType.None)

                        dgvLocations.Paste = pastedString

                    Case tabPaths.Name

                        AuditTrail.EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Paste Local Matrix Paths"), "",
                                    Framework.DataFileNS.EventLogging.EnumEventType.None)

                        dgvPaths.Paste = pastedString

                    Case Else

                        Throw New NotImplementedException("Tab Error")

                End Select

            Next


            'Paste will end with the last item pasted if we are pasting multiple items so reselect the first item that was pasted

            dataFile.SelectedItems.SetActiveItem(Nothing,
                New ActiveDataNavigation.ActiveElement(dataFile, selectedMatrices.First.FlowMatrix.Parent, False))

        End Sub

        Private Function BuildMatrixList(ByVal bUserAllSelectedItems As Boolean) As List(Of ODMatrix)

            'This function is called in copy and paste.  It returns either the single selected matrix or
            'all the matrices in the document depending on the arguement passed in

            Dim selectedMatrices As List(Of ODMatrix)

            ' OnRefreshData fills _originSet; without a resolved matrix, neither copy nor paste
            ' can go on.
            If _originSet IsNot Nothing Then

                Dim selectedMatrix As ODMatrix = CType(_originSet.DataNode, ODMatrix)

                ' _pasteAllMatrices marks that the user was already asked. Until ResetFormState
                ' clears it, later calls reuse the stored _copyAllChoice without asking again.
                If Not _pasteAllMatrices Then

                    'If we haven't allready prompted the user then prompt the user to see if they want to copy
                    'just the selected matrix or all the matrics. note that if bUserAllSelectedItems is true then 
                    'that tells us to add all items to the clipboard regardless of what the message box says

                    If bUserAllSelectedItems AndAlso dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs.Count > 1 Then

                        ' The question is asked only for an all-items request in a file with more
                        ' than one matrix; otherwise the choice is fixed at No.
                        _copyAllChoice =
                            MsgBox(
                                Localisation.Translator.Translate("Would you like to copy/paste all matrices in this file?"),
                                MsgBoxStyle.YesNo, My.Application.Info.Title)

                    Else

                        _copyAllChoice = MsgBoxResult.No

                    End If

                    ' The flag follows the request, not the answer, so a No is remembered too and
                    ' later calls reuse it.
                    If bUserAllSelectedItems Then

                        _pasteAllMatrices = True

                    End If

                End If

                ' Yes covers every matrix in network order and No covers only the selected one.
                ' _copyItemCount follows the list size, for example 3 for a file with three
                ' matrices after a Yes.
                If _copyAllChoice = MsgBoxResult.Yes Then

                    ' ToList builds a new list, so callers that add to or remove from it leave the
                    ' network's collection unchanged.
                    selectedMatrices = dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs.Select(Function(m) m).ToList
                    _copyItemCount = selectedMatrices.Count

                ElseIf _copyAllChoice = MsgBoxResult.No Then

                    selectedMatrices = New List(Of ODMatrix) From {selectedMatrix}
                    _copyItemCount = selectedMatrices.Count

                Else

                    Throw New NotImplementedException("Unexpected message box result")

                End If

            Else

                ' Both CopyData and PasteData reach this when no matrix is resolved.
                Throw New ArgumentNullException("_selectedODMatrix", "No OD matrix selected")

            End If

            Return selectedMatrices

        End Function

        Public Overrides ReadOnly Property CanCopyAllDemandSets As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanPasteAllDemandSets As Boolean
            Get
                Return CanPaste
            End Get
        End Property

        Public Overrides ReadOnly Property CanCopyAllTimeSegments As Boolean
            Get
                ' Copying across all time segments is allowed only on the input, locations and
                ' paths tabs; General and the display-only result tabs return False.
                Select Case TabFlows.SelectedTab.Name
                    Case tabGeneral.Name

                        Return False

                    Case tabInput.Name

                        Return True

                    Case tabOutput.Name

                        Return False

                    Case tabJourneyTime.Name

                        Return False

                    Case tabJourneyDist.Name

                        Return False

                    Case tabLocations.Name

                        Return True

                    Case tabPaths.Name

                        Return True

                    Case Else

                        Throw New NotImplementedException("Tab Error")

                End Select
            End Get
        End Property

        Public Overrides ReadOnly Property CanPasteAllTimeSegments As Boolean
            Get
                ' Pasting across time segments is offered only on the input tab while the padlock
                ' is unlocked.
                If TabFlows.SelectedTab.Name = tabInput.Name And padlockODMatrix.Locked = False Then
                    Return CanPaste
                End If

                Return False

            End Get
        End Property

        ''' <summary>
        ''' Runs on every refresh. It resolves which matrix the form shows, considering only
        ''' ODMatrix items and passing the padlock, then fills the matrix list, sets the title, and
        ''' fills or blanks the tabs.
        ''' </summary>
        Protected Overrides Sub OnRefreshData()

            'Update the items that will be affected by a change to the selected matrix location


            _originSet = App.Base.UtilityRegistry.UtilSelection.ResolveSelection(dataFile, _originSet, padlockODMatrix,
                                                                     New List(Of App.FileLoading.DataItemKind) From
                                                                         {
                                                                             App.FileLoading.DataItemKind.ODMatrix
                                                                         })
            ' The resolved selection may be Nothing; the matrix then stays Nothing, which leads to
            ' the no-matrix state below.
            Dim SelectedODMatrixLocation As ODMatrix = Nothing
            If Not _originSet Is Nothing Then
                SelectedODMatrixLocation = CType(_originSet.DataNode, ODMatrix)
            End If


            lstOdmatrix.LoadItems(dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs, SelectedODMatrixLocation,
                                     AddressOf GetMatrixLabel)
            ' While the padlock is locked, the list is disabled so the shown matrix cannot be
            ' switched from it.
            lstOdmatrix.Enabled = Not padlockODMatrix.Locked

            'Update the title of the current tab
            SetSelectedItem("ODMATRIX", SelectedODMatrixLocation)

            If SelectedODMatrixLocation IsNot Nothing Then
                SetInputs(SelectedODMatrixLocation)
            Else
                ShowNoMatrixState()
            End If

            ' The estimate control is hidden and disabled on every refresh, whichever matrix is
            ' shown.
            ODMUEstimate.Visible = False
            ODMUEstimate.Enabled = False


        End Sub

        ''' <summary>
        ''' Counterpart of SetInputs: it hides the tabs and disables every command and grid, so
        ''' nothing acts on a missing matrix.
        ''' </summary>
        Protected Sub ShowNoMatrixState()

            'Hide and disable the relevant user interface.

            Me.lblNoODMatrix.Visible = True


            Me.TabFlows.Visible = False

            Me.Text = String.Format(Localisation.Translator.Translate("OD Matrix Data - No Current Matrix"))
            Me.UECalculate.Visible = False
            Me.lblWarningForUE.Visible = False


            Me.cmdClearPaths.Enabled = False
            Me.cmdResetFlows.Enabled = False
            Me.cmdCalculatePaths.Enabled = False
            Me.cmdAllocateFlows.Enabled = False

            Me.lblNotAutoGenerate.Visible = False
            Me.lblAutoGenerate.Visible = False
            Me.dmJourneyTime.Enabled = False
            Me.dmJourneyDist.Enabled = False
            Me.dgvLocations.Enabled = False
            Me.dgvPaths.Enabled = False
            Me.dmFlowEntry.Enabled = False
            Me.dmFlowResultant.Enabled = False

        End Sub

        ''' <summary>
        ''' Shows the tabs for the matrix and fills the view of the selected tab. The calculate
        ''' actions are off while the matrix calculates itself; the local-matrix assignment is
        ''' offered for user-equilibrium allocation.
        ''' </summary>
        Protected Sub SetInputs(ByVal matrix As ODMatrix)

            Me.lblNoODMatrix.Visible = False
            Me.TabFlows.Visible = True

            ' The title states whether the padlock holds the form on this matrix.
            If padlockODMatrix.Locked Then
                Me.Text = String.Format(Localisation.Translator.Translate("OD Matrix Data - Locked to Matrix {0}"), matrix.Name.Value)
            Else
                Me.Text = String.Format(Localisation.Translator.Translate("OD Matrix Data - Matrix {0}"), matrix.Name.Value)
            End If

            ' A self-calculating matrix keeps the four path and flow commands disabled; with
            ' AutoCalculate False, all four are enabled.
            Dim autoCalculate As Boolean = matrix.AutoCalculate.Value
            Me.lblAutoGenerate.Visible = autoCalculate
            Me.lblNotAutoGenerate.Visible = Not autoCalculate
            Me.cmdCalculatePaths.Enabled = Not autoCalculate
            Me.cmdAllocateFlows.Enabled = Not autoCalculate
            Me.cmdResetFlows.Enabled = Not autoCalculate
            Me.cmdClearPaths.Enabled = Not autoCalculate

            Dim isUserEquilibrium As Boolean = (matrix.AllocationMode.Value = MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode.UserEquilibrium)
            Me.UECalculate.Visible = isUserEquilibrium
            Me.lblWarningForUE.Visible = isUserEquilibrium

            ' The zone lists are filled once per matrix, so a refresh keeps the zones chosen.
            If matrix IsNot _zoneListMatrix Then
                _zoneListMatrix = matrix
                PopulateZoneDropDowns(matrix)
            End If

            ' Every view is reloaded on each call; UpdateLocationsGrid does real work only when
            ' its tab is shown.
            LoadFlowEntries(matrix)
            LoadFlowResultants(matrix)
            RefreshJourneyTime(matrix)
            RefreshJourneyDistance(matrix)
            UpdateLocationsGrid(matrix)
            LoadPathsGrid(matrix)

        End Sub

        ''' <summary>
        ''' Used by lstOdmatrix to label each matrix; it returns the report section's subheading and
        ''' ignores the model object.
        ''' </summary>
        Private Function GetMatrixLabel(ByVal modelObject As Core.IModelObject,
                                        ByVal section As DataEditorFields.ReportSection) As String

            Return section.Subheading

        End Function

        ''' <summary>
        ''' A padlock change re-runs the selection, so locking or unlocking takes effect at once.
        ''' </summary>
        Private Sub RefreshCurrentMatrix() Handles padlockODMatrix.StateChanged
            OnRefreshData()
        End Sub

        ''' <summary>
        ''' One handler serves the main and inner tab controls: each tab switch refreshes the views
        ''' unless _isDirty is set.
        ''' </summary>
        Private Sub OnTabControlSelectedIndexChanged(sender As Object, e As EventArgs) _
            Handles TabFlows.SelectedIndexChanged, tabControlFlows.SelectedIndexChanged,
            tabControlJourneyTime.SelectedIndexChanged, tabControlPaths.SelectedIndexChanged,
            tabControlJourneyDist.SelectedIndexChanged

            If Not _isDirty Then
                OnRefresh(False, sender)
            End If
        End Sub


        ''' <summary>
        ''' Moving the track bar refreshes the form in the same way a tab switch does.
        ''' </summary>
        Private Sub OnTabControlSelectionRefresh(sender As Object, e As EventArgs) Handles TrackBar1.Scroll
            OnRefresh(False, sender)
        End Sub

        ''' <summary>
        ''' Fills the locations grid only while its tab is shown; on any other tab, the grid is just
        ''' disabled.
        ''' </summary>
        Private Sub UpdateLocationsGrid(ByVal matrix As ODMatrix)

            'Disable the datagrid if the location tab is not selected

            If Me.TabFlows.SelectedTab IsNot Nothing AndAlso Me.TabFlows.SelectedTab.Name = Me.tabLocations.Name Then

                Me.dgvLocations.Enabled = True

                RebuildFlowTabs()

                ' The columns come from the default fields of the location schema, and the filter
                ' node list limits the rows to this matrix's locations.
                Dim Schema As SchemaModel.SchemaElement = matrix.Locations.Locations.Schema

                Dim fieldLayout As New DataGridLayouts.FieldLayout(dataFile, Schema)

                fieldLayout.LoadDefaultFields()

                dgvLocations.SetDatagridFields(fieldLayout)

                dgvLocations.DisplayBreadcrumbDepth = 1

                dgvLocations.CurrentItemSet.FilterItemsNodeList = matrix.Locations.Locations

            Else
                Me.dgvLocations.Enabled = False

            End If

        End Sub

#End Region


    End Class

End Namespace
