' Orders outline model objects and splits a list for grouping. Compare checks rank first, which is
' overridable and always 0 in this class. It then compares the parents recursively, and finally
' compares a key taken from the unique ID or the index, using the application's shared string
' comparer. SplitByLookupValue clears and then fills two lists that the caller owns.
Imports Framework.DataModel

Namespace OutlineGrouping
Friend Class OutlineGroupComparer
    Implements IComparer(Of Core.IModelObject)

    Sub SplitByLookupValue(ByVal collection As List(Of Core.IModelObject), _
                               ByVal colGroupColumn As List(Of Core.IModelObject), _
                               ByVal colAll As List(Of Core.IModelObject))
        Dim row As Core.IModelObject
        Dim sort As String = ""
        colGroupColumn.Clear()
        colAll.Clear()
        ' Fewer than two rows are not grouped; they all go to colAll.
        If collection.Count < 2 Then
            colAll.AddRange(collection)
            Exit Sub
        End If

        For Each row In collection
            If row.Schema.VisibleInDataOutline Then
                sort = row.Schema.Lookup
                Exit For
            End If
        Next

        ' Grouped rows share the lookup of the first row that is visible in the outline. When no
        ' row is visible, or that row's lookup is empty, both lists stay empty.
        If sort <> "" Then
            For Each row In collection
                If row.Schema.VisibleInDataOutline AndAlso sort = row.Schema.Lookup Then
                    colGroupColumn.Add(row)
                Else
                    colAll.Add(row)
                End If
            Next
        End If
    End Sub

    Public Overloads Function Compare(x As Core.IModelObject, y As Core.IModelObject) As Integer Implements IComparer(Of Core.IModelObject).Compare

        If x Is Nothing Or y Is Nothing Then Return 0
        If x.Parent Is Nothing Or y.Parent Is Nothing Then Return 0

        Dim s As Integer

        s = CompareRank(x, y)
        If s <> 0 Then Return s

        ' The recursion climbs the parent chain until an object has no parent of its own, which
        ' yields 0, so objects under the same parent fall through to being ordered by their keys.
        s = Compare(x.Parent, y.Parent)
        If s <> 0 Then Return s
        Dim sx As String
        Dim sy As String
        sx = GetSortKey(x)
        sy = GetSortKey(y)
        ' If either object has neither a unique ID nor an index, the two compare as equal.
        If Not sx Is Nothing And Not sy Is Nothing Then
            Return App.Common.AppState.Comparer.Compare(sx, sy)
        End If
        Return 0
    End Function
    Overridable Function GetSortKey(row As Core.IModelObject) As String

        If TypeOf row Is Core.IUniquelyIdentified Then
            Return CType(row, Core.IUniquelyIdentified).UniqueID.Value
        ElseIf TypeOf row Is Framework.DataModel.IHasIndex Then
            Return CStr(CType(row, Framework.DataModel.IHasIndex).Index.Value)
        End If
        Return Nothing
    End Function
    Protected Overridable Function CompareRank(x As Core.IModelObject, y As Core.IModelObject) As Integer
        Return 0
    End Function
End Class
End Namespace
