' Keeps the analysis data sets of a TRANSYT data file consistent when one input value is switched
' between its entered value and its default. The two factory overrides build the data groups from
' the file's TRANSYT data. OnItemChanged looks at the changed node's schema name and its position
' in the model tree, and it finds the related nodes that must follow it. It passes each related
' node through one helper, which applies the same entry-or-default choice to that node. A
' per-instance static flag stops the handler from running again while linked nodes are being
' updated.
Imports Framework.DataFileNS.DataSets
Imports Framework.DataFileNS
Imports Framework.Interfaces
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytAnalysis
Class TransytDataSetManager
    Inherits AnalysisDataSetManager

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
    End Sub


    ''' <summary>
    ''' Casts the data file to DataFileTransyt, so this requires the manager to be built over a
    ''' TRANSYT file; the factory then produces the full set of analysis groups from its
    ''' TransytData.
    ''' </summary>
    Protected Overrides Function GetDataItems() As System.Collections.Generic.IEnumerable(Of Core.ISimpleDataSource)
        Return TransytResults.DataItemFactory.GetAnalysisSetDataGroups(CType(DataFile, DataFileTransyt).TransytData)
    End Function
    ''' <summary>
    ''' Builds the group for a single hierarchy node, as opposed to GetDataItems, which builds every
    ''' group at once.
    ''' </summary>
    Protected Overrides Function CreateDataItem(ByVal item As Core.IHierarchyNode) As Core.ISimpleDataSource
        Return TransytResults.DataItemFactory.GetAnalysisSetDataGroup(item)
    End Function

    ''' <summary>
    ''' Routes a related node to ActivateIndependence when the triggering change is to an entered
    ''' value, and to SetDefault otherwise, so the linked nodes always take the same direction as
    ''' the trigger.
    ''' </summary>
    Private Sub AttachToEntryAttributeIfExit(ByVal item As Core.IHierarchyNode, toEntry As Boolean)
        If toEntry Then
            MyBase.ActivateIndependence(item)
        Else
            MyBase.SetDefault(item)
        End If
    End Sub

    ''' <summary>
    ''' The checks below are independent Ifs, not ElseIfs, so one change can fire several blocks.
    ''' For example, a "CruiseTime" value under a PedestrianCrossing updates every crossing side's
    ''' speeds and times, and then also updates its sibling CruiseSpeed nodes.
    ''' </summary>
    Protected Overrides Sub OnItemChanged(ByVal item As Core.IHierarchyNode, toEntry As Boolean)

        ' A Static local in an instance method is kept per instance. While it is True, any
        ' re-entrant call returns at once. This stops a CruiseTime update that touches CruiseSpeed
        ' from bouncing back into CruiseTime.
        Static IsDirty As Boolean = False

        ' Returning here sits outside the Try, so a re-entrant call does not clear the flag that
        ' the outer call still needs.
        If IsDirty Then Return

        Try


        If item.Schema.Name = "SaturationFlow" Then
            If TypeOf item.Parent Is TrafficStreamLanesLane Then
                ' A lane sits two levels below its traffic stream, so Parent.Parent reaches the
                ' stream whose own SaturationFlow must follow the lane's.
                Dim parentStream = CType(item.Parent, TrafficStreamLanesLane).Parent.Parent
                AttachToEntryAttributeIfExit(parentStream.SaturationFlow, toEntry)
            End If
            If TypeOf item.Parent Is TrafficStream Then
                Dim parentStream = CType(item.Parent, TrafficStream)
                AttachToEntryAttributeIfExit(parentStream.GiveWayData.AllMovements.MaxFlowAtGiveWayUnopposed, toEntry)
            End If
            If TypeOf item.Parent Is Side Then
                AttachToEntryAttributeIfExit(CType(item.Parent, Side).EntryLink.SaturationFlow, toEntry)
                AttachToEntryAttributeIfExit(CType(item.Parent, Side).ExitLink.SaturationFlow, toEntry)
                AttachToEntryAttributeIfExit(CType(item.Parent, Side).EntryLink.CellSaturationFlow, toEntry)
                AttachToEntryAttributeIfExit(CType(item.Parent, Side).ExitLink.CellSaturationFlow, toEntry)
            End If
        End If

        If item.Schema.Name = "NetworkCycleTime" Then
            ' The cycle time node sits three levels below the Network. Only controllers that take
            ' their cycle time from the network default are linked, and controllers with their own
            ' source are left alone.
            For Each controller In DirectCast(item.Parent.Parent.Parent, Network).ControllerStreams.ControllerStreams
                If controller.CycleTimeSource.Value = BendContracts.CycleTimeSetting.CycleTimeSource.NetworkDefault Then
                    AttachToEntryAttributeIfExit(controller.CycleTime, toEntry)
                End If
            Next
            For Each networkArm In DirectCast(item.Parent.Parent.Parent, Network).Arms.Arms
                For Each stream In networkArm.TrafficStreams.TrafficStreams
                    ' Streams are linked only when AutoCycleTime is on, because only those streams
                    ' derive their cycle time from the network.
                    If stream.Modelling.Advanced.AutoCycleTime.Value Then
                        AttachToEntryAttributeIfExit(stream.Modelling.Advanced.CycleTime, toEntry)
                    End If
                Next
            Next
        End If

        If item.Schema.Name.Contains("CruiseTime") Or
           item.Schema.Name.Contains("CruiseSpeed") Then
            If TypeOf item.Parent Is PedestrianCrossing Then
                For Each crossingSide In DirectCast(item.Parent, PedestrianCrossing).Sides
                    ' On the exit link, only the first source is linked, so at least one exit
                    ' source must exist. On the entry link, both the Entry source and every listed
                    ' source are linked.
                    AttachToEntryAttributeIfExit(crossingSide.ExitLink.Sources.Sources.Item(0).CruiseSpeed, toEntry)
                    AttachToEntryAttributeIfExit(crossingSide.EntryLink.Sources.Entry.CruiseSpeed, toEntry)
                    For Each source In crossingSide.EntryLink.Sources.Sources
                        AttachToEntryAttributeIfExit(source.CruiseSpeed, toEntry)
                    Next
                    AttachToEntryAttributeIfExit(crossingSide.ExitLink.Sources.Sources.Item(0).CruiseTime, toEntry)
                    AttachToEntryAttributeIfExit(crossingSide.EntryLink.Sources.Entry.CruiseTime, toEntry)
                    For Each source In crossingSide.EntryLink.Sources.Sources
                        AttachToEntryAttributeIfExit(source.CruiseTime, toEntry)
                    Next
                Next
            End If
        End If

        If item.Schema.Name.Contains("CruiseTime") Then
            IsDirty = True
            ' Scans every value property of the same parent for a name containing "CruiseSpeed",
            ' so the speed and time of one object always share the same state.
            For Each node As Core.IXmlTextSerializable In Utilities.DataModelUtilities.UtilDataModelExploring.GetValueProperties(item.Parent)
                If node.Schema.Name.Contains("CruiseSpeed") Then
                    AttachToEntryAttributeIfExit(node, toEntry)
                End If
            Next
        End If

        If item.Schema.Name.Contains("CruiseSpeed") Then
            IsDirty = True
            For Each node As Core.IXmlTextSerializable In Utilities.DataModelUtilities.UtilDataModelExploring.GetValueProperties(item.Parent)
                If node.Schema.Name.Contains("CruiseTime") Then
                    AttachToEntryAttributeIfExit(node, toEntry)
                End If
            Next
        End If

        If item.Schema.Name = "UseRR67" Then
            Dim lane As TrafficStreamLanesLane = CType(item.Parent, TrafficStreamLanesLane)
            AttachToEntryAttributeIfExit(lane.SaturationFlow, toEntry)
        End If

        If item.Schema.Name = "ProportionThatTurn" Then
            Dim lane As TrafficStreamLanesLane = CType(item.Parent, TrafficStreamLanesLane)
            AttachToEntryAttributeIfExit(lane.SaturationFlow, toEntry)
        End If

        ' Slope and intercept values are only switched to entered values here. A change back to
        ' default leaves them untouched.
        If (TypeOf item.Parent Is TJunction OrElse TypeOf item.Parent.Parent Is TJunction) And toEntry Then
            If item.Schema.Name = "CalculateSlopeIntercept" Then
                Dim junction As TJunction = CType(item.Parent, TJunction)
                ' Only the first SlopeAndIntercepts entry is used, so the junction must have at
                ' least one.
                For Each interfaceSlope As Core.IXmlTextSerializable In Utilities.DataModelUtilities.UtilDataModelExploring.GetValueProperties(System.Linq.Enumerable.First(Of TJunctionSlopeAndIntercept)(junction.SlopeAndIntercepts))
                    ' ActivateIndependence is called directly because this block only runs when toEntry is
                    ' True.
                    ActivateIndependence(interfaceSlope)
                Next
            End If
            If TypeOf item.Parent Is MajorRoad Or TypeOf item.Parent Is MinorRoad Then
                Dim junction As TJunction = CType(item.Parent.Parent, TJunction)
                For Each interfaceSlope As Core.IXmlTextSerializable In Utilities.DataModelUtilities.UtilDataModelExploring.GetValueProperties(System.Linq.Enumerable.First(Of TJunctionSlopeAndIntercept)(junction.SlopeAndIntercepts))
                    ActivateIndependence(interfaceSlope)
                Next
            End If
        End If

        ' Any entered change two levels below a CrossRoad switches its first slope and intercept
        ' set to entered values. The flag is raised first so that those updates cannot re-trigger
        ' this block.
        If TypeOf item.Parent.Parent Is CrossRoad And toEntry Then
            IsDirty = True
            Dim cD As CrossRoad = CType(item.Parent.Parent, CrossRoad)
            For Each interfaceSlope1 As Core.IXmlTextSerializable In Utilities.DataModelUtilities.UtilDataModelExploring.GetValueProperties(System.Linq.Enumerable.First(Of CrossRoadSlopeAndIntercept)(cD.SlopeAndIntercepts))
                ActivateIndependence(interfaceSlope1)
            Next
        End If

        Finally
            ' The flag is cleared even if a cast or First throws, so one failed update does not
            ' block every later change.
            IsDirty = False
        End Try

    End Sub
End Class
End Namespace
