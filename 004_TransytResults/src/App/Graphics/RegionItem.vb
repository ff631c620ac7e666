' Pairs a value of generic type with a Region and a tooltip string, and the Pair and Triple
' subclasses add a second and third value by chaining to the base constructors. Every field is set
' only in a constructor and exposed through a read-only property.
Namespace App.Graphics
Friend Class RegionItem(Of T)
  Public ReadOnly Property ItemA() As T
    Get
      Return Me._itemA
    End Get
  End Property

  Public ReadOnly Property Region() As Region
    Get
      Return Me._region
    End Get
  End Property

  Private _itemA As T

  Private _region As Region

  Private _tooltip As String

  Public ReadOnly Property Tooltip() As String
    Get
      Return Me._tooltip
    End Get
  End Property

  Public Sub New(ByVal itemAIn As T, ByVal region As Region)
    Me._itemA = itemAIn
    Me._region = region
    ' Without a tooltip argument the text is " - " rather than Nothing, so items built this way
    ' report a non-empty tooltip.
    Me._tooltip = " - "
  End Sub

  Public Sub New(ByVal itemAIn As T, ByVal region As Region, ByVal tooltip As String)
    Me._itemA = itemAIn
    Me._region = region
    Me._tooltip = tooltip
  End Sub

End Class

Friend Class RegionItemPair(Of T, U)
  Inherits RegionItem(Of T)
  Public ReadOnly Property ItemB() As U
    Get
      Return Me._itemB
    End Get
  End Property

  Private _itemB As U

  Public Sub New(ByVal itemAIn As T, ByVal itemBIn As U, ByVal region As Region)
    ' Chains to the base constructor that takes no tooltip, so the tooltip becomes " - ".
    MyBase.New(itemAIn, region)
    Me._itemB = itemBIn
  End Sub

  Public Sub New(ByVal itemAIn As T, ByVal itemBIn As U, ByVal region As Region, ByVal tooltip As String)
    MyBase.New(itemAIn, region, tooltip)
    Me._itemB = itemBIn
  End Sub

End Class


Friend Class RegionItemTriple(Of T, U, V)
  Inherits RegionItemPair(Of T, U)

#Region " Properties "
  Public ReadOnly Property ItemC() As V
    Get
      Return Me._itemC
    End Get
  End Property

  Private _itemC As V
#End Region

#Region " Lifetime "
  Public Sub New(ByVal itemAIn As T, ByVal itemBIn As U, ByVal itemCIn As V, ByVal region As Region)
    ' As in RegionItemPair, leaving out the tooltip passes down to the base constructor that
    ' stores " - ".
    MyBase.New(itemAIn, itemBIn, region)
    Me._itemC = itemCIn
  End Sub

  Public Sub New(ByVal itemAIn As T, ByVal itemBIn As U, ByVal itemCIn As V, ByVal region As Region, ByVal tooltip As String)
    MyBase.New(itemAIn, itemBIn, region, tooltip)
    Me._itemC = itemCIn
  End Sub
#End Region
End Class
End Namespace
