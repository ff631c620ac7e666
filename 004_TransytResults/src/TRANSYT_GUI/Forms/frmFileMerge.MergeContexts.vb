' Small delegate targets for the file merge: DelegateCache's selectors each return one identifier
' or reference field of a model item, and the context classes hold a prefix and suffix and
' overwrite that field's Value or ValueCsv. A caller pairs a selector with a context method in
' ProcessEachItem, as BuildMergeReport does with AffixReplaceContext.ReplaceValue, so one pass
' rewrites one field across a whole collection. The contexts keep no state beyond their affixes
' and the form they call back into, and those must be assigned before the first rewrite runs.
' MergeTextWriter and AffixReplaceContext split link references on whether the value holds an arm
' traffic stream separator, so a non-empty reference given to both is changed by exactly one of
' them.
Imports Core
Imports Framework.DataModel.Types
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYT_GUI.Forms
Partial Public Class frmFileMerge
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' The selectors the merge passes to ProcessEachItem and MapAndApply: each returns the one
    ''' field of an item that the merge rewrites.
    ''' </summary>
    Private NotInheritable Class DelegateCache
        ''' <summary>
        ''' One shared instance serves every caller; no selector reads instance state, so AddressOf
        ''' DelegateCache.Instance.X can be passed freely without building a new cache.
        ''' </summary>
        Public Shared ReadOnly Instance As New DelegateCache()

        ''' <summary>
        ''' The unique-ID selectors all follow this shape, reaching UniqueID through the
        ''' IUniquelyIdentified interface and differing only in the item type they accept.
        ''' </summary>
        Public Function GetControllerStreamUniqueId(ByVal item As ControllerStream) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetTrafficNodeUniqueId(ByVal item As TrafficNode) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetLinkUniqueId(ByVal item As Link) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetArmUniqueId(ByVal item As Arm) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetCollectionUniqueId(ByVal item As TRANSYTDataModel.TRANSYTData.Collection) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetTJunctionUniqueId(ByVal item As TJunction) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetRoundaboutUniqueId(ByVal item As Roundabout) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetCrossRoadUniqueId(ByVal item As CrossRoad) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetODMatrixUniqueId(ByVal item As ODMatrix) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetAssignmentMatrixUniqueId(ByVal item As AssignmentMatrix) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        Public Function GetPedestrianCrossingUniqueId(ByVal item As PedestrianCrossing) As MetaUniqueID
            Return CType(item, IUniquelyIdentified).UniqueID
        End Function
        ''' <summary>
        ''' A connector's two crossing sides are separate selectors, so each side needs its own pass
        ''' to be renamed.
        ''' </summary>
        Public Function GetPedestrianCrossing1(ByVal item As PedestrianCrossingConnector) As MetaString
            Return item.PedestrianCrossing1
        End Function
        Public Function GetPedestrianCrossing2(ByVal item As PedestrianCrossingConnector) As MetaString
            Return item.PedestrianCrossing2
        End Function
        ''' <summary>
        ''' Collection membership is held as CSV lists, so these selectors hand back the whole list
        ''' and the paired rewrite replaces every entry in one assignment.
        ''' </summary>
        Public Function GetCollectionLinks(ByVal item As TRANSYTDataModel.TRANSYTData.Collection) As MetaCSV
            Return item.Links
        End Function
        Public Function GetCollectionTrafficNodes(ByVal item As TRANSYTDataModel.TRANSYTData.Collection) As MetaCSV
            Return item.TrafficNodes
        End Function
        Public Function GetCollectionControllerStreams(ByVal item As TRANSYTDataModel.TRANSYTData.Collection) As MetaCSV
            Return item.ControllerStreams
        End Function
        Public Function GetCollectionItems(ByVal item As TRANSYTDataModel.TRANSYTData.Collection) As MetaCSV
            Return item.CollectionItems
        End Function
        ''' <summary>
        ''' Entries and exits of an OD matrix location are separate lists and so separate passes.
        ''' </summary>
        Public Function GetODMatrixLocationsEntries(ByVal item As ODMatrixLocationsLocation) As MetaCSV
            Return item.Entries
        End Function
        Public Function ODMatrixLocationExits(ByVal item As ODMatrixLocationsLocation) As MetaCSV
            Return item.Exits
        End Function
        ''' <summary>
        ''' The controller stream reference sits under Signals, not on the item, for links, traffic
        ''' streams and pedestrian crossings alike.
        ''' </summary>
        Public Function LinkControllerStream(ByVal item As Link) As MetaString
            Return item.Signals.ControllerStream
        End Function
        Public Function TrafficStreamControllerStream(ByVal item As TrafficStream) As MetaString
            Return item.Signals.ControllerStream
        End Function
        Public Function PedestrianCrossingControllerStream(ByVal item As PedestrianCrossing) As MetaString
            Return item.Signals.ControllerStream
        End Function
        ''' <summary>
        ''' The optimisation order is a list, not a single reference, so it needs a CSV rewrite
        ''' rather than a MetaString one.
        ''' </summary>
        Public Function OptimisationAdvancedOrder(ByVal item As OptimisationOptionsAdvanced) As MetaCSV
            Return item.OptimisationOrder
        End Function
        Public Function LinkMajorLink(ByVal item As Link) As MetaString
            Return item.MajorLink
        End Function
        ''' <summary>
        ''' Sources carry a link reference and a traffic stream reference; BuildMergeReport passes
        ''' only the traffic stream selectors to ReplaceValue.
        ''' </summary>
        Public Function LinkSourceLink(ByVal item As LinkSourcesSource) As MetaString
            Return item.SourceLink
        End Function
        Public Function LinkSourceTrafficStream(ByVal item As LinkSourcesSource) As MetaString
            Return item.SourceTrafficStream
        End Function
        Public Function TrafficStreamSourceLink(ByVal item As TrafficStreamSourcesSource) As MetaString
            Return item.SourceLink
        End Function
        Public Function TrafficStreamSourceTrafficStream(ByVal item As TrafficStreamSourcesSource) As MetaString
            Return item.SourceTrafficStream
        End Function
        ''' <summary>
        ''' Give-way conflicts expose only a controlling link, while the movement-based conflicts
        ''' below also carry controlling, controlling-from and controlling-to traffic streams.
        ''' </summary>
        Public Function LinkGiveWayConflictControllingLink(ByVal item As LinkGiveWayDataConflict) As MetaString
            Return item.ControllingLink
        End Function
        Public Function AllMovementsConflictControllingLink(ByVal item As AllMovementsConflict) As MetaString
            Return item.ControllingLink
        End Function
        Public Function AllMovementsConflictControllingTrafficStream(ByVal item As AllMovementsConflict) As MetaString
            Return item.ControllingTrafficStream
        End Function
        Public Function AllMovementsConflictControllingFromTrafficStream(ByVal item As AllMovementsConflict) As MetaString
            Return item.ControllingFromTrafficStream
        End Function
        Public Function AllMovementsConflictControllingToTrafficStream(ByVal item As AllMovementsConflict) As MetaString
            Return item.ControllingToTrafficStream
        End Function
        Public Function MovementConflictControllingLink(ByVal item As MovementConflict) As MetaString
            Return item.ControllingLink
        End Function
        Public Function MovementConflictControllingTrafficStream(ByVal item As MovementConflict) As MetaString
            Return item.ControllingTrafficStream
        End Function
        Public Function MovementConflictControllingFromTrafficStream(ByVal item As MovementConflict) As MetaString
            Return item.ControllingFromTrafficStream
        End Function
        Public Function MovementConflictControllingToTrafficStream(ByVal item As MovementConflict) As MetaString
            Return item.ControllingToTrafficStream
        End Function
        Public Function ConflictsConflictControllingLink(ByVal item As ConflictsConflict) As MetaString
            Return item.ControllingLink
        End Function
        Public Function ConflictsConflictControllingTrafficStream(ByVal item As ConflictsConflict) As MetaString
            Return item.ControllingTrafficStream
        End Function
        ''' <summary>
        ''' The selectors from here on are the ones BuildMergeReport walks, one ProcessEachItem call
        ''' per selector.
        ''' </summary>
        Public Function MovementDestinationTrafficStream(ByVal item As Movement) As MetaString
            Return item.DestinationTrafficStream
        End Function
        Public Function EntriesEntryEntry(ByVal item As EntriesEntry) As MetaString
            Return item.Entry
        End Function
        Public Function EntriesEntryCirculating(ByVal item As EntriesEntry) As MetaString
            Return item.Circulating
        End Function
        Public Function TJunctionEntryAB(ByVal item As TJunction) As MetaString
            Return item.EntryAB
        End Function
        Public Function TJunctionEntryAC(ByVal item As TJunction) As MetaString
            Return item.EntryAC
        End Function
        Public Function TJunctionExitA(ByVal item As TJunction) As MetaString
            Return item.ExitA
        End Function
        Public Function TJunctionEntryBA(ByVal item As TJunction) As MetaString
            Return item.EntryBA
        End Function
        Public Function TJunctionEntryBC(ByVal item As TJunction) As MetaString
            Return item.EntryBC
        End Function
        Public Function TJunctionExitB(ByVal item As TJunction) As MetaString
            Return item.ExitB
        End Function
        Public Function TJunctionEntryCA(ByVal item As TJunction) As MetaString
            Return item.EntryCA
        End Function
        Public Function TJunctionEntryCB(ByVal item As TJunction) As MetaString
            Return item.EntryCB
        End Function
        Public Function TJunctionExitC(ByVal item As TJunction) As MetaString
            Return item.ExitC
        End Function
        ''' <summary>
        ''' Four arms give twelve entry selectors (each arm to each of the other three) plus four
        ''' exits.
        ''' </summary>
        Public Function CrossRoadEntryAB(ByVal item As CrossRoad) As MetaString
            Return item.EntryAB
        End Function
        Public Function CrossRoadEntryAC(ByVal item As CrossRoad) As MetaString
            Return item.EntryAC
        End Function
        Public Function CrossRoadEntryAD(ByVal item As CrossRoad) As MetaString
            Return item.EntryAD
        End Function
        Public Function CrossRoadEntryBA(ByVal item As CrossRoad) As MetaString
            Return item.EntryBA
        End Function
        Public Function CrossRoadEntryBC(ByVal item As CrossRoad) As MetaString
            Return item.EntryBC
        End Function
        Public Function CrossRoadEntryBD(ByVal item As CrossRoad) As MetaString
            Return item.EntryBD
        End Function
        Public Function CrossRoadEntryCA(ByVal item As CrossRoad) As MetaString
            Return item.EntryCA
        End Function
        Public Function CrossRoadEntryCB(ByVal item As CrossRoad) As MetaString
            Return item.EntryCB
        End Function
        Public Function CrossRoadEntryCD(ByVal item As CrossRoad) As MetaString
            Return item.EntryCD
        End Function
        Public Function CrossRoadEntryDA(ByVal item As CrossRoad) As MetaString
            Return item.EntryDA
        End Function
        Public Function CrossRoadEntryDB(ByVal item As CrossRoad) As MetaString
            Return item.EntryDB
        End Function
        Public Function CrossRoadEntryDC(ByVal item As CrossRoad) As MetaString
            Return item.EntryDC
        End Function
        Public Function CrossRoadExitA(ByVal item As CrossRoad) As MetaString
            Return item.ExitA
        End Function
        Public Function CrossRoadExitB(ByVal item As CrossRoad) As MetaString
            Return item.ExitB
        End Function
        Public Function CrossRoadExitC(ByVal item As CrossRoad) As MetaString
            Return item.ExitC
        End Function
        Public Function CrossRoadExitD(ByVal item As CrossRoad) As MetaString
            Return item.ExitD
        End Function
    End Class

    ''' <summary>
    ''' The prefix and suffix of each item type (group numbers as in PerformMerge) and the renames
    ''' that use them.
    ''' </summary>
    Private NotInheritable Class AffixRenameContext
        ''' <summary>
        ''' Needed only by ApplyGroup4To7CsvAffixes, which calls back into the form's
        ''' ExpandListEntries.
        ''' </summary>
        Public Owner As frmFileMerge
        ''' <summary>
        ''' An affix left as Nothing acts as an empty string under &amp;, so an unset group changes
        ''' nothing on that side: with Group1Prefix unset and Group1Suffix "_B", an ID "L1" becomes
        ''' "L1_B".
        ''' </summary>
        Public Group1Prefix As String
        Public Group1Suffix As String
        Public Group2Prefix As String
        Public Group2Suffix As String
        Public Group3Prefix As String
        Public Group3Suffix As String
        Public Group4Prefix As String
        Public Group4Suffix As String
        Public Group5Prefix As String
        Public Group5Suffix As String
        Public Group6Prefix As String
        Public Group6Suffix As String
        Public Group7Prefix As String
        Public Group7Suffix As String
        Public Group8Prefix As String
        Public Group8Suffix As String
        Public Group9Prefix As String
        Public Group9Suffix As String
        Public Group10Prefix As String
        Public Group10Suffix As String
        Public Group11Prefix As String
        Public Group11Suffix As String

        ''' <summary>
        ''' Only Owner is set here; every group affix starts as Nothing until the caller assigns it.
        ''' </summary>
        Public Sub New(ByVal ownerIn As frmFileMerge)
            Owner = ownerIn
        End Sub

        ''' <summary>
        ''' Unique IDs are rewritten with no empty check, so an empty ID with prefix "A_" becomes
        ''' "A_"; each ApplyGroupN method below works the same with its own pair.
        ''' </summary>
        Public Sub ApplyGroup1UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group1Prefix & id.Value & Group1Suffix
        End Sub
        Public Sub ApplyGroup2UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group2Prefix & id.Value & Group2Suffix
        End Sub
        Public Sub ApplyGroup3UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group3Prefix & id.Value & Group3Suffix
        End Sub
        Public Sub ApplyGroup4UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group4Prefix & id.Value & Group4Suffix
        End Sub
        Public Sub ApplyGroup5UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group5Prefix & id.Value & Group5Suffix
        End Sub
        Public Sub ApplyGroup6UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group6Prefix & id.Value & Group6Suffix
        End Sub
        Public Sub ApplyGroup7UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group7Prefix & id.Value & Group7Suffix
        End Sub
        Public Sub ApplyGroup8UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group8Prefix & id.Value & Group8Suffix
        End Sub
        Public Sub ApplyGroup9UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group9Prefix & id.Value & Group9Suffix
        End Sub
        Public Sub ApplyGroup10UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group10Prefix & id.Value & Group10Suffix
        End Sub
        Public Sub ApplyGroup11UniqueId(ByVal id As MetaUniqueID)
            id.Value = Group11Prefix & id.Value & Group11Suffix
        End Sub

        ''' <summary>
        ''' A reference to a crossing; an empty reference stays empty.
        ''' </summary>
        Public Sub ApplyGroup11StringAffix(ByVal reference As MetaString)
            ' Unlike the unique-ID rewrites, a blank reference is left alone so it never turns
            ' into the bare affix, which would make it look like a real reference.
            If String.IsNullOrEmpty(reference.Value) Then Return
            reference.Value = Group11Prefix & reference.Value & Group11Suffix
        End Sub

        ''' <summary>
        ''' A list of links, arm traffic streams and crossing sides, renamed as the path items are.
        ''' </summary>
        Public Sub ApplyGroup4To7CsvAffixes(ByVal list As MetaCSV)
            ' Passes the group 3, 4 and 11 prefix and suffix pairs, in that order, to
            ' ExpandListEntries, which decides which pair each entry receives and returns the
            ' replacement list.
            list.ValueCsv = Owner.ExpandListEntries(list.ValueCsv, Group3Prefix, Group3Suffix, Group4Prefix, Group4Suffix, Group11Prefix, Group11Suffix)
        End Sub

        Public Sub PrefixGroup1CsvItems(ByVal list As MetaCSV)
            ' Every entry is wrapped with no empty check, keeping order and duplicates, and a new
            ' list replaces ValueCsv: {"1","2"} with prefix "X" and no suffix becomes {"X1","X2"}.
            list.ValueCsv = list.ValueCsv.Select(Function(entry) Group1Prefix & entry & Group1Suffix).ToList
        End Sub

        Public Sub PrefixGroup2CsvItems(ByVal list As MetaCSV)
            ' Same per-entry wrap as PrefixGroup1CsvItems, using the group 2 pair.
            list.ValueCsv = list.ValueCsv.Select(Function(entry) Group2Prefix & entry & Group2Suffix).ToList
        End Sub
    End Class

    ''' <summary>
    ''' Controller stream references: a single reference is wrapped; a list (the optimisation
    ''' order) goes through ExpandNegatedEntries so a leading minus stays in front.
    ''' </summary>
    Private NotInheritable Class AffixWrapContext
        ''' <summary>
        ''' Used only by ApplyAffixCsv; ApplyAffix needs just the two affixes.
        ''' </summary>
        Public Form As frmFileMerge
        Public Prefix As String
        Public Suffix As String

        ''' <summary>
        ''' A blank reference returns early, so it stays blank rather than becoming Prefix &amp;
        ''' Suffix.
        ''' </summary>
        Public Sub ApplyAffix(ByVal reference As MetaString)
            If String.IsNullOrEmpty(reference.Value) Then Return
            reference.Value = Prefix & reference.Value & Suffix
        End Sub

        Public Sub ApplyAffixCsv(ByVal list As MetaCSV)
            ' The whole list goes to the form's ExpandNegatedEntries, which builds each new entry;
            ' the result replaces ValueCsv in one assignment.
            list.ValueCsv = Form.ExpandNegatedEntries(list.ValueCsv, Prefix, Suffix)
        End Sub
    End Class

    ''' <summary>
    ''' Link references: a plain link ID is wrapped; an arm traffic stream ID is left to
    ''' AffixReplaceContext.
    ''' </summary>
    Private NotInheritable Class MergeTextWriter
        ''' <summary>
        ''' Both affixes must be set before Wrap runs; an unset one adds nothing because &amp;
        ''' treats Nothing as empty.
        ''' </summary>
        Public Property Prefix As String
        Public Property Suffix As String

        Public Sub Wrap(ByVal reference As MetaString)
            ' The separator test hands arm traffic stream IDs over to AffixReplaceContext: with
            ' prefix "B_", a plain "12" becomes "B_12", while an ID holding the separator passes
            ' through here unchanged.
            If String.IsNullOrEmpty(reference.Value) OrElse App.TransytHelpers.ArmTrafficStreamId.HasSeparator(reference.Value) Then Return
            reference.Value = Prefix & reference.Value & Suffix
        End Sub
    End Class

    ''' <summary>
    ''' Arm traffic stream references: the arm part gets the arm prefix and suffix, the traffic
    ''' stream part is kept.
    ''' </summary>
    Private NotInheritable Class AffixReplaceContext
        ''' <summary>
        ''' Form must be set before ReplaceValue meets a separated value, since FormatArmEntry is
        ''' called through it.
        ''' </summary>
        Public Property Form As frmFileMerge
        Public Property Prefix As String
        Public Property Suffix As String

        Public Sub ReplaceValue(ByVal reference As MetaString)
            ' This test is the exact complement of MergeTextWriter.Wrap for non-empty values;
            ' FormatArmEntry builds the replacement from the value and the affixes, and
            ' BuildMergeReport reuses one instance, so every field in that run gets the same pair.
            If String.IsNullOrEmpty(reference.Value) OrElse Not App.TransytHelpers.ArmTrafficStreamId.HasSeparator(reference.Value) Then Return
            reference.Value = Form.FormatArmEntry(reference.Value, Prefix, Suffix)
        End Sub
    End Class

End Class
End Namespace
