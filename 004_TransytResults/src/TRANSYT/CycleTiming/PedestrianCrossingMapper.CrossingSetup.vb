Imports TRANSYTDataModel
Imports TransytResults

Namespace Transyt.CycleTiming
    Partial Friend Class PedestrianCrossingMapper

        ''' <summary>
        ''' Joins the sides of one crossing. A side is one kerb: its exit link takes the pedestrians
        ''' who entered at the crossing's other sides, at the crossing's cruise time and speed; its
        ''' entry link takes the pedestrians leaving every side that a connector joins to it (the
        ''' "crossing:side" keys of the lookup), at that connector's cruise time and speed. A link
        ''' source already taking the same link is kept (the connection index built before this step
        ''' holds it, and an unchanged crossing leaves the results up to date); other link sources
        ''' are removed.
        ''' </summary>
        Private Shared Sub SetupCrossing(ByVal data_file As TRANSYT.DataFileNS.DataFileTransyt, ByVal ped_crossing As TRANSYTData.PedestrianCrossing, ByVal crossing_connector_dictionary As Dictionary(Of String, Dictionary(Of String, TRANSYTData.PedestrianCrossingConnector)))
            For Each side As TRANSYTData.Side In ped_crossing.Sides
                ' Both links take the side's saturation flow, plain and cell (as a change to it reaches
                ' both in the analysis sets), and its modelling, loaded by name from its XML.
                For Each sideLink As TRANSYTData.ILink In New TRANSYTData.ILink() {side.EntryLink, side.ExitLink}
                    sideLink.SaturationFlow.Value = side.SaturationFlow.Value
                    sideLink.CellSaturationFlow.Value = side.SaturationFlow.Value
                    Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.LoadFromXml(Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToString(side.Modelling), sideLink.Modelling)
                Next
                ' The entry link's walk on red: allowed, its lanes, width, bunching and conflicts as
                ' on the crossing; the pedestrians' direction, look and shares as on the side; its
                ' style from the kerb of this side to that of the other (a crossing that starts at
                ' an island crosses from an island, as no style goes from island to island).
                Dim walkOnRed As WalkOnRedSettings = side.EntryLink.WalkOnRedData
                side.EntryLink.AllowWalkOnRed.Value = ped_crossing.AllowWalkOnRed.Value
                walkOnRed.NumberOfLanes.Value = ped_crossing.NumberOfLanes.Value
                walkOnRed.CrossingWidth.Value = ped_crossing.CrossingWidth.Value
                walkOnRed.VehicleBunchingScalingFactor.Value = ped_crossing.VehicleBunchingScalingFactor.Value
                walkOnRed.PedestrianTrafficDirection.Value = side.FirstVehicleDirection.Value
                If side.PedestrianCrossingStyle.Value = PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island Then
                    walkOnRed.PedestrianCrossingStyle.Value = PedestrianCrossingSetting.PedestrianCrossingStyle.IslandToPavement
                ElseIf ped_crossing.Sides.First(Function(other) other IsNot side).PedestrianCrossingStyle.Value = PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island Then
                    walkOnRed.PedestrianCrossingStyle.Value = PedestrianCrossingSetting.PedestrianCrossingStyle.PavementToIsland
                Else
                    walkOnRed.PedestrianCrossingStyle.Value = PedestrianCrossingSetting.PedestrianCrossingStyle.PavementToPavement
                End If
                walkOnRed.PedestrianLookDirection.Value = side.PedestrianLookDirection.Value
                walkOnRed.PedestrianUnder18s.Value = side.PedestrianUnder18s.Value
                walkOnRed.PedestrianOver60.Value = side.PedestrianOver60.Value
                walkOnRed.PedestrianImpaired.Value = side.PedestrianImpaired.Value
                ' The crossing's conflicts replace the link's, where they differ: its loader takes their
                ' Conflict elements, and makes the link's conflicts anew (marking the results changed).
                Dim conflictsXml As String = Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToString(ped_crossing.Conflicts)
                If Not HoldsConflicts(walkOnRed, conflictsXml) Then Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.LoadFromXml(conflictsXml, walkOnRed)

                ' Both links carry pedestrians. The entry link holds them at the kerb under the
                ' crossing's signals; the exit link only receives them, as an exit arm does.
                side.EntryLink.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian
                side.EntryLink.Signals.ControllerStream.Value = ped_crossing.Signals.ControllerStream.Value
                side.EntryLink.Signals.Phase.Value = ped_crossing.Signals.Phase.Value
                side.EntryLink.Signals.Phase2Enabled.Value = ped_crossing.Signals.Phase2Enabled.Value
                side.EntryLink.Signals.Phase2.Value = ped_crossing.Signals.Phase2.Value
                side.ExitLink.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian
                side.ExitLink.IsSignalControlled.Value = False
                side.ExitLink.HasRestrictedFlow.Value = False

                ' The exit link is the walk across the crossing: the cruise values of its link
                ' sources are converted over its length (CruiseSpeedConverter), as on any link.
                side.ExitLink.Length.Value = ped_crossing.Length.Value
                Dim exitSources As New List(Of ExitLinkSourcesSource)
                For Each otherSide As TRANSYTData.Side In ped_crossing.Sides
                    If otherSide Is side Then Continue For
                    exitSources.Add(SetLinkSource(data_file, side.ExitLink.Sources, side.ExitLink.Sources.Sources, otherSide.EntryLink.UniqueID.Value, ped_crossing.CruiseTime, ped_crossing.CruiseSpeed))
                Next
                For Each oldSource In New List(Of ExitLinkSourcesSource)(side.ExitLink.Sources.Sources)
                    If oldSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link AndAlso Not exitSources.Contains(oldSource) Then side.ExitLink.Sources.Sources.Remove(oldSource)
                Next

                Dim entrySources As New List(Of EntryLinkSourcesSource)
                Dim sideKey As String = side.DisplayID.ToString()
                If crossing_connector_dictionary.ContainsKey(sideKey) Then
                    For Each joined As KeyValuePair(Of String, TRANSYTData.PedestrianCrossingConnector) In crossing_connector_dictionary(sideKey)
                        Dim joinedSide As TRANSYTData.Side = FindSide(data_file, joined.Key)
                        If joinedSide Is Nothing Then Continue For
                        ' The entry link is the walk along the connector: the cruise values of its link
                        ' sources are converted over its length (CruiseSpeedConverter), as on any link.
                        side.EntryLink.Length.Value = joined.Value.Length.Value
                        entrySources.Add(SetLinkSource(data_file, side.EntryLink.Sources, side.EntryLink.Sources.Sources, joinedSide.ExitLink.UniqueID.Value, joined.Value.CruiseTime, joined.Value.CruiseSpeed))
                    Next
                End If
                For Each oldSource In New List(Of EntryLinkSourcesSource)(side.EntryLink.Sources.Sources)
                    If oldSource.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link AndAlso Not entrySources.Contains(oldSource) Then side.EntryLink.Sources.Sources.Remove(oldSource)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Whether the walk on red settings hold a conflict for each Conflict element of the XML, in
        ''' order, with the same values (of those that a link's conflict holds), and no other conflict.
        ''' The analysis set group is no value: it stores each set's values, in its own class's fields.
        ''' </summary>
        Private Shared Function HoldsConflicts(ByVal walkOnRed As WalkOnRedSettings, ByVal conflictsXml As String) As Boolean
            Dim wanted As New System.Xml.XmlDocument()
            Dim held As New System.Xml.XmlDocument()
            wanted.LoadXml(conflictsXml)
            held.LoadXml(Global.Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToString(walkOnRed))
            Dim wantedConflicts As System.Xml.XmlNodeList = wanted.DocumentElement.SelectNodes("Conflict")
            Dim heldConflicts As System.Xml.XmlNodeList = held.DocumentElement.SelectNodes("Conflict")
            If wantedConflicts.Count <> heldConflicts.Count Then Return False
            For index As Integer = 0 To wantedConflicts.Count - 1
                For Each value As System.Xml.XmlNode In wantedConflicts(index).SelectNodes("*[not(self::AnalysisSetDataGroup)]")
                    Dim heldValue As System.Xml.XmlNode = heldConflicts(index).SelectSingleNode(value.Name)
                    If heldValue IsNot Nothing AndAlso heldValue.OuterXml <> value.OuterXml Then Return False
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' The link source among those of parent that takes the link whose ID is given (made on parent
        ''' where there is none), taking it at the cruise time and speed given.
        ''' </summary>
        Private Shared Function SetLinkSource(Of TSource As TRANSYTData.ILinkSource)(ByVal data_file As TRANSYT.DataFileNS.DataFileTransyt, ByVal parent As Core.IModelObject, ByVal sources As IEnumerable(Of TSource), ByVal linkId As String, ByVal cruiseTime As DataTypes.DoubleField, ByVal cruiseSpeed As DataTypes.SpeedNode) As TSource
            Dim source As TSource = sources.FirstOrDefault(Function(existing) existing.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link AndAlso existing.SourceLink.Value = linkId)
            If source Is Nothing Then source = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TSource)(data_file, parent, True, False)
            source.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link
            source.SourceLink.Value = linkId
            source.SourceTrafficStream.Value = ""
            source.CruiseTime.Value = cruiseTime.Value
            source.CruiseSpeed.Value = cruiseSpeed.Value
            Return source
        End Function

        ''' <summary>
        ''' The crossing side whose "crossing:side" ID is given, or Nothing.
        ''' </summary>
        Private Shared Function FindSide(ByVal data_file As TRANSYT.DataFileNS.DataFileTransyt, ByVal sideKey As String) As TRANSYTData.Side
            For Each ped_crossing As TRANSYTData.PedestrianCrossing In data_file.TransytData.Network.PedestrianCrossings.PedestrianCrossings
                For Each side As TRANSYTData.Side In ped_crossing.Sides
                    If side.DisplayID.ToString() = sideKey Then Return side
                Next
            Next
            Return Nothing
        End Function
    End Class
End Namespace
