' Builds the grids on the OD matrix form's Paths, Input Flows and Resultant Flows tabs, picking
' the columns and rows for the selected traffic type. Each loader runs only when its page is the
' selected one on TabFlows; otherwise it disables its grid. The Paths and Input loaders first call
' RebuildFlowTabs, which uses TabsMatchTrafficTypes, HasBusTraffic, HasTramTraffic and the data
' file's pedestrian check to keep the per-type tab pages in line with the network. Only then do
' the loaders read which per-type sub-tab is selected. Input and resultant grids use the matrix
' location headings, sorted with AppState.Comparer, as both row and column order.
Imports FrameworkGui.Controls.DataGridFileBound

Imports Localisation

Imports TRANSYTDataModel.TRANSYTData

Imports TRANSYT.DataFileNS

Imports Core
Imports Utilities
Imports App.Traffic
Imports App.Common
Imports App.TransytHelpers
Imports ItemEditors
Imports SchemaModel
Imports CellFormatting
Imports DataGridLayouts
Imports DataTypes
Imports TransytResults
Imports FlowAllocation


Namespace TRANSYT_GUI.Forms.ODMatrixData
Partial Public Class frmODMatrixData
    Inherits frmCommonTemplate

#Region "General Form Functions"

#Region "Matrices"

#Region "Paths View"
    ''' <summary>
    ''' Shows the paths view 
    ''' </summary>
    ''' <param name="matrix">ODMatrix to show</param>
    Private Sub LoadPathsGrid(ByVal matrix As ODMatrix)
        ' Does the work only while the Paths page is showing; otherwise the grid is disabled and
        ' left as it was.
        If (TabFlows.SelectedTab IsNot Nothing) AndAlso (TabFlows.SelectedTab.Name = tabPaths.Name) Then
            dgvPaths.Enabled = True

            ' Must run before tabControlPaths.SelectedTab is read below, because a rebuild clears
            ' and refills tabControlPaths and can change which page is selected.
            RebuildFlowTabs()

            Dim schemaPaths As SchemaElement = matrix.Paths.Paths.Schema
            Dim documentPaths As New FieldLayout(Me.dataFile, schemaPaths)

            ' Default fields are loaded and then cleared, so the layout is bound to the schema but
            ' starts with no columns; every column comes from the Select Case below.
            documentPaths.LoadDefaultFields()
            documentPaths.ClearFields()

            Dim pathsAll As IEnumerable(Of IModelObject) = Nothing

            ' Each sub-tab gets its own column set and item source. The result columns filter
            ' FlowsAndResults by the current time segment: with segment 2, the XPath becomes
            ' FlowsAndResults[@TimeSegment='2']/CalculatedTotalFlowPCU, so only that segment's
            ' results show.
            Select Case tabControlPaths.SelectedTab.Name
                Case tabPathsAll.Name
                    documentPaths.AddXpath("ID")
                    documentPaths.AddXpath("Description")
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/CalculatedTotalFlowPCU", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/CalculatedTotalFlowVeh", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/AvgJourneyTime", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))

                    ' From and To locations are added as named fields with translated headers, not
                    ' as schema XPaths.
                    documentPaths.AddField(New DataGridXmlField("FromLocation", Translator.Translate("From Location")))
                    documentPaths.AddField(New DataGridXmlField("ToLocation", Translator.Translate("To Location")))

                    documentPaths.AddXpath("PathItems")

                    ' The All tab lists every path in the matrix; the per-type tabs below use the
                    ' matrix's filtered path lists.
                    pathsAll = matrix.Paths.Paths

                Case tabPathsCars.Name
                    documentPaths.AddXpath("ID")
                    documentPaths.AddXpath("Description")
                    documentPaths.AddXpath("NormalFlows/AllocationType")
                    documentPaths.AddXpath("NormalFlows/Percentage")
                    documentPaths.AddXpath("NormalFlows/FixedFlow")
                    documentPaths.AddXpath("NormalFlows/FixedFlowPCU")
                    documentPaths.AddXpath("NormalFlows/FixedFlowVeh")
                    documentPaths.AddXpath("NormalFlows/DisabledType")

                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/NormalCalculatedFlowPCU", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/NormalCalculatedFlowVeh", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/NormalJourneyTime", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))

                    documentPaths.AddField(New DataGridXmlField("FromLocation", Translator.Translate("From Location")))
                    documentPaths.AddField(New DataGridXmlField("ToLocation", Translator.Translate("To Location")))

                    documentPaths.AddXpath("PathItems")

                    pathsAll = matrix.getNormalFlowPathsObj

                Case tabPathsBuses.Name
                    documentPaths.AddXpath("ID")
                    documentPaths.AddXpath("Description")
                    documentPaths.AddXpath("BusFlows/AllocationType")
                    documentPaths.AddXpath("BusFlows/Percentage")
                    documentPaths.AddXpath("BusFlows/FixedFlow")
                    documentPaths.AddXpath("BusFlows/FixedFlowPCU")
                    documentPaths.AddXpath("BusFlows/FixedFlowVeh")

                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/BusCalculatedFlowPCU", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/BusCalculatedFlowVeh", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/BusJourneyTime", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))

                    documentPaths.AddField(New DataGridXmlField("FromLocation", Translator.Translate("From Location")))
                    documentPaths.AddField(New DataGridXmlField("ToLocation", Translator.Translate("To Location")))

                    documentPaths.AddXpath("PathItems")

                    pathsAll = matrix.getBusFlowPathsObj

                Case tabPathsTrams.Name
                    documentPaths.AddXpath("ID")
                    documentPaths.AddXpath("Description")
                    documentPaths.AddXpath("TramFlows/AllocationType")
                    documentPaths.AddXpath("TramFlows/Percentage")
                    documentPaths.AddXpath("TramFlows/FixedFlow")
                    documentPaths.AddXpath("TramFlows/FixedFlowPCU")
                    documentPaths.AddXpath("TramFlows/FixedFlowVeh")

                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/TramCalculatedFlowPCU", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/TramCalculatedFlowVeh", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/TramJourneyTime", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))

                    documentPaths.AddField(New DataGridXmlField("FromLocation", Translator.Translate("From Location")))
                    documentPaths.AddField(New DataGridXmlField("ToLocation", Translator.Translate("To Location")))

                    documentPaths.AddXpath("PathItems")

                    pathsAll = matrix.getTramFlowPathsObj

                Case tabPathsPeds.Name
                    documentPaths.AddXpath("ID")
                    documentPaths.AddXpath("Description")
                    documentPaths.AddXpath("PedestrianFlows/AllocationType")
                    documentPaths.AddXpath("PedestrianFlows/Percentage")
                    documentPaths.AddXpath("PedestrianFlows/FixedFlow")
                    documentPaths.AddXpath("PedestrianFlows/FixedFlowPCU")
                    documentPaths.AddXpath("PedestrianFlows/FixedFlowVeh")

                    ' The pedestrian tab has a single calculated flow column, unlike the PCU and
                    ' vehicle pair on the other tabs.
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/PedestrianCalculatedFlow", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))
                    documentPaths.AddXpath(String.Format("FlowsAndResults[@TimeSegment='{0}']/PedestrianJourneyTime", Me.dataFile.TimeSegmentManager.CurrentTimeSegment))

                    documentPaths.AddField(New DataGridXmlField("FromLocation", Translator.Translate("From Location")))
                    documentPaths.AddField(New DataGridXmlField("ToLocation", Translator.Translate("To Location")))

                    documentPaths.AddXpath("PathItems")

                    pathsAll = matrix.getPedestrianFlowPathsObj

                Case Else
                    ' Any sub-tab page not handled above stops the load with an exception, so a
                    ' new page on tabControlPaths needs its own case here.
                    Throw New NotImplementedException("Unknown Tab Page!")
            End Select

            ' The field layout is applied before the item list is set, so the rows are shown with
            ' the new columns.
            dgvPaths.SetDatagridFields(documentPaths)
            dgvPaths.DisplayBreadcrumbDepth = 1

            dgvPaths.CurrentItemSet.FilterItemsNodeList = pathsAll

            DisplayStageLines()
        Else
            dgvPaths.Enabled = False
        End If
    End Sub
