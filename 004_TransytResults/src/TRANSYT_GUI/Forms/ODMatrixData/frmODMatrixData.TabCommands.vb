' Runs the flow-allocation commands and fills the result tabs of the OD matrix form. It covers the
' journey time and distance grids, the reset, allocate, calculate-paths, clear-paths and assign
' buttons, cell styling for three grids, and the From/To zone filter of the paths grid. Each
' button reads the ODMatrix behind _originSet and stops with a message when none is selected. All
' but Clear Paths wrap their work in a Try that reports failures in a message box, and all five
' then call dataFile.RaiseRefresh. The assign command fills _matricesByKey and _pathItemsByKey
' from a newly built allocation network. BuildRouteAssignment, FindLocation, CollectPathItems and
' the two-pass run all read those dictionaries, so the dictionaries must be filled before any of
' them runs.
#Region " Imports "

Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports TransytFlowAllocation
Imports TransytFlowAllocation.AllocationNetwork.Factories
Imports Core
Imports Utilities
Imports ItemEditors
Imports CellFormatting
Imports Cpdm.Units
Imports FlowAllocation.Paths
Imports App.WideAreaAllocation
Imports App.Base
Imports App.Common
Imports ProgressReporting
Imports App.RouteCreation
Imports DataTypes
Imports TransytResults
Imports FlowAllocation

#End Region


Namespace TRANSYT_GUI.Forms.ODMatrixData

Partial Public Class frmODMatrixData
   Inherits TRANSYT_GUI.Forms.frmCommonTemplate

#Region " Declarations "


   ''' <summary>
   ''' Turns a nested dictionary into grid rows: each inner dictionary becomes one row of CellValue,
   ''' in the enumeration order of the outer and inner dictionaries. Keys are dropped, and rows take
   ''' the length of their own inner dictionary, so they need not be equal. An empty outer
   ''' dictionary gives an empty list.
   ''' </summary>
   Private Function BuildFlowRows(ByVal flowsDictDictionary As Dictionary(Of String, Dictionary(Of String, Object))) As List(Of List(Of CellValue))
      Dim lstFlowContainerList As New List(Of List(Of CellValue))

      For Each dict As Dictionary(Of String, Object) In flowsDictDictionary.Values
         Dim lstFC As New List(Of CellValue)

         For Each entry As Object In dict.Values
            lstFC.Add(New CellValue(entry))
         Next

         lstFlowContainerList.Add(lstFC)
      Next

      Return lstFlowContainerList

   End Function

