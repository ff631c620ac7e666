' Names a group of graph points and gives it a sort position. Renderers match points to a group by
' object reference, so two groups with the same name stay distinct.
Namespace Graphing
Friend Class GraphGroup
    Implements IComparable(Of GraphGroup)

    Private _name As String
    Private _order As Integer
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Order As Integer
        Get
            Return _order
        End Get
    End Property
    Sub New(GroupNameIn As String)
        MyClass.New(GroupNameIn, 0)
    End Sub

    Sub New(GroupNameIn As String, OrderIn As Integer)
        _name = GroupNameIn
        _order = OrderIn
    End Sub

    ''' <summary>
    ''' Compares by Order only and ignores Name. The one-argument constructor gives Order 0, so such
    ''' groups compare as equal.
    ''' </summary>
    Private Function CompareTo(other As GraphGroup) As Integer Implements System.IComparable(Of GraphGroup).CompareTo
        If Me.Order = other.Order Then Return 0
        If Me.Order > other.Order Then Return 1
        Return -1
    End Function
End Class
End Namespace