#End Region

#Region "Generic Matrix View"
    ''' <summary>
    ''' Determines whether the flow tab pages match the simulated traffic types
    ''' </summary>
    Private Function TabsMatchTrafficTypes() As Boolean
        ' Each block checks one optional type (pedestrian, bus, tram). If none of the three tab
        ' controls has its page, that traffic must be absent. If any of them has the page, the
        ' traffic must be present. Either mismatch means the tabs are stale.
        If Not tabControlFlows.TabPages.Contains(tabFlowsPed) AndAlso
            Not tabControlJourneyTime.TabPages.Contains(tabJourneyTimePeds) AndAlso
            Not tabControlPaths.TabPages.Contains(tabPathsPeds) Then
            If dataFileTransyt.HasPedestrianCrossingsOrLinks() Then
                Return False
            End If
        Else
            If Not dataFileTransyt.HasPedestrianCrossingsOrLinks() Then
                Return False
            End If
        End If

        If Not tabControlFlows.TabPages.Contains(tabFlowsBuses) AndAlso
           Not tabControlJourneyTime.TabPages.Contains(tabJourneyTimeBuses) AndAlso
           Not tabControlPaths.TabPages.Contains(tabPathsBuses) Then
            If Me.HasBusTraffic() Then
                Return False
            End If
        Else
            If Not Me.HasBusTraffic() Then
                Return False
            End If
        End If

        If Not tabControlFlows.TabPages.Contains(tabFlowsTrams) AndAlso
            Not tabControlJourneyTime.TabPages.Contains(tabJourneyTimeTrams) AndAlso
            Not tabControlPaths.TabPages.Contains(tabPathsTrams) Then
            If Me.HasTramTraffic() Then
                Return False
            End If
        Else
            If Not Me.HasTramTraffic() Then
                Return False
            End If
        End If

        ' Every flows page other than the four fixed pages is taken to be a page created for a
        ' traffic type in RebuildFlowTabs.
        Dim carTabPages As New List(Of TabPage)

        For Each tab As TabPage In tabControlFlows.TabPages
            If Not (tab.Equals(tabFlowsCars) Or tab.Equals(tabFlowsBuses) Or tab.Equals(tabFlowsTrams) Or tab.Equals(tabFlowsPed)) Then
                carTabPages.Add(tab)
            End If
        Next

        ' The count of traffic-type pages must equal the count of configured traffic types.
        If carTabPages.Count <> dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.TrafficTypes.Count Then
            Return False
        Else
            Dim count As Integer = 0

            ' RebuildFlowTabs adds traffic-type pages first, so page position n must carry type
            ' n's name as Text and its index as Tag. For example, with types "Cars" index 1 and
            ' "HGV" index 2, page 0 must read "Cars" with Tag 1. Any difference in name, index or
            ' order returns False.
            For Each trafficItem As TrafficTypeItem In dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.TrafficTypes
                If count >= tabControlFlows.TabPages.Count Then
                    Return False
                Else
                    Dim tabPageWithTrafficItem = tabControlFlows.TabPages(count)

                    If tabPageWithTrafficItem.Text = trafficItem.Name.Value Then
                        If CInt(tabPageWithTrafficItem.Tag) <> trafficItem.Index.Value Then
                            Return False
                        Else
                            count += 1
                        End If
                    Else
                        Return False
                    End If
                End If
            Next

            Return True
        End If
    End Function

    ''' <summary>
    ''' Rebuilds all four tab controls from the current network whenever TabsMatchTrafficTypes
    ''' reports a mismatch; when the tabs already match, nothing changes.
    ''' </summary>
    Private Sub RebuildFlowTabs()
        If Not Me.TabsMatchTrafficTypes() Then
            ' _isDirty is raised for the whole rebuild and lowered only after all pages have been
            ' added, before the previous selection is restored.
            Me._isDirty = True

            ' Remembers the selected flows page by its title so it can be selected again after the
            ' rebuild; "?" is used when no page was selected.
            Dim selectedTabTitle As String = "?"

            If tabControlFlows.SelectedTab IsNot Nothing Then
                selectedTabTitle = tabControlFlows.SelectedTab.Text
            End If

            ' Only the pages created per traffic type are disposed; the fixed designer pages are
            ' removed by Clear and reused below.
            For Each tab As TabPage In tabControlFlows.TabPages
                If Not (tab.Equals(tabFlowsCars) Or tab.Equals(tabFlowsBuses) Or tab.Equals(tabFlowsTrams) Or tab.Equals(tabFlowsPed)) Then
                    tab.Dispose()
                End If
            Next

            tabControlFlows.TabPages.Clear()
            tabControlJourneyTime.TabPages.Clear()
            tabControlJourneyDist.TabPages.Clear()
            tabControlPaths.TabPages.Clear()

            ' The All and Cars pages always come first on the journey time, journey distance and
            ' paths controls.
            tabControlJourneyTime.TabPages.Add(tabJourneyTimeAll)
            tabControlJourneyTime.TabPages.Add(tabJourneyTimeCars)

            tabControlJourneyDist.TabPages.Add(tabJourneyDistAll)
            tabControlJourneyDist.TabPages.Add(tabJourneyDistCars)

            tabControlPaths.TabPages.Add(tabPathsAll)
            tabControlPaths.TabPages.Add(tabPathsCars)

            ' One flows page per configured traffic type. Tag stores the type's index, which
            ' LoadFlowEntries later passes to the flow helper, and the page uses the cars icon.
            For Each trafficType As TrafficTypeItem In dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.TrafficTypes
                Dim newTab As New TabPage(trafficType.Name.Value)

                newTab.Tag = trafficType.Index.Value
                newTab.ImageIndex = tabFlowsCars.ImageIndex

                tabControlFlows.TabPages.Add(newTab)
            Next

            ' The combined Cars flows page is added only when more than one traffic type exists.
            ' With a single type, that type's own page already covers it.
            If dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.TrafficTypes.Count > 1 Then
                tabControlFlows.TabPages.Add(tabFlowsCars)
            End If

            ' Bus, tram and pedestrian pages are added to all four controls together, which is the
            ' condition TabsMatchTrafficTypes checks.
            If Me.HasBusTraffic() Then
                tabControlFlows.TabPages.Add(tabFlowsBuses)
                tabControlJourneyTime.TabPages.Add(tabJourneyTimeBuses)
                tabControlJourneyDist.TabPages.Add(tabJourneyDistBuses)
                tabControlPaths.TabPages.Add(tabPathsBuses)
            End If

            If Me.HasTramTraffic() Then
                tabControlFlows.TabPages.Add(tabFlowsTrams)
                tabControlJourneyTime.TabPages.Add(tabJourneyTimeTrams)
                tabControlJourneyDist.TabPages.Add(tabJourneyDistTrams)
                tabControlPaths.TabPages.Add(tabPathsTrams)
            End If

            If (Me.dataFileTransyt.HasPedestrianCrossingsOrLinks()) Then
                tabControlFlows.TabPages.Add(tabFlowsPed)
                tabControlJourneyTime.TabPages.Add(tabJourneyTimePeds)
                tabControlJourneyDist.TabPages.Add(tabJourneyDistPeds)
                tabControlPaths.TabPages.Add(tabPathsPeds)
            End If

            Me._isDirty = False

            ' Restores the earlier selection by title; if several pages have the same title, the
            ' last one wins.
            For Each tab As TabPage In tabControlFlows.TabPages
                If tab.Text = selectedTabTitle Then
                    tabControlFlows.SelectedTab = tab
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Determines whether the Bus stream is enabled
    ''' </summary>
    Private Function HasBusTraffic() As Boolean
        ' Bus traffic counts as present if any one of three sources has it: an arm traffic stream
        ' that permits buses, a link whose traffic type is Bus, or an OD flow element with a
        ' positive hourly bus flow in any time segment. The first match returns at once.
        For Each currentArm As Arm In DirectCast(Me.dataFile, DataFileTransyt).TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In currentArm.TrafficStreams.TrafficStreams
                If stream.TrafficType.BusPermitted Then
                    Return True
                End If
            Next
        Next

        For Each currentLink As Link In DirectCast(Me.dataFile, DataFileTransyt).TransytData.Network.Links.Links
            If currentLink.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Bus Then
                Return True
            End If
        Next

        ' Time segments are indexed from 0, and each flow element's FlowsAndResultss is read at
        ' that same index.
        For i As Integer = 0 To dataFile.TimeSegmentManager.NumberOfTimeSegments - 1
            For Each od As ODMatrix In DirectCast(Me.dataFile, DataFileTransyt).TransytData.Network.ODMatrices.ODMatrixs
                For Each flowElement As ODMatrixFlowMatrixFlowelement In od.FlowMatrix.Flowelements
                    If flowElement.FlowsAndResultss(i).BusFlow.Value.hour > 0 Then
                        Return True
                    End If
                Next
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' Determines whether the tram stream is enabled
    ''' </summary>
    Private Function HasTramTraffic() As Boolean
        ' Uses the same three sources as HasBusTraffic, for trams: permitted streams, tram links,
        ' and a positive hourly tram flow in any segment.
        For Each currentArm As Arm In DirectCast(Me.dataFile, DataFileTransyt).TransytData.Network.Arms.Arms
            For Each stream As TrafficStream In currentArm.TrafficStreams.TrafficStreams
                If stream.TrafficType.TramPermitted Then
                    Return True
                End If
            Next
        Next

        For Each currentLink As Link In DirectCast(Me.dataFile, DataFileTransyt).TransytData.Network.Links.Links
            If currentLink.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Tram Then
                Return True
            End If
        Next

        For i As Integer = 0 To dataFile.TimeSegmentManager.NumberOfTimeSegments - 1
            For Each od As ODMatrix In DirectCast(Me.dataFile, DataFileTransyt).TransytData.Network.ODMatrices.ODMatrixs
                For Each flowElement As ODMatrixFlowMatrixFlowelement In od.FlowMatrix.Flowelements
                    If flowElement.FlowsAndResultss(i).TramFlow.Value.hour > 0 Then
                        Return True
                    End If
                Next
            Next
        Next

        Return False
    End Function
#End Region

#Region "Matrix Flow (Input Flows)"
    ''' <summary>
    ''' Test whether the node should be removed from the input flows or not
    ''' </summary>
    Private Sub RemoveUnusedZones(ByVal matrix As ODMatrix, ByVal streams As List(Of String), ByVal lookingForStream As Boolean)
        ' Removes location headings from the streams list in place, based on the kind of node ids
        ' in each location's entries and exits.
        Dim removeStreams As New List(Of String)

        For Each stream As String In streams
            Dim matrixLocation As ODMatrixLocationsLocation = matrix(stream)

            Dim isCar = False
            Dim isBus = False
            Dim isTram = False

            ' Node ids with an ArmTrafficStreamId separator set isCar, ids with a PedestrianSideId
            ' separator set isBus, and any other id sets isTram.
            For Each nodeId As String In matrixLocation.Entries.ValueCsv.Concat(matrixLocation.Exits.ValueCsv)
                If ArmTrafficStreamId.HasSeparator(nodeId) Then
                    isCar = True
                ElseIf PedestrianSideId.HasSeparator(nodeId) Then
                    isBus = True
                Else
                    isTram = True
                End If
            Next

            ' When lookingForStream is True, a location is dropped only if all of its nodes are
            ' PedestrianSideId ids. When it is False, a location is dropped if none of its nodes
            ' are. A location with no entries or exits is kept in the first case and dropped in
            ' the second.
            If lookingForStream Then
                If isBus And Not isCar And Not isTram Then
                    removeStreams.Add(stream)
                End If
            Else
                If Not isBus Then
                    removeStreams.Add(stream)
                End If
            End If
        Next

        ' Removal is done after the loop because changing a List during For Each over it throws
        ' InvalidOperationException.
        For Each stream In removeStreams
            streams.Remove(stream)
        Next
    End Sub

    ''' <summary>
    ''' Shows the input flows view 
    ''' </summary>
    ''' <param name="matrix">ODMatrix to show </param>
    Private Sub LoadFlowEntries(ByVal matrix As ODMatrix)
        ' Works only while the Input page is showing, and rebuilds the flow tabs first so that
        ' tabControlFlows.SelectedTab matches the current traffic types.
        If (TabFlows.SelectedTab IsNot Nothing) AndAlso (TabFlows.SelectedTab.Name = tabInput.Name) Then
            dmFlowEntry.Enabled = True

            RebuildFlowTabs()

            Dim streams As List(Of String) = MatrixHeadings.GetMatrixFlowHeaders(matrix)
            streams.Sort(AppState.Comparer)

            ' The builder groups flow elements by from location and then to location, giving
            ' tabResultantFlows(from)(to), with each value taken by the getter chosen below.
            Dim builder As New GroupedDictionaryBuilder(Of ODMatrixFlowMatrixFlowelement, DoubleField)

            Dim tabResultantFlows As Dictionary(Of String, Dictionary(Of String, DoubleField)) = Nothing

            Select Case tabControlFlows.SelectedTab.Name 'which flow/journey time are we on
                Case tabFlowsCars.Name
                    ' On the combined Cars page, the fixed flow is read in PCU or in vehicles,
                    ' following the traffic input unit setting.
                    Select Case dataFileTransyt.UnitManager.TrafficInput.FlowType
                        Case TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
                            tabResultantFlows = builder.BuildNestedDictionary(
                                matrix.FlowMatrix.Flowelements,
                                AddressOf _resultantFlowsHelper.GetFromToLocations,
                                AddressOf _resultantFlowsHelper.GetFixedPcuFlow)
                        Case TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
                            tabResultantFlows = builder.BuildNestedDictionary(
                                matrix.FlowMatrix.Flowelements,
                                AddressOf _resultantFlowsHelper.GetFromToLocations,
                                AddressOf _resultantFlowsHelper.GetFixedVehicleFlow)
                    End Select

                    Me.RemoveUnusedZones(matrix, streams, True)

                Case tabFlowsBuses.Name

                    tabResultantFlows = builder.BuildNestedDictionary(
                        matrix.FlowMatrix.Flowelements,
                        AddressOf _resultantFlowsHelper.GetFromToLocations,
                        AddressOf _resultantFlowsHelper.GetBusFlow)

                    Me.RemoveUnusedZones(matrix, streams, True)

                Case tabFlowsTrams.Name

                    tabResultantFlows = builder.BuildNestedDictionary(
                        matrix.FlowMatrix.Flowelements,
                        AddressOf _resultantFlowsHelper.GetFromToLocations,
                        AddressOf _resultantFlowsHelper.GetTramFlow)

                    Me.RemoveUnusedZones(matrix, streams, True)

                Case tabFlowsPed.Name

                    tabResultantFlows = builder.BuildNestedDictionary(
                        matrix.FlowMatrix.Flowelements,
                        AddressOf _resultantFlowsHelper.GetFromToLocations,
                        AddressOf _resultantFlowsHelper.GetPedestrianFlow)

                    ' Only the pedestrian page passes False, so it keeps pedestrian-side locations
                    ' and hides the others.
                    Me.RemoveUnusedZones(matrix, streams, False)

                Case Else 'optional other class
                    ' Traffic-type pages carry their type index in Tag (set in RebuildFlowTabs).
                    ' It is stored on the helper before building, so GetTrafficTypeFlow reads that
                    ' type's flows.
                    _resultantFlowsHelper.TrafficTypeIndex = CInt(tabControlFlows.SelectedTab.Tag)

                    tabResultantFlows = builder.BuildNestedDictionary(
                        matrix.FlowMatrix.Flowelements,
                        AddressOf _resultantFlowsHelper.GetFromToLocations,
                        AddressOf _resultantFlowsHelper.GetTrafficTypeFlow)

                    Me.RemoveUnusedZones(matrix, streams, True)

            End Select

            ' Builds a square grid with one editor per from/to pair, in sorted heading order. Each
            ' remaining heading pair must exist in the nested dictionary, or the indexer throws
            ' KeyNotFoundException.
            Dim flowContainersData = New List(Of List(Of DataItemEditor))
            For Each streamO As String In streams
                Dim newList = New List(Of DataItemEditor)

                For Each stream1 As String In streams
                    Dim element As IDataItem = tabResultantFlows(streamO)(stream1)
                    Dim flowResults As DataItemEditor = DataItemEditorFactory.Create(dataFile, element)

                    newList.Add(flowResults)
                Next

                flowContainersData.Add(newList)
            Next

            dmFlowEntry._useDefaultFont = False
            ' The matrix font size follows the TrackBar1 setting.
            dmFlowEntry._defaultFontSize = TrackBar1.Value
            dmFlowEntry._rowHeightFactor = 1
            dmFlowEntry.ApplyMatrixData(streams, flowContainersData, 8, "22222", MarkerStyle.ShowTotals, MarkerStyle.ShowTotals, True)
        Else
            dmFlowEntry.Enabled = False
        End If
    End Sub