#End Region


   ''' <summary>
   ''' Colours a resultant-flow cell red with white text when its backing item reports a warning.
   ''' Only cells tagged with a ValueCellFormatter are touched.
   ''' </summary>
   Private Sub ApplyWarningCellStyle(cell As DataGridViewCell) Handles dmFlowResultant.SetupCellStyle
      If TypeOf cell.Tag Is ValueCellFormatter Then

         ' The colours are reset to white and black first, so a cell whose warning has cleared
         ' does not keep the red style from an earlier pass.
         cell.Style.BackColor = Color.White
         cell.Style.ForeColor = Color.Black

         ' Expects the backing object to be a DataItemWithWarning; CType raises
         ' InvalidCastException for any other type.
         If CType(TryCast(cell.Tag, ValueCellFormatter).Value.BackingObject, DataItemWithWarning).GotWarning = True Then
            cell.Style.BackColor = Color.Red
            cell.Style.ForeColor = Color.White
         End If


      End If
   End Sub


   ''' <summary>
   ''' Fills the journey time grid only while its tab is the selected one; otherwise the grid is
   ''' just disabled, so hidden tabs cost no rebuild.
   ''' </summary>
   Private Sub RefreshJourneyTime(ByVal matrix As ODMatrix)
      If TabFlows.SelectedTab IsNot Nothing AndAlso TabFlows.SelectedTab.Name = tabJourneyTime.Name Then

         dmJourneyTime.Enabled = True

         Me.RebuildFlowTabs()

         ' Row and column headings are the same sorted zone list, so the grid is square. Three
         ' zones give a 3×3 grid of nine editors.
         Dim indices As List(Of String) = MatrixHeadings.GetMatrixFlowHeaders(matrix)
         indices.Sort(AppState.Comparer)

         ' Get Flows
         Dim flowsDict As Dictionary(Of String, Dictionary(Of String, DoubleField)) = Nothing
         Dim af As New GroupedDictionaryBuilder(Of ODMatrixFlowMatrixFlowelement, DoubleField)
         ' The selected sub-tab chooses the delegate that turns each flow element into the
         ' DoubleField shown. Grouping is always by from/to location.
         Select Case tabControlJourneyTime.SelectedTab.Name
            Case tabJourneyTimeAll.Name
               ' The "All" tab keeps every zone. The vehicle tabs prune the headings through
               ' RemoveUnusedZones, with True for cars, buses and trams and False for pedestrians.
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestination)
            Case tabJourneyTimeCars.Name
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestinationCar)
               RemoveUnusedZones(matrix, indices, True)
            Case tabJourneyTimeBuses.Name
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestinationBus)
               RemoveUnusedZones(matrix, indices, True)
            Case tabJourneyTimeTrams.Name
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestinationTram)
               RemoveUnusedZones(matrix, indices, True)
            Case tabJourneyTimePeds.Name
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestinationPed)
               RemoveUnusedZones(matrix, indices, False)
            ' A sub-tab not listed here stops the refresh with an exception rather than showing a
            ' grid built with the wrong measure.
            Case Else
               Throw New NotImplementedException("Unknown Journey Time Type")
         End Select
         Dim flows As New List(Of List(Of DataItemEditor))
         For Each orig As String In indices

            ' Add current row
            Dim currentRow As New List(Of DataItemEditor)
            For Each value As String In indices
               ' Every ordered pair of the remaining headings must be present in flowsDict; a
               ' missing origin or destination raises KeyNotFoundException.
               Dim matrixFlow As IDataItem = flowsDict(orig)(value)

               ' Each cell gets an editor bound to its DoubleField within the current data file,
               ' so the grid shows the live model values.
               Dim flow As DataItemEditor = DataItemEditorFactory.Create(Me.dataFile, matrixFlow)

               currentRow.Add(flow)
            Next
            flows.Add(currentRow)
         Next

         dmJourneyTime._useDefaultFont = False
         ' The font size follows TrackBar1, so the zoom slider scales this grid; the row height
         ' factor is fixed at 1.0.
         dmJourneyTime._defaultFontSize = TrackBar1.Value
         dmJourneyTime._rowHeightFactor = 1.0
         dmJourneyTime.ApplyMatrixData(indices, flows, 8, "22222", MarkerStyle.HideTotals, MarkerStyle.HideTotals, False)
      Else
         dmJourneyTime.Enabled = False
      End If

   End Sub

   ''' <summary>
   ''' Same flow as RefreshJourneyTime, but for the journey distance tab and the "…Dist" normalising
   ''' delegates. Pruning follows the same rule: none for "All", True for vehicles, False for
   ''' pedestrians.
   ''' </summary>
   Private Sub RefreshJourneyDistance(ByVal matrix As ODMatrix)
      If TabFlows.SelectedTab IsNot Nothing AndAlso TabFlows.SelectedTab.Name = tabJourneyDist.Name Then

         dmJourneyDist.Enabled = True

         Me.RebuildFlowTabs()

         Dim indices As List(Of String) = MatrixHeadings.GetMatrixFlowHeaders(matrix)
         indices.Sort(AppState.Comparer)

         ' Get Flows
         Dim flowsDict As Dictionary(Of String, Dictionary(Of String, DoubleField)) = Nothing
         Dim af As New GroupedDictionaryBuilder(Of ODMatrixFlowMatrixFlowelement, DoubleField)
         Select Case Me.tabControlJourneyDist.SelectedTab.Name
            Case tabJourneyDistAll.Name
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestinationDist)
            Case tabJourneyDistCars.Name
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestinationCarDist)
               RemoveUnusedZones(matrix, indices, True)
            Case tabJourneyDistBuses.Name
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestinationBusDist)
               RemoveUnusedZones(matrix, indices, True)
            Case tabJourneyDistTrams.Name
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestinationTramDist)
               RemoveUnusedZones(matrix, indices, True)
            Case tabJourneyDistPeds.Name
               flowsDict = af.BuildNestedDictionary(matrix.FlowMatrix.Flowelements, _
                                          AddressOf _resultantFlowsHelper.GetFromToLocations, AddressOf _resultantFlowsHelper.GetNormalizedDestinationPedDist)
               RemoveUnusedZones(matrix, indices, False)
            Case Else
               Throw New NotImplementedException("Unknown Journey Distance Type")
         End Select
         Dim flows As New List(Of List(Of DataItemEditor))
         For Each orig As String In indices

            ' Add current row
            Dim currentRow As New List(Of DataItemEditor)
            For Each value As String In indices
               ' As in the time grid, every pair of the pruned headings must exist in flowsDict,
               ' or the lookup throws.
               Dim matrixFlow As IDataItem = flowsDict(orig)(value)

               Dim flow As DataItemEditor = DataItemEditorFactory.Create(Me.dataFile, matrixFlow)

               currentRow.Add(flow)
            Next
            flows.Add(currentRow)
         Next

         dmJourneyDist._useDefaultFont = False
         dmJourneyDist._defaultFontSize = TrackBar1.Value
         dmJourneyDist._rowHeightFactor = 1.0
         dmJourneyDist.ApplyMatrixData(indices, flows, 8, "22222", MarkerStyle.HideTotals, MarkerStyle.HideTotals, False)
      Else
         dmJourneyDist.Enabled = False
      End If

   End Sub

    ''' <summary>
    ''' Resets the selected matrix's flows through OdMatrixAllocator.AllocateOdMatrixFlows for the
    ''' current time segment, after a Yes/No confirmation.
    ''' </summary>
    Private Sub ResetFlowsClick(sender As Object, e As EventArgs) Handles cmdResetFlows.Click
        If Me._originSet Is Nothing Then
            MessageBox.Show(Translator.Translate("No Matrix Selected"))
            Exit Sub
        End If

        Dim matrix As ODMatrix = Nothing
        If Not _originSet Is Nothing Then
            matrix = CType(_originSet.DataNode, ODMatrix)
        End If

        ' Confirm Flow Reset
        If MessageBox.Show(Translator.Translate("Warning, Are you sure you want to reset all Path flows and subsequent link flows to the minimum of 10 PCU/Hr ?"), Translator.Translate("Flow Allocation Tool - Reset Flows"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then Exit Sub

        Try
            Dim currentTimeSegment As Integer = Me.dataFile.TimeSegmentManager.CurrentTimeSegment

            OdMatrixAllocator.AllocateOdMatrixFlows(matrix, currentTimeSegment)
        Catch ex As Exception
            ' The doubled CR/LF puts a blank line between the translated heading and the exception
            ' text.
            MessageBox.Show(String.Format(Translator.Translate("Error, Flow Reset Failed.{0}{1}"), ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10), ex.Message), Translator.Translate("Flow Allocation Tool Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' The refresh runs whether or not the reset threw, so views show whatever state the model
        ' was left in.
        Me.dataFile.RaiseRefresh(True, Me)
    End Sub


#Region " Tab Functions "

   ''' <summary>
   ''' A constant True, for an enabling check that should never disable anything.
   ''' </summary>
   Private Function IsAlwaysEnabled() As Boolean
      Return True
   End Function


    ''' <summary>
    ''' Allocates flows for the selected matrix against an allocation network built for the current
    ''' time segment.
    ''' </summary>
    Private Sub AllocateFlowsClick(sender As Object, e As EventArgs) Handles cmdAllocateFlows.Click


        ' The context is created before validation because context.CheckId is the predicate that
        ' picks the matching allocation matrix further down.
        Dim context As New ODMatrixContext()

        ' Validation
        If Me._originSet Is Nothing Then
            MsgBox(Translator.Translate("No Matrix Selected"))
            Exit Sub
        End If

        ' The selected ODMatrix is stored in the context so that CheckId has something to compare
        ' the network's matrices against.
        context.Matrix = Nothing
        If Not _originSet Is Nothing Then
            context.Matrix = CType(_originSet.DataNode, ODMatrix)
        End If


        Try
            Dim currentTimeSegment As Integer = Me.dataFile.TimeSegmentManager.CurrentTimeSegment

            ' Enumerable.Single requires exactly one network matrix to pass CheckId. Zero or
            ' several matches throw InvalidOperationException, which the Catch below reports.
            OdMatrixAllocator.DispatchAllocation(Enumerable.Single(Of AllocationNetwork.ODMatrix)(NetworkFactory.BuildAllocationWithSides(dataFileTransyt.TransytData, currentTimeSegment).ODMatrices, AddressOf context.CheckId), currentTimeSegment)

        Catch ex As Exception
            MessageBox.Show(String.Format(Translator.Translate("Error, Flow Allocate Failed.{0}{1}"), ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10), ex.Message), Translator.Translate("Flow Allocation Tool Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Me.dataFile.RaiseRefresh(True, Me)

        ' usage tracking
        UtilityRegistry.UtilUsageTracking.TrackEvent("Local flow allocation", Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Calculates paths for the selected matrix and reports how many paths it then holds.
    ''' </summary>
    Private Sub CalculatePathsClick(sender As Object, e As EventArgs) Handles cmdCalculatePaths.Click
        If Me._originSet Is Nothing Then
            MessageBox.Show(Translator.Translate("No Matrix Selected"))
            Exit Sub
        End If

        Dim matrix As ODMatrix = Nothing
        If Not _originSet Is Nothing Then
            matrix = CType(_originSet.DataNode, ODMatrix)
        End If


        Try

            FlowAllocationPathCalculation.CalculatePaths(Me.dataFile, CType(Me.dataFile, DataFileTransyt).TransytData, matrix)
            ' The count is read after the calculation, so it is the total number of paths in the
            ' matrix, not only the newly found ones.
            Dim count As Integer = matrix.Paths.Paths.Count

            MessageBox.Show(String.Format(Translator.Translate("Path Calculation Complete. {0}Found {1} Paths."), ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10), count), Translator.Translate("Flow Allocation Tool - Calculate Paths"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(String.Format(Translator.Translate("Error, Calculate Paths Failed.{0}{1}"), ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10), ex.Message), Translator.Translate("Flow Allocation Tool Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Me.dataFile.RaiseRefresh(True, Me)
    End Sub


    ''' <summary>
    ''' Deletes every path of the selected matrix after confirmation; unlike the other commands it
    ''' has no Try around the work.
    ''' </summary>
    Private Sub ClearPathsClick(sender As Object, e As EventArgs) Handles cmdClearPaths.Click
        If Me._originSet Is Nothing Then
            MessageBox.Show(Translator.Translate("No Matrix Selected"))
            Exit Sub
        End If

        Dim matrix As ODMatrix = Nothing
        If Not _originSet Is Nothing Then
            matrix = CType(_originSet.DataNode, ODMatrix)
        End If

        ' Confirm Path Deletion
        If MessageBox.Show(Translator.Translate("Warning, Are you sure you want to clear all Paths ?"), Translator.Translate("Flow Allocation Tool - Clear Paths"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then Exit Sub

        ' The list is cleared in place on the model, so any grid bound to it sees it empty after
        ' the refresh.
        matrix.Paths.Paths.Clear()
        Me.dataFile.RaiseRefresh(True, Me)

    End Sub

#End Region

    ''' <summary>
    ''' Represents the method that is used to set-up the cell style of a data grid view cell for the Path Table
    ''' </summary>
    ''' <param name="cell">The cell to set-up</param>
   ''' <remarks></remarks>
    Private Sub ApplyPathAlignment(cell As DataGridViewCell) Handles dgvPaths.SetupCellStyle

      ' Only cells whose editor's data item has the schema name "PathItems" are left-aligned;
      ' every other cell keeps its existing alignment.
      Dim tag = cell.Tag
        If tag IsNot Nothing Then
            Dim validationResult As ValidatedCellFormatter = TryCast(tag, ValidatedCellFormatter)
            If validationResult IsNot Nothing Then
                Dim validator As DataItemEditor = validationResult.validator
                If validator IsNot Nothing AndAlso validator.DataItem.Schema.Name = "PathItems" Then
                    cell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                End If
            End If
        End If
    End Sub

    Private Sub HighlightUnroutedCell(cell As DataGridViewCell) Handles dmFlowEntry.SetupCellStyle

      ' The check applies to the grouped normal flow (detected through its grandparent) and to the
      ' bus, tram and pedestrian flows; other cells are left as they are.
      Dim tag = cell.Tag
        'If no permitted path with flow runs from the matrix origin to the destination,
        'set the fill colour to RGB 255,255,200
        If tag IsNot Nothing Then
           Dim validationResult As ValidatedCellFormatter = TryCast(tag, ValidatedCellFormatter)
           If validationResult IsNot Nothing Then
              Dim validator As DataItemEditor = validationResult.validator
              If validator IsNot Nothing Then
                 Dim dataItem As IDataItem = validator.DataItem

                 ' The owning OdMatrixFlowResult is the nearest ancestor of that type above the
                 ' cell's item.
                 Dim flowResults As OdMatrixFlowResult = DataModelUtilities.UtilDataModel.FindAncestorByType(Of OdMatrixFlowResult)(dataItem.Parent)

                 ' `Or` does not short-circuit, so all four comparisons are evaluated, and
                 ' flowResults must be non-null for them to run.
                 If dataItem.Parent.Parent.Equals(flowResults) Or dataItem.Equals(flowResults.BusFlow) Or dataItem.Equals(flowResults.TramFlow) Or dataItem.Equals(flowResults.PedestrianFlow) Then
                    ' A path counts only if its first item is one of the origin's entries and its
                    ' last item is one of the destination's exits.
                    Dim validAorigin As IEnumerable(Of String) = flowResults.Parent.FromLocationObj.Entries.ValueCsv
                    Dim validDest As IEnumerable(Of String) = flowResults.Parent.ToLocationObj.Exits.ValueCsv
                    Dim usablepaths As Integer = 0

                    ' The paths are the matrix's own, reached three levels up from the flow
                    ' result, so every path in the matrix is tested for this OD pair.
                    For Each pathItem As ODMatrixPathsPath In flowResults.Parent.Parent.Parent.Paths.Paths
                       Dim flows As IOdpathFlows = Nothing
                       ' This branch chain mirrors the outer condition, so flows is always set for
                       ' the cell types that reach the loop.
                       If dataItem.Parent.Parent.Equals(flowResults) Then
                          flows = pathItem.NormalFlows
                       ElseIf dataItem.Equals(flowResults.BusFlow) Then
                          flows = pathItem.BusFlows
                       ElseIf dataItem.Equals(flowResults.TramFlow) Then
                          flows = pathItem.TramFlows
                       ElseIf dataItem.Equals(flowResults.PedestrianFlow) Then
                          flows = pathItem.PedestrianFlows
                       End If

                       ' Paths whose allocation for this flow type is Disabled, or whose flow type
                       ' is not permitted, are skipped without counting.
                       If flows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then
                       ElseIf flows.PermittedFlowType.Value = False Then
                       Else
                          Dim values As IEnumerable(Of String) = pathItem.PathItems.ValueCsv
                          If Not values.Count = 0 Then
                             ' Example: entries "A1,A2", exits "B1" and path items "A2,X,B1". "A2"
                             ' is an entry and "B1" is an exit, so the path is usable.
                             If validAorigin.Contains(values(0)) Then

                                If validDest.Contains(values.Last) Then
                                   usablepaths = usablepaths + 1
                                   ' The loop stops at the first usable path, so usablepaths ends
                                   ' as 0 or 1 and works as a flag.
                                   Exit For
                                End If

                             End If
                          End If
                       End If
                    Next
                    If usablepaths = 0 Then
                       ' The pale yellow is only set, never cleared, when a usable path is found.
                       cell.Style.BackColor = Color.FromArgb(255, 255, 200)
                    End If
                 End If
              End If
           End If
        End If

    End Sub

    ''' <summary>
    ''' Fills the From and To lists with the sorted zone headings, each starting with the translated
    ''' "All" entry.
    ''' </summary>
    Private Sub PopulateZoneDropDowns(ByVal matrix As ODMatrix)
        Dim destinations As List(Of String) = MatrixHeadings.GetMatrixFlowHeaders(matrix)
        destinations.Sort(AppState.Comparer)
        ' With "All" at index 0, the filter in DisplayStageLines treats SelectedIndex 0 as no
        ' restriction.
        destinations.Insert(0, Translator.Translate("All"))
        drpDestination.DataSource = destinations
        ' A second list is fetched instead of reusing the first. WinForms controls bound to the
        ' same list object share one binding position, which would tie the two selections
        ' together.
        Dim sources As List(Of String) = MatrixHeadings.GetMatrixFlowHeaders(matrix)
        sources.Sort(AppState.Comparer)
        sources.Insert(0, Translator.Translate("All"))
        drpSource.DataSource = sources
    End Sub

    ''' <summary>
    ''' A change in either zone list reloads the paths grid through ApplyZoneFilter.
    ''' </summary>
    Private Sub OnSourceSelectionChanged(sender As Object, e As EventArgs) Handles drpDestination.SelectedIndexChanged
        ApplyZoneFilter()
    End Sub

    Private Sub OnDestinationSelectionChanged(sender As Object, e As EventArgs) Handles drpSource.SelectedIndexChanged
        ApplyZoneFilter()
    End Sub

    ''' <summary>
    ''' Redraws the paths grid of the selected matrix with the zones now chosen.
    ''' </summary>
    Private Sub ApplyZoneFilter()
        ' When no matrix is selected, the change is ignored.
        If _originSet IsNot Nothing Then
            LoadPathsGrid(CType(_originSet.DataNode, ODMatrix))
        End If
    End Sub

    ''' <summary>
    ''' Keeps in the paths grid only the paths from the zone chosen in the From list and to the
    ''' zone chosen in the To list ("All", the first entry, keeps every zone), and redraws it.
    ''' </summary>
    Private Sub DisplayStageLines()
        ' Filters the item set already shown, not the full path set. A wider selection only shows
        ' more paths after the grid has been reloaded with the full set.
        Dim shownPaths As New List(Of IModelObject)
        For Each item As IModelObject In dgvPaths.CurrentItemSet.FilterItems
            ' DirectCast requires every item in the set to be an IAssignmentPath; any other item
            ' throws InvalidCastException.
            Dim path As IAssignmentPath = DirectCast(item, IAssignmentPath)
            ' SelectedIndex -1 (nothing selected) is treated like "All". For example, From "Z1"
            ' with To "All" keeps every path that starts at Z1.
            If (drpSource.SelectedIndex <= 0 OrElse path.FromLocation.Value = CStr(drpSource.SelectedItem)) AndAlso
               (drpDestination.SelectedIndex <= 0 OrElse path.ToLocation.Value = CStr(drpDestination.SelectedItem)) Then
                shownPaths.Add(item)
            End If
        Next
        dgvPaths.CurrentItemSet.FilterItems = shownPaths
        dgvPaths.RefreshGrid()
    End Sub

    ''' <summary>
    ''' Both parameters are ignored; the call only switches the form to the input tab.
    ''' </summary>
    Public Sub ShowInputTab(ByVal item As IModelObject, ByVal node As IXmlTextSerializable)
        TabFlows.SelectedTab = tabInput
    End Sub

    Public Overrides ReadOnly Property CanSyncDataOutline As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property PadLocked As Boolean
        Get
            ' The lock state comes straight from the padlock control on this form.
            Return padlockODMatrix.Locked
        End Get
    End Property

    ''' <summary>
    ''' Assigns the flows of the selected matrix over its paths ("Assign flows from Local
    ''' Matrix"): builds the allocation network for the current time segment, keys its matrices
    ''' and path items, builds the route assignment of the matrix's locations, flows and paths,
    ''' and runs it behind a progress window.
    ''' </summary>
    Private Sub AssignFromLocalMatrixClick(sender As Object, e As EventArgs) Handles UECalculate.Click
        If Me._originSet Is Nothing Then
            MessageBox.Show(Translator.Translate("No Matrix Selected"))
            Exit Sub
        End If

        ' The matrix is taken from the selection once; the two-pass run later works on the route
        ' assignment built from it.
        Dim matrix As ODMatrix = CType(_originSet.DataNode, ODMatrix)

        Try
            Dim timeSegment As Integer = Me.dataFile.TimeSegmentManager.CurrentTimeSegment
            ' A new network is built on every click. Its matrices and path items are keyed by Id,
            ' and ToDictionary throws ArgumentException on duplicate Ids, which the Catch reports.
            Dim network As FlowAllocation.Paths.OdMatrixSet = NetworkFactory.BuildAllocationWithSides(dataFileTransyt.TransytData, timeSegment)
            _matricesByKey = network.ODMatrices.ToDictionary(Function(allocationMatrix) allocationMatrix.Id)
            _pathItemsByKey = network.PathItems.ToDictionary(Function(pathItem) pathItem.Id)

            ' Must follow the two dictionary fills, because BuildRouteAssignment and FindLocation
            ' look matrices up in _matricesByKey and CollectPathItems reads _pathItemsByKey.
            Dim assignment As RouteAssignment = BuildRouteAssignment(matrix, timeSegment)

            Dim progressForm As New FrameworkGui.Forms.frmCalcProgress(Of RouteAssignment, Object, Object)(assignment)
            progressForm.StopEnabled = True
            ' The progress form runs RunAssignmentWithProgress with the assignment as its
            ' argument. The handler is detached and the form disposed after the modal dialog
            ' returns.
            AddHandler progressForm.RunCalculate, AddressOf RunAssignmentWithProgress
            progressForm.StartPosition = FormStartPosition.CenterParent
            progressForm.ShowDialog()
            RemoveHandler progressForm.RunCalculate, AddressOf RunAssignmentWithProgress
            progressForm.Dispose()
        Catch ex As Exception
            MessageBox.Show(String.Format(Translator.Translate("Error, Flow Assignment Failed.{0}{1}"), ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10), ex.Message), Translator.Translate("Flow Allocation Tool Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Me.dataFile.RaiseRefresh(True, Me)
    End Sub

    ''' <summary>
    ''' The route assignment of a matrix: one wide-area location per matrix location, tied to its
    ''' location in the allocation network; the matrix's entry flows for the time segment between
    ''' them; and one assigned path per matrix path whose ends are matrix locations, carrying its
    ''' allocation path items and the OD flows along it. The allocation matrix is the associated
    ''' local matrix. _matricesByKey and _pathItemsByKey must be filled first.
    ''' </summary>
    Private Function BuildRouteAssignment(ByVal matrix As ODMatrix, ByVal timeSegment As Integer) As RouteAssignment
        ' The allocation network matrix is found by this ODMatrix's UniqueID; a matrix missing
        ' from the network raises KeyNotFoundException.
        Dim matrixId As String = CType(matrix, IUniquelyIdentified).UniqueID.Value
        Dim localMatrix As AllocationNetwork.ODMatrix = _matricesByKey(matrixId)

        Dim locations As New Dictionary(Of String, WideAreaLocation)
        ' Locations are keyed by UniqueID, so a duplicate ID makes Add throw ArgumentException.
        ' FindLocation may leave AssociatedLocalLocation as Nothing.
        For Each matrixLocation As ODMatrixLocationsLocation In matrix.Locations.Locations
            Dim location As New WideAreaLocation(matrixLocation.UniqueID.Value)
            location.AssociatedLocalLocation = FindLocation(matrixId, location.Id)
            locations.Add(location.Id, location)
        Next

        Dim flows As New OdFlowSet()
        For Each element As ODMatrixFlowMatrixFlowelement In matrix.FlowMatrix.Flowelements
            ' Only the flow results for the requested time segment are used.
            Dim elementFlows As OdMatrixFlowResult = element.FlowsAndResultss(timeSegment)
            ' The four flow pairs are passed in vehicle-type order Kind0 to Kind3;
            ' CollectPathItems uses the same kind for normal, bus, tram and pedestrian flows.
            Dim flowSet As New FlowAllocation.Paths.FlowSet(elementFlows.GetFlowPair(TRANSYTDataModel.Utilities.VehicleType.Kind0), elementFlows.GetFlowPair(TRANSYTDataModel.Utilities.VehicleType.Kind1), elementFlows.GetFlowPair(TRANSYTDataModel.Utilities.VehicleType.Kind2), elementFlows.GetFlowPair(TRANSYTDataModel.Utilities.VehicleType.Kind3))
            ' Both ends of every flow element must be matrix locations, or the dictionary lookup
            ' throws.
            flows.AddFlow(New OdFlowEntry(locations(element.FromLocation.Value), locations(element.ToLocation.Value), flowSet))
        Next

        Dim paths As New List(Of AssignedPath)
        For Each path As ODMatrixPathsPath In matrix.Paths.Paths
            Dim origin As WideAreaLocation = GetFromLocationEntry(path, locations)
            Dim destination As WideAreaLocation = GetToLocationEntry(path, locations)
            ' A path is left out of the assignment when either end cannot be resolved to a matrix
            ' location.
            If origin Is Nothing OrElse destination Is Nothing Then Continue For

            Dim permittedVehicleTypes As New List(Of TRANSYTDataModel.Utilities.VehicleType)
            ' The permitted vehicle types are every enum value whose flow group on this path has
            ' PermittedFlowType set.
            For Each vehicleType As TRANSYTDataModel.Utilities.VehicleType In [Enum].GetValues(GetType(TRANSYTDataModel.Utilities.VehicleType))
                If path.GetFlows(vehicleType).PermittedFlowType.Value Then permittedVehicleTypes.Add(vehicleType)
            Next

            ' CollectPathItems also writes each flow group's AllocationType on the path, so
            ' building the assignment changes the model.
            paths.Add(New AssignedPath(path, CollectPathItems(path, localMatrix), FindFlowMatrixResults(path, origin.Id, destination.Id), permittedVehicleTypes, origin, destination))
        Next

        Return New RouteAssignment(paths, locations.Values.ToList(), flows, localMatrix)
    End Function

    ''' <summary>
    ''' The time segment is read again when the progress form starts the run, not taken from the
    ''' click handler.
    ''' </summary>
    Private Sub RunAssignmentWithProgress(ByVal worker As IWorker(Of RouteAssignment, Object, Object), ByVal payload As WorkPayload(Of RouteAssignment, Object))
        Dim timeSegment As Integer = dataFile.TimeSegmentManager.CurrentTimeSegment
        RunTwoPassAssignment(worker, dataFileTransyt, payload.Argument, timeSegment)
    End Sub

    ''' <summary>
    ''' Runs the path allocation twice, refreshing the file after each pass, while reporting
    ''' progress at 0, 10, 50, 95 and 100.
    ''' </summary>
    Public Sub RunTwoPassAssignment(ByVal worker As IWorkerBase, ByVal transytFile As DataFileTransyt, ByVal assignment As RouteAssignment, ByVal timeSegment As Integer)
        Dim reporter As New ProgressReporter(worker, 5, "")
        Dim localMatrix As AllocationNetwork.ODMatrix = assignment.AssociatedLocalMatrix
        reporter.ReportProgress(0.0, "Updating Path Structure")
        ' The path structure is brought up to date before the first pass, so the allocation sees
        ' the current paths.
        FlowAllocationPathCalculation.UpdatePathStructure(transytFile, transytFile.TransytData)
        reporter.ReportProgress(10.0, "Assignment Pass 1")
        ' The modelled time period is read in minutes and the network cycle time in seconds.
        Dim settings As New AllocationSettings(New Duration(CDbl(transytFile.TransytData.Network.NetworkOptions.NetworkTimings.ModelledTimePeriod.Value), Kind.Minutes), New Duration(CDbl(transytFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value), Kind.Seconds))
        OdMatrixAllocator.RunPathAllocation(transytFile.TransytData, assignment, reporter, localMatrix, timeSegment, settings, _pathItemsByKey)
        ' The refresh between passes recomputes the file, so the second pass starts from the
        ' results of the first.
        transytFile.RefreshSystem(True, Nothing, False)
        reporter.ReportProgress(50.0, "Assignment Pass 2")
        ' Settings are rebuilt from the file after the refresh, so pass 2 uses the timing values
        ' current at that point.
        settings = New AllocationSettings(New Duration(CDbl(transytFile.TransytData.Network.NetworkOptions.NetworkTimings.ModelledTimePeriod.Value), Kind.Minutes), New Duration(CDbl(transytFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value), Kind.Seconds))
        ' Both passes use the same assignment, local matrix and _pathItemsByKey, so the
        ' dictionaries filled by the click handler must still be in place.
        OdMatrixAllocator.RunPathAllocation(transytFile.TransytData, assignment, reporter, localMatrix, timeSegment, settings, _pathItemsByKey)
        reporter.ReportProgress(95.0, "Refreshing File")
        transytFile.RefreshSystem(True, Nothing, False)
        reporter.ReportProgress(100.0, "Performing Evaluation Run")
    End Sub

    ''' <summary>
    ''' Finds a location in a network matrix by name. A null matrix id throws, while an empty matrix
    ''' id gives Nothing before the name is checked.
    ''' </summary>
    Private Function FindLocation(ByVal associatedLocalMatrixId As String, ByVal associatedLocalLocationId As String) As AllocationNetwork.Location
        Dim holder As New LocationIdHolder()
        holder.LocationName = associatedLocalLocationId
        If associatedLocalMatrixId Is Nothing Then
            Throw New ArgumentNullException("associatedLocalMatrixId")
        End If
        Dim location As AllocationNetwork.Location
        If associatedLocalMatrixId.Equals(String.Empty) Then
            location = Nothing
        Else
            ' A null name throws only when the matrix id is non-empty. An empty name, or a matrix
            ' id missing from _matricesByKey, gives Nothing.
            If holder.LocationName Is Nothing Then
                Throw New ArgumentNullException("associatedLocalLocationId")
            End If
            If holder.LocationName.Equals(String.Empty) Then
                location = Nothing
            ElseIf Not _matricesByKey.ContainsKey(associatedLocalMatrixId) Then
                location = Nothing
            Else
                ' The holder carries the name for the MatchesLocationName predicate.
                ' SingleOrDefault gives Nothing for no match and throws InvalidOperationException
                ' for more than one.
                location = Enumerable.SingleOrDefault(Of AllocationNetwork.Location)(_matricesByKey(associatedLocalMatrixId).Locations, AddressOf holder.MatchesLocationName)
            End If
        End If
        Return location
    End Function

    ''' <summary>
    ''' Resolves the path's CSV item ids to network path items. Ids missing from _pathItemsByKey are
    ''' skipped without error.
    ''' </summary>
    Private Function CollectPathItems(ByVal path As IAssignmentPath, ByVal matrix As AllocationNetwork.ODMatrix) As List(Of AllocationNetwork.ODMatrixPathItem)
        If path Is Nothing Then
            Throw New ArgumentNullException("path")
        End If
        Dim itemIds As IList(Of String) = path.PathItems.ValueCsv
        Dim items As New List(Of AllocationNetwork.ODMatrixPathItem)
        Dim matchCount As Integer

        For Each itemId As String In itemIds
            If _pathItemsByKey.ContainsKey(itemId) Then
                items.Add(_pathItemsByKey(itemId))
            End If
        Next

        matchCount = 0
        ' Each network path whose items include all the collected items sets the path's allocation
        ' types. When several network paths match, the last one in matrix.Paths wins.
        For Each allocation As IPathAllocation In matrix.Paths
            matchCount = 0
            For Each item As AllocationNetwork.ODMatrixPathItem In items
                ' The test is containment, not equality. Items [p1,p2] match a network path
                ' holding p1, p2 and p3. With no collected items, matchCount 0 equals Count 0, so
                ' every network path matches.
                If allocation.PathItems.Contains(item) Then
                    matchCount += 1
                End If
            Next
            If matchCount = items.Count Then
                ' Bus flows take the allocation value for Kind1, normal flows Kind0, tram flows
                ' Kind2 and pedestrian flows Kind3.
                path.BusFlows.AllocationType.Value = allocation(TRANSYTDataModel.Utilities.VehicleType.Kind1)
            End If

            ' Each flow type recounts the same matches, so the four blocks always agree on whether
            ' this network path matches.
            matchCount = 0
            For Each item As AllocationNetwork.ODMatrixPathItem In items
                If allocation.PathItems.Contains(item) Then
                    matchCount += 1
                End If
            Next
            If matchCount = items.Count Then
                path.NormalFlows.AllocationType.Value = allocation(TRANSYTDataModel.Utilities.VehicleType.Kind0)
            End If

            matchCount = 0
            For Each item As AllocationNetwork.ODMatrixPathItem In items
                If allocation.PathItems.Contains(item) Then
                    matchCount += 1
                End If
            Next
            If matchCount = items.Count Then
                path.TramFlows.AllocationType.Value = allocation(TRANSYTDataModel.Utilities.VehicleType.Kind2)
            End If

            matchCount = 0
            For Each item As AllocationNetwork.ODMatrixPathItem In items
                If allocation.PathItems.Contains(item) Then
                    matchCount += 1
                End If
            Next
            If matchCount = items.Count Then
                path.PedestrianFlows.AllocationType.Value = allocation(TRANSYTDataModel.Utilities.VehicleType.Kind3)
            End If
        Next

        ' Callers get only the resolved items, in the order of the path's CSV ids.
        Return items
    End Function

End Class


End Namespace
