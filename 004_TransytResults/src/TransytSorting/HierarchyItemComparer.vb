' Ranks outline items in stages, returning at the first stage that separates them. The stages are,
' in order: time segment; a per-kind comparer from global settings for Link, ControllerStream and
' Source; the enclosing analysis set; and the enclosing demand set. Analysis and demand sets are
' ordered by ID or by name according to one global sorting setting. GetSortKey supplies the
' grouping key from the first interface an item implements.
Namespace TransytSorting
    Class HierarchyItemComparer : Inherits OutlineGrouping.OutlineGroupComparer
        Protected Overrides Function CompareRank(ByVal o1 As Core.IModelObject, ByVal o2 As Core.IModelObject) As Integer
            ' Compare index 
            Dim xIndex As DataTypes.IntValueField
            Dim yIndex As DataTypes.IntValueField
            Dim value As Integer
            xIndex = Utilities.DataModelUtilities.UtilDataModelId.FindTimesegment(o1)
            yIndex = Utilities.DataModelUtilities.UtilDataModelId.FindTimesegment(o2)
            If xIndex IsNot Nothing And yIndex IsNot Nothing Then
                ' Subtracts one segment from the other, so segments 3 and 1 give 2 and o1 sorts
                ' after o2. This step applies only when both items have a time segment.
                value = xIndex.Value - yIndex.Value
                If value <> 0 Then
                    Return value
                End If
            End If

            ' The choice rests on o1's schema name alone. For these three kinds, the delegated
            ' result is returned even when it is 0, so the analysis-set and demand-set stages
            ' never run for them.
            Select Case o1.Schema.Name
                Case "Link"
                    Return AppGlobals.GlobalSettings.ModelDefaultsOne.Compare(o1, o2)
                Case "ControllerStream"
                    Return AppGlobals.GlobalSettings.ModelDefaultsTwo.Compare(o1, o2)
                Case "Source"
                    Return AppGlobals.GlobalSettings.ModelDefaultsThree.Compare(o1, o2)
            End Select
            ' Compare AnalysisSet
            Dim analysisSet1 As TRANSYTDataModel.TRANSYTData.AnalysisSet
            Dim analysisSet2 As TRANSYTDataModel.TRANSYTData.AnalysisSet
            analysisSet1 = GetAnalysisSet(o1)
            analysisSet2 = GetAnalysisSet(o2)
            If analysisSet1 IsNot Nothing And analysisSet2 IsNot Nothing Then
                ' The single ModelRecord setting drives both the analysis-set and demand-set
                ' stages: ById compares UniqueIDs, and any other value compares names.
                value = If(AppGlobals.GlobalSettings.ModelRecord.Value = TransytResults.DemandSetSortingSetting.DemandSetSorting.ById, _
                           App.Common.AppState.Comparer.Compare(analysisSet1.UniqueID.Value, analysisSet2.UniqueID.Value), _
                           App.Common.AppState.Comparer.Compare(analysisSet1.Name.Value, analysisSet2.Name.Value))
                If value <> 0 Then
                    Return value
                End If
            End If
            ' Compare DemandSet
            Dim demandSet1 As TRANSYTDataModel.TRANSYTData.DemandSet
            Dim demandSet2 As TRANSYTDataModel.TRANSYTData.DemandSet
            demandSet1 = GetDemandSet(o1)
            demandSet2 = GetDemandSet(o2)
            If demandSet1 IsNot Nothing And demandSet2 IsNot Nothing Then
                value = If(AppGlobals.GlobalSettings.ModelRecord.Value = TransytResults.DemandSetSortingSetting.DemandSetSorting.ById, _
                           App.Common.AppState.Comparer.Compare(demandSet1.UniqueID.Value, demandSet2.UniqueID.Value), _
                           App.Common.AppState.Comparer.Compare(demandSet1.Name.Value, demandSet2.Name.Value))
                If value <> 0 Then
                    Return value
                End If
            End If
            ' Items with no differing segment, and with no shared set on both sides, rank as
            ' equal.
            Return 0
        End Function
        Private Function GetAnalysisSet(ByVal item As Core.IModelObject) As TRANSYTDataModel.TRANSYTData.AnalysisSet
            Return Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.AnalysisSet)(item)
        End Function
        Private Function GetDemandSet(ByVal item As Core.IModelObject) As TRANSYTDataModel.TRANSYTData.DemandSet
            Return Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.DemandSet)(item)
        End Function
        ''' <summary>
        ''' Checks the interfaces in a fixed order: index, unique ID, time segment, name. The first
        ''' one matched supplies the key even if its value is empty. Nothing is returned when none
        ''' of them applies.
        ''' </summary>
        Public Overrides Function GetSortKey(ByVal item As Core.IModelObject) As String
            If TypeOf item Is Framework.DataModel.IHasIndex Then
                Return CType(item, Framework.DataModel.IHasIndex).Index.Value
            End If
            If TypeOf item Is Core.IUniquelyIdentified Then
                Return CType(item, Core.IUniquelyIdentified).UniqueID.Value
            End If
            If TypeOf item Is Core.ITimeSegmentItem Then
                Return CType(item, Core.ITimeSegmentItem).AttTimesegment.Value
            End If
            If TypeOf item Is Core.INamedItem Then
                Return CType(item, Core.INamedItem).Name.Value
            End If
            Return Nothing
        End Function
    End Class
End Namespace