#End Region

#Region "Matrix Resultant (Output) Flows"
    ''' <summary>
    ''' Shows the resultant flows for the Output page. It uses the same sorted headings as the input
    ''' grid but does not rebuild the flow tabs.
    ''' </summary>
    Private Sub LoadFlowResultants(ByVal matrix As ODMatrix)
        If (TabFlows.SelectedTab IsNot Nothing) AndAlso (TabFlows.SelectedTab.Name = tabOutput.Name) Then
            dmFlowResultant.Enabled = True

            Dim nodes As List(Of String) = MatrixHeadings.GetMatrixFlowHeaders(matrix)
            nodes.Sort(AppState.Comparer)

            Dim allFlowContainers As Dictionary(Of String, Dictionary(Of String, Object))
            ' The helper returns a nested dictionary keyed by from heading and then to heading.
            ' BuildFlowRows turns it into rows of cell values for the styled matrix.
            allFlowContainers = _resultantFlowsHelper.GetResultantFlows(matrix, nodes)

            Dim flowResults As List(Of List(Of CellValue)) = BuildFlowRows(allFlowContainers)

            dmFlowResultant._useDefaultFont = False
            dmFlowResultant._defaultFontSize = TrackBar1.Value
            ' Rows here are twice the height factor used by the input grid.
            dmFlowResultant._rowHeightFactor = 2
            dmFlowResultant.ApplyStyledMatrix(
                nodes,
                flowResults,
                8,
                "22222",
                MarkerStyle.Custom,
                MarkerStyle.Custom,
                True,
                AddressOf FormatFlowTotal)
        Else
            dmFlowResultant.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Sums a row or column of value cells into a whole-number total. Non-value cells and empty
    ''' strings are skipped.
    ''' </summary>
    Private Function FormatFlowTotal(ByVal element As List(Of CellFormatter)) As String

        Dim count As Double = 0

        For Each entry As CellFormatter In element
            If TypeOf entry Is ValueCellFormatter Then
                Dim fixedFlow As String = DirectCast(entry, ValueCellFormatter).Value.ToString

                If fixedFlow <> "" Then
                    Dim index As Integer = 0
                    ' A value may have a bracketed part after it. When no "(" is found (IndexOf
                    ' gives -1), the whole text is converted. Otherwise, the text before the
                    ' character just ahead of "(" is parsed: "12 (3)" has "(" at 3, so "12" is
                    ' added.
                    Dim indexLargest As Integer = fixedFlow.IndexOf("("c)

                    If indexLargest < 1 Then
                        index = CInt(fixedFlow)
                    Else
                        index = Integer.Parse(fixedFlow.Substring(0, indexLargest - 1))
                    End If

                    count += index
                End If
            End If
        Next

        ' The format "0" prints the sum as a whole number with no decimals.
        Return count.ToString("0")
    End Function

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Pairs a flow element's from and to location values in that order.
    ''' </summary>
    Private Function GetLocationPair(ByVal element As FlowElement) As Tuple(Of String, String)
        Return New Tuple(Of String, String)(element.FromLocation.Value, element.ToLocation.Value)
    End Function
End Class
End Namespace
