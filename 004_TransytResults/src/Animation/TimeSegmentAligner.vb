' Brings the time-segment items under a parent into one unbroken, duplicate-free run of segment
' numbers. It first sorts the existing items into kept and discarded: duplicates and numbers
' outside the allowed range are discarded. It then fills each missing number with a copy of the
' list's first item, or with a new child when the list is empty, inserting it just after the item
' for the previous number. Discarded items are removed and disposed only at the end, so the first
' item can still serve as the copy template even when it is itself being discarded.
Imports Core
Imports Utilities

Namespace Animation
Friend Class TimeSegmentAligner
    'set the total number of timesegments
    Public Shared Sub SyncTimeSegmentItems(Of T As {ITimeSegmentItem, IModelObject})(ByVal collectionParent As IModelObject, ByVal NumTimeSegments As Integer, ByVal smallestTimeSegment0Index As Boolean, Optional ByVal setTo1 As Boolean = False)
        Dim TimeSegList As IList(Of T) = DataModelUtilities.UtilDataModelExploring.GetFirstCollection(Of T)(collectionParent)
        If TimeSegList Is Nothing Then Throw New Exception("Unable to find collection for Timesegment items!")
        ' Range examples: with NumTimeSegments=4 it is 0..4 when index 0 is allowed and 1..4
        ' otherwise; a single segment gives 1..1, and setTo1 overrides both to 0..0.
        Dim smallestTimeSegPoss As Integer = 0
        Dim largestTimeSegPoss As Integer = NumTimeSegments

        If smallestTimeSegment0Index = False Then
            smallestTimeSegPoss = 1
        End If
        If NumTimeSegments = 1 Then
            smallestTimeSegPoss = 1
        End If

        If setTo1 Then
            largestTimeSegPoss = 0
            smallestTimeSegPoss = 0
        End If

        Dim currentItems As New Dictionary(Of Integer, T)
        Dim itemtoRemove As New List(Of T)
        For Each tsItem As T In TimeSegList
            Dim tstoCheck As Integer = tsItem.AttTimesegment.Value
            ' The first item seen for a number is kept; any later item with the same number goes
            ' to removal.
            If Not currentItems.ContainsKey(tstoCheck) And tstoCheck >= smallestTimeSegPoss And tstoCheck <= largestTimeSegPoss Then
                currentItems.Add(tstoCheck, tsItem)
            Else
                itemtoRemove.Add(tsItem)
            End If
        Next

        Dim currentTs As T = Nothing
        For MoveToTimeSeg As Integer = smallestTimeSegPoss To largestTimeSegPoss
            If currentItems.ContainsKey(MoveToTimeSeg) Then
                currentTs = currentItems(MoveToTimeSeg)
            Else
                ' New items go right after the item for the previous number, or at index 0 before
                ' any is found; e.g. items 1 and 3 in range 1..3 put the new item 2 directly after
                ' item 1.
                Dim IndexofCurrentTs = 0
                If Not currentTs Is Nothing Then
                    IndexofCurrentTs = TimeSegList.IndexOf(currentTs) + 1
                End If
                Dim ts1 As T = Nothing
                If TimeSegList.Count > 0 Then
                    ts1 = DataModelUtilities.UtilDataModelModification.CopyNode(Of T)(TimeSegList(0))
                Else
                    ts1 = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of T)(collectionParent)
                End If

                ts1.AttTimesegment.Value = MoveToTimeSeg
                TimeSegList.Insert(IndexofCurrentTs, ts1)

                currentTs = ts1
            End If
        Next


        ' Removal runs after all inserts, so TimeSegList(0) was still available above as a
        ' template.
        For Each tsitem As T In itemtoRemove
            TimeSegList.Remove(tsitem)
            tsitem.Dispose()
        Next
    End Sub


End Class
End Namespace
