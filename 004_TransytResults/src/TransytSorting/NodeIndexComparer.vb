' Orders model objects by the integer @Index attribute of their nearest "Source" node, which may
' be the object itself. In ByParentLink mode the objects' parents are compared first through the
' universal comparer, and the index only breaks ties.
Namespace TransytSorting
    Class NodeIndexComparer : Implements IComparer(Of Core.IModelObject)
        Public Enum NodeSortMode
            [Default] = 0
            ByParentLink = 1
        End Enum
        Private _sortMode As NodeSortMode = NodeSortMode.[Default]
        ''' <summary>
        ''' Walks up the Parent chain, checking the item itself first. It returns Nothing once it
        ''' passes the root without finding a "Source" schema.
        ''' </summary>
        Public Function FindSourceNode(ByVal item As Core.IModelObject) As Core.IModelObject
            If item Is Nothing Then
                Return Nothing
            ElseIf item.Schema.Name = "Source" Then
                Return item
            Else
                Return FindSourceNode(item.Parent)
            End If
        End Function
        Public Property SortMode() As NodeSortMode
            Get
                Return _sortMode
            End Get
            Set(ByVal value As NodeSortMode)
                _sortMode = value
            End Set
        End Property
        Public Function Compare(ByVal x As Core.IModelObject, ByVal y As Core.IModelObject) As Integer Implements IComparer(Of Core.IModelObject).Compare
            'Get items
            Dim EntryExit1 As Core.IModelObject = FindSourceNode(x)
            Dim EntryExit2 As Core.IModelObject = FindSourceNode(y)
            ' Or evaluates both checks, and an ArgumentException is thrown when either item has no
            ' Source node above it.
            If EntryExit1 Is Nothing Or EntryExit2 Is Nothing Then
                Throw New ArgumentException("Not a Node!")
            End If
            Dim index1 As Integer
            Dim index2 As Integer
            ' Both indexes are read before the mode is checked, so an item whose Source node lacks
            ' @Index fails even when the parent comparison would have decided the order.
            index1 = CType(Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(EntryExit1, "@Index"), DataTypes.IntValueField).Value
            index2 = CType(Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(EntryExit2, "@Index"), DataTypes.IntValueField).Value
            If _sortMode = NodeSortMode.ByParentLink Then
                Dim parentCompareResult As Integer
                parentCompareResult = App.Common.AppHost.ElvitroApplication.ComparerUniversal.Compare(x.Parent, y.Parent)
                If parentCompareResult <> 0 Then
                    Return parentCompareResult
                End If
            End If

            ' Equal indexes return 0 without calling the shared comparer.
            If index1 = index2 Then
                Return 0
            End If
            Return App.Common.AppState.Comparer.Compare(index1, index2)
        End Function
    End Class
End Namespace
