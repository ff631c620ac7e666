' Rewrites names and positions in _transytDataFile so it can be merged beside dataFileTransyt.
' Link, arm, crossing and assignment-location names are wrapped in a prefix and suffix. Entries of
' comma-separated reference lists are rewritten to the same affixed form, and the network vectors
' are shifted by one offset. The merge helpers read both files through one extractor, trim and
' affix the incoming names, then add incoming names before origin names to a shared master list.
' Name clashes and over-long names are collected in lists the caller supplies.
Imports Framework.DataModel.Types
Imports Framework.GenericClasses.Geometry
Imports FrameworkGui.Forms
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData
Imports App.Startup
Imports App.TransytHelpers
Imports App.Utilities

Namespace TRANSYT_GUI.Forms
Partial Public Class frmFileMerge
    Inherits frmTemplateMDIChild

    ''' <summary>
    ''' When set, ApplyVectorOffsets derives the shift from this value alone; when Nothing, the
    ''' shift is computed against dataFileTransyt's vectors.
    ''' </summary>
    Private zoneTransform As Vector3D

#Region "Methods"

    Private Sub WriteNetworkMetaStrings(prefix As String, suffix As String)

        ' Each name is wrapped whole: prefix "M_" and suffix "_2" turn "L1" into "M_L1_2".
        Dim setter As Action(Of MetaString) =
                Sub(p) p.Value = prefix & p.Value & suffix

        Dim network = Me._transytDataFile.TransytData.Network

        ' The data holds no link type or user flag to leave items out by, so every link, arm and
        ' crossing name takes the affixes.
        Me.ProcessEachItem(
            network.Links.Links.ToList,
            Function(e) e.Name,
            setter)

        Me.ProcessEachItem(
            network.Arms.Arms.ToList,
            Function(e) e.Name,
            setter)

        Me.ProcessEachItem(
            network.PedestrianCrossings.PedestrianCrossings.ToList,
            Function(e) e.Name,
            setter)

    End Sub

    ''' <summary>
    ''' Uses the same wrap as the network names, applied to the locations ReportPartialHelpers
    ''' collects for the assignment matrix of _transytDataFile.
    ''' </summary>
    Private Sub WriteAssignmentLocationStrings(prefix As String, suffix As String)

        Dim setter As Action(Of MetaString) =
                Sub(p) p.Value = prefix & p.Value & suffix

        Dim network = Me._transytDataFile.TransytData.Network

        Me.ProcessEachItem(
            ReportPartialHelpers.GetAssignmentMatrixLocations(network),
            Function(e) e.Name,
            setter)

    End Sub

    Private Sub TransformVectors(coords As IEnumerable(Of MetaVector),
                                 transform As Vector3D)

        For Each pt In coords
            ' Each vector is moved in place through its Value setter, so the caller's MetaVector
            ' objects carry the shift.
            pt.Value = pt.Value + transform
        Next

    End Sub

    Private Sub ApplyVectorOffsets()

        ' Only _transytDataFile's vectors are moved; dataFileTransyt's vectors are read only to
        ' work out the offset.
        Dim coords = ReportPartialHelpers.GetNetworkMetaVectors(Me._transytDataFile.TransytData)

        If Me.zoneTransform IsNot Nothing Then
            TransformVectors(
                coords,
                OffsetCalculator.ComputeDisplacement(coords.Select(Function(c) c.Value), Me.zoneTransform)
            )
        Else
            ' Without a zone transform, the offset comes from comparing both files' vector sets
            ' using the _intervalX and _intervalY spacing.
            TransformVectors(
                coords,
                OffsetCalculator.CalculateOffset(
                    coords.Select(Function(c) c.Value),
                    ReportPartialHelpers.GetNetworkMetaVectors(Me.dataFileTransyt.TransytData).Select(Function(c) c.Value),
                    Me._intervalX,
                    Me._intervalY)
            )
        End If

    End Sub

    ''' <summary>
    ''' Rewrites each reference-list entry into its affixed form, choosing affixes by entry kind.
    ''' Arm traffic-stream ids get the link affixes on the arm part, and pedestrian side ids get the
    ''' stop-line affixes on the crossing part. Any other entry gets the origin affixes on the whole
    ''' entry.
    ''' </summary>
    Private Function ExpandListEntries(listToMerge As List(Of String),
                                       originName As String,
                                       originNameNoSeparator As String,
                                       mergingNameLink As String,
                                       mergingNameLinkNoSeparator As String,
                                       mergingNameStopLine As String,
                                       mergingNameStopLineNoSeparator As String) As List(Of String)

        Dim returnList = New List(Of String)(listToMerge)

        ' Loops over the untouched input while replacing in the copy, so each original entry is
        ' looked up once.
        For Each l In listToMerge

            Dim mergingName As String
            If ArmTrafficStreamId.HasSeparator(l) Then

                mergingName = FormatArmEntry(l, mergingNameLink, mergingNameLinkNoSeparator)

            ElseIf PedestrianSideId.HasSeparator(l) Then

                mergingName = FormatSideEntry(l, mergingNameStopLine, mergingNameStopLineNoSeparator)

            Else
                ' For a plain entry, with originName "M_" and originNameNoSeparator "_2", "7"
                ' becomes "M_7_2".
                mergingName = originName & l & originNameNoSeparator
            End If

            returnList = CommaSeparatedList.ReplaceItems(returnList, l, mergingName)
        Next

        Return returnList

    End Function

    ''' <summary>
    ''' Like ExpandListEntries, but only arm ids get special handling, and a leading minus marks a
    ''' negated entry.
    ''' </summary>
    Private Function ExpandNegatedEntries(listToMerge As List(Of String),
                                          originName As String,
                                          originNameNoSeparator As String) As List(Of String)

        Dim returnList = New List(Of String)(listToMerge)

        For Each l In returnList

            Dim mergingName As String
            If ArmTrafficStreamId.HasSeparator(l) Then
                mergingName = FormatArmEntry(l, originName, originNameNoSeparator)
            Else
                mergingName = originName & l & originNameNoSeparator
            End If

            ' The minus branch overrides any name built above, even for an arm id: "-7" becomes
            ' "-M_7_2", keeping the sign outside the affixes.
            If l.StartsWith("-") Then

                Dim strippedInitial = l.Substring(1)
                mergingName = "-" & originName & strippedInitial & originNameNoSeparator
            End If

            returnList = CommaSeparatedList.ReplaceItems(returnList, l, mergingName)
        Next

        Return returnList

    End Function

    Private Function FormatArmEntry(originApproachName As String,
                                    originName As String,
                                    originNameNoSeparator As String) As String

        ' Splits the entry into arm and traffic stream; only the arm is affixed before
        ' BuildFeederId joins them again.
        Dim newLinkToName As New ArmTrafficStreamId(originApproachName)

        Return ArmTrafficStreamId.BuildFeederId(
            originName & newLinkToName.Arm & originNameNoSeparator,
            newLinkToName.TrafficStream, False)

    End Function

    Private Function FormatSideEntry(originApproachName As String,
                                     originName As String,
                                     originNameNoSeparator As String) As String

        Dim newStopLineSideName As New PedestrianSideId(originApproachName)

        ' Only the crossing id takes the affixes; the side id follows a literal colon unchanged.
        Return originName & newStopLineSideName.PedestrianId & originNameNoSeparator & ":" & newStopLineSideName.SideId

    End Function

    Private Function FormatSideIdEntry(originApproachName As String,
                                       originName As String,
                                       originNameNoSeparator As String) As String

        Dim newStopLineSideName As New PedestrianSideId(originApproachName)

        ' Same shape as FormatSideEntry, but OnlySideID is the part after the colon.
        Return originName & newStopLineSideName.PedestrianId & originNameNoSeparator & ":" & newStopLineSideName.OnlySideID

    End Function

    Private Sub MergeStringsFromData(
            extractFrom As Func(Of TRANSYTDATA, IEnumerable(Of MetaString)),
            masterList As List(Of String),
            targetList As List(Of String),
            duplicates As List(Of String),
            originName As String,
            originNameNoSeparator As String)

        ' The extractor runs on both files: dataFileTransyt supplies the origin strings and
        ' _transytDataFile the strings to be affixed.
        MergeMetaStrings(
            extractFrom.Invoke(Me.dataFileTransyt.TransytData),
            extractFrom.Invoke(Me._transytDataFile.TransytData).Cast(Of MetaString),
            masterList,
            targetList,
            duplicates,
            originName,
            originNameNoSeparator
        )

    End Sub

    Private Sub MergeMetaStrings(
            originList As IEnumerable(Of MetaString),
            mergeingList As IEnumerable(Of MetaString),
            masterList As List(Of String),
            ByRef targetList As List(Of String),
            duplicates As List(Of String),
            originName As String,
            originNameNoSeparator As String)

        Dim maxLength As Integer
        Dim newOriginList = New List(Of String)
        Dim newMergeingList = New List(Of String)

        For Each metaST In mergeingList
            ' maxLength ends up as the schema limit of the last string visited, which comes from
            ' the origin loop if that has items; with both inputs empty it stays 0.
            maxLength = metaST.Schema.StringMaxLength
            ' Incoming values are trimmed, then affixed; origin values below are only trimmed.
            Dim mergeingExtRefName = originName & metaST.Value.Trim & originNameNoSeparator
            newMergeingList.Add(mergeingExtRefName)
        Next

        For Each metaST In originList
            maxLength = metaST.Schema.StringMaxLength
            Dim originExtRefName As String = metaST.Value.Trim
            newOriginList.Add(originExtRefName)
        Next

        MergeStringLists(
            newOriginList, newMergeingList, masterList, targetList, duplicates,
            originName, originNameNoSeparator,
            maxLength
        )

    End Sub

    Private Sub MergeStringLists(
            originList As IEnumerable(Of String),
            mergeingList As IEnumerable(Of String),
            masterList As List(Of String),
            targetList As List(Of String),
            duplicates As List(Of String),
            originName As String,
            originNameNoSeparator As String,
            maxLength As Integer)
        ' Incoming names are registered before origin names, so an origin name equal to an
        ' incoming name already added lands in targetList.
        For Each onlyNameSelected As String In mergeingList
            ' A name already in masterList is reported in targetList and not added again.
            If masterList.Contains(onlyNameSelected) Then

                targetList.Add(onlyNameSelected)

            Else
                ' Names longer than the schema limit are listed in duplicates but are still added
                ' to masterList. With maxLength 10, "M_Link12_2" (10 characters) passes and
                ' "M_Link123_2" is listed.
                If onlyNameSelected.Length > maxLength Then
                    duplicates.Add(onlyNameSelected)
                End If

                masterList.Add(onlyNameSelected)
            End If
        Next

        For Each onlyNameSelected As String In originList
            If masterList.Contains(onlyNameSelected) Then

                targetList.Add(onlyNameSelected)

            Else
                If onlyNameSelected.Length > maxLength Then
                    duplicates.Add(onlyNameSelected)
                End If

                masterList.Add(onlyNameSelected)
            End If
        Next

    End Sub
#End Region


End Class
End Namespace
