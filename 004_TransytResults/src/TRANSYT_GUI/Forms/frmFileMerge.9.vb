Imports Framework.DataModel.Types
Imports TRANSYTDataModel.TRANSYTData
Imports App.TransytHelpers
Imports Core

Namespace TRANSYT_GUI.Forms
Partial Public Class frmFileMerge
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' The fields of the incoming network that the merge renames, one selector per field.
    ''' </summary>
    Private Class DelegateCache
        Public Shared ReadOnly Instance As New DelegateCache()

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

        Public Function GetPedestrianCrossing1(ByVal item As PedestrianCrossingConnector) As MetaString
            Return item.PedestrianCrossing1
        End Function

        Public Function GetPedestrianCrossing2(ByVal item As PedestrianCrossingConnector) As MetaString
            Return item.PedestrianCrossing2
        End Function

        Public Function GetCollectionLinks(ByVal item As TRANSYTDataModel.TRANSYTData.Collection) As MetaCSV
            Return item.Links
        End Function

        Public Function GetCollectionTrafficNodes(ByVal item As TRANSYTDataModel.TRANSYTData.Collection) As MetaCSV
            Return item.ResultantTrafficNodes
        End Function

        Public Function GetCollectionControllerStreams(ByVal item As TRANSYTDataModel.TRANSYTData.Collection) As MetaCSV
            Return item.ResultantControllerStreams
        End Function

        Public Function GetCollectionItems(ByVal item As TRANSYTDataModel.TRANSYTData.Collection) As MetaCSV
            Return item.CollectionItems
        End Function

        Public Function GetODMatrixLocationsEntries(ByVal item As ODMatrixLocationsLocation) As MetaCSV
            Return item.Entries
        End Function

        Public Function ODMatrixLocationExits(ByVal item As ODMatrixLocationsLocation) As MetaCSV
            Return item.Exits
        End Function

        Public Function LinkControllerStream(ByVal item As Link) As MetaString
            Return item.Signals.ControllerStream
        End Function

        Public Function TrafficStreamControllerStream(ByVal item As TrafficStream) As MetaString
            Return item.Signals.ControllerStream
        End Function

        Public Function PedestrianCrossingControllerStream(ByVal item As PedestrianCrossing) As MetaString
            Return item.Signals.ControllerStream
        End Function

        Public Function OptimisationAdvancedOrder(ByVal item As OptimisationOptionsAdvanced) As MetaCSV
            Return item.OptimisationOrder
        End Function

        Public Function LinkMajorLink(ByVal item As Link) As MetaString
            Return item.MajorLink
        End Function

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

        Public Function CrossRoadEntryAB(ByVal item As CrossRoad) As MetaString
            Return item.EntryAB
        End Function

        Public Function CrossRoadEntryAC(ByVal item As CrossRoad) As MetaString
            Return item.EntryAC
        End Function

        Public Function CrossRoadEntryAD(ByVal item As CrossRoad) As MetaString
            Return item.EntryAD
        End Function

        Public Function CrossRoadExitA(ByVal item As CrossRoad) As MetaString
            Return item.ExitA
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

        Public Function CrossRoadExitB(ByVal item As CrossRoad) As MetaString
            Return item.ExitB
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

        Public Function CrossRoadExitC(ByVal item As CrossRoad) As MetaString
            Return item.ExitC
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

        Public Function CrossRoadExitD(ByVal item As CrossRoad) As MetaString
            Return item.ExitD
        End Function
    End Class

    ''' <summary>
    ''' The prefix and suffix of each item type of the incoming network, and the renaming of its
    ''' IDs and of the lists that name them. Groups: 1 controller streams, 2 traffic nodes, 3 links,
    ''' 4 arms, 5 routes, 6 T-junctions, 7 roundabouts, 8 crossroads, 9 OD matrices, 10 assignment
    ''' matrices, 11 crossings.
    ''' </summary>
    Private Class AffixRenameContext
        Public Owner As frmFileMerge
        Public Group1Prefix, Group1Suffix, Group2Prefix, Group2Suffix, Group3Prefix, Group3Suffix As String
        Public Group4Prefix, Group4Suffix, Group5Prefix, Group5Suffix, Group6Prefix, Group6Suffix As String
        Public Group7Prefix, Group7Suffix, Group8Prefix, Group8Suffix, Group9Prefix, Group9Suffix As String
        Public Group10Prefix, Group10Suffix, Group11Prefix, Group11Suffix As String

        ''' <summary>
        ''' Starts from the affixes of another context, or from none.
        ''' </summary>
        Public Sub New(ByVal other As AffixRenameContext)
            If other IsNot Nothing Then
                Me.Owner = other.Owner
                Me.Group1Prefix = other.Group1Prefix : Me.Group1Suffix = other.Group1Suffix
                Me.Group2Prefix = other.Group2Prefix : Me.Group2Suffix = other.Group2Suffix
                Me.Group3Prefix = other.Group3Prefix : Me.Group3Suffix = other.Group3Suffix
                Me.Group4Prefix = other.Group4Prefix : Me.Group4Suffix = other.Group4Suffix
                Me.Group5Prefix = other.Group5Prefix : Me.Group5Suffix = other.Group5Suffix
                Me.Group6Prefix = other.Group6Prefix : Me.Group6Suffix = other.Group6Suffix
                Me.Group7Prefix = other.Group7Prefix : Me.Group7Suffix = other.Group7Suffix
                Me.Group8Prefix = other.Group8Prefix : Me.Group8Suffix = other.Group8Suffix
                Me.Group9Prefix = other.Group9Prefix : Me.Group9Suffix = other.Group9Suffix
                Me.Group10Prefix = other.Group10Prefix : Me.Group10Suffix = other.Group10Suffix
                Me.Group11Prefix = other.Group11Prefix : Me.Group11Suffix = other.Group11Suffix
            End If
        End Sub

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
        ''' A reference to a crossing by its ID.
        ''' </summary>
        Public Sub ApplyGroup11StringAffix(ByVal crossingId As MetaString)
            crossingId.Value = Group11Prefix & crossingId.Value & Group11Suffix
        End Sub

        ''' <summary>
        ''' A list of links, arm traffic streams and crossing sides, each with the affixes of its
        ''' type, as in the matrix paths.
        ''' </summary>
        Public Sub ApplyGroup4To7CsvAffixes(ByVal items As MetaCSV)
            items.ValueCsv = Owner.ExpandListEntries(items.ValueCsv, Group3Prefix, Group3Suffix, Group4Prefix, Group4Suffix, Group11Prefix, Group11Suffix)
        End Sub

        Public Sub PrefixGroup1CsvItems(ByVal items As MetaCSV)
            items.ValueCsv = items.ValueCsv.Select(Function(item) Group1Prefix & item & Group1Suffix).ToList()
        End Sub

        Public Sub PrefixGroup2CsvItems(ByVal items As MetaCSV)
            items.ValueCsv = items.ValueCsv.Select(Function(item) Group2Prefix & item & Group2Suffix).ToList()
        End Sub
    End Class

    ''' <summary>
    ''' Wraps a controller stream reference in the controller stream affixes; an empty reference
    ''' stays empty. Lists of streams keep their minus signs in front.
    ''' </summary>
    Private Class AffixWrapContext
        Public Form As frmFileMerge
        Public Prefix As String
        Public Suffix As String

        Public Sub ApplyAffix(ByVal reference As MetaString)
            If reference.Value <> "" Then reference.Value = Prefix & reference.Value & Suffix
        End Sub

        Public Sub ApplyAffixCsv(ByVal references As MetaCSV)
            references.ValueCsv = Form.ExpandNegatedEntries(references.ValueCsv, Prefix, Suffix)
        End Sub
    End Class

    ''' <summary>
    ''' Wraps a reference to a link in the link affixes. References to an arm traffic stream, and
    ''' empty ones, are left to the arm pass.
    ''' </summary>
    Private Class MergeTextWriter
        Public Prefix As String
        Public Suffix As String

        Public Sub Wrap(ByVal reference As MetaString)
            If reference.Value <> "" AndAlso Not ArmTrafficStreamId.HasSeparator(reference.Value) Then
                reference.Value = Prefix & reference.Value & Suffix
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Puts the arm affixes round the arm of a reference to an arm traffic stream; other
    ''' references are left to the link pass.
    ''' </summary>
    Private Class AffixReplaceContext
        Public Form As frmFileMerge
        Public Prefix As String
        Public Suffix As String

        Public Sub ReplaceValue(ByVal reference As MetaString)
            If ArmTrafficStreamId.HasSeparator(reference.Value) Then
                reference.Value = Form.FormatArmEntry(reference.Value, Prefix, Suffix)
            End If
        End Sub
    End Class

End Class
End Namespace
