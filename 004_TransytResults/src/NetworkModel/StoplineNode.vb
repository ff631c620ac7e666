' Builds trees that follow stoplines downstream until signal-controlled stoplines are reached.
' BuildPrunedNodes grows one tree per network stopline with BuildNodeTree and drops trees that
' fail the shape and control checks. It then drops any tree whose root sits inside another kept
' tree. The Shared checks recurse over the private child lists, and Dispose releases a tree from
' its root down.
Namespace NetworkModel
Public Class StoplineNode
    Private _stopline As CtmLink

    Public ReadOnly Property stopline() As CtmLink
        Get
            Return _stopline
        End Get
    End Property
    Private _downstreams As List(Of StoplineNode)

    Public ReadOnly Property downstreams() As List(Of StoplineNode)
        Get
            Return _downstreams
        End Get
    End Property
    Public Sub New(stoplineIn As CtmLink, downstreamsIn As List(Of StoplineNode))
        _stopline = stoplineIn
        _downstreams = downstreamsIn
    End Sub

    ''' <summary>
    ''' Disposes children first and then clears this node, so GetDownstreamStopline and the checks
    ''' throw on a disposed node.
    ''' </summary>
    Public Sub Dispose()
        If _downstreams IsNot Nothing Then
            For Each child In _downstreams
                child.Dispose()
            Next
        End If
        _stopline = Nothing
        _downstreams = Nothing
    End Sub
    Public Function GetDownstreamStopline(index As Integer) As CtmLink
        Return _downstreams(index)._stopline
    End Function
    Public Shared Function BuildPrunedNodes(network As SignalizedNetwork) As List(Of StoplineNode)
        Dim list As New List(Of StoplineNode)()
        ' Depth 3 lets a tree reach at most two levels below its root: the root is at 3, children
        ' at 2 and grandchildren at 1. Any stopline requested at depth 0 turns its whole tree into
        ' Nothing, and the Where drops it.
        For Each node As StoplineNode In network.stoplines.Values.Select(Function(stoplineSel) BuildNodeTree(stoplineSel, 3)).Where(Function(candidate) candidate IsNot Nothing)
            list.Add(node)
        Next
        ' Iterates over a copy so that removal is allowed. A candidate that fails several checks
        ' is removed more than once, which does no harm because List.Remove ignores absent items.
        For Each candidate As StoplineNode In New List(Of StoplineNode)(list)
            If Not AllLeavesSignalControlled(candidate) Then
                list.Remove(candidate)
            End If
            If ContainsGiveway(candidate) Then
                list.Remove(candidate)
            End If
            If Not HasAtMostThreeBranches(candidate) Then
                list.Remove(candidate)
            End If
            If Not AllDownstreamsEnabled(candidate) Then
                list.Remove(candidate)
            End If
            ' A lone signal-controlled root is a one-leaf tree and is dropped here.
            If Not (CountLeaves(candidate) = 2 Or CountLeaves(candidate) = 3) Then
                list.Remove(candidate)
            End If
        Next
        ' The outer loop walks a snapshot, so a tree that is already removed still removes trees
        ' rooted inside it. For example, if A contains B's root and B contains C's root, only A is
        ' left.
        For Each outerNode As StoplineNode In New List(Of StoplineNode)(list)
            For Each innerNode As StoplineNode In New List(Of StoplineNode)(list)
                ' Equals is reference equality because the class does not override it.
                ' ContainsNode compares stoplines, so the test asks whether inner's root stopline
                ' appears anywhere in outer's tree.
                If Not outerNode.Equals(innerNode) AndAlso ContainsNode(outerNode, innerNode) Then
                    list.Remove(innerNode)
                End If
            Next
        Next
        Return list
    End Function
    Private Shared Function ContainsNode(root As StoplineNode, target As StoplineNode) As Boolean
        If root.stopline.Equals(target.stopline) Then
            Return True
        End If
        For Each child As StoplineNode In root.downstreams
            If ContainsNode(child, target) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Direct children must be flare components, and every deeper descendant must use model
    ''' Signal (the platoon dispersion model).
    ''' </summary>
    Public Shared Function AllDownstreamsEnabled(node As StoplineNode) As Boolean
        For Each downstreamNode As StoplineNode In node._downstreams

            If Not downstreamNode._stopline._isFlareComponent Then
                Return False
            End If
            If Not AllDownstreamsAtState(downstreamNode) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Checks only the descendants, not the node itself: every stopline below it must have model
    ''' type SideKind.Signal.
    ''' </summary>
    Public Shared Function AllDownstreamsAtState(node As StoplineNode) As Boolean
        For Each child As StoplineNode In node._downstreams
            If child._stopline._modelType <> SideKind.Signal Then
                Return False
            End If
            If Not AllDownstreamsAtState(child) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' False if any stopline feeding a downstream link of this stopline uses model Mixed (cells);
    ''' the tree below this node is not looked at.
    ''' </summary>
    Public Shared Function HasOpenUpstream(node As StoplineNode) As Boolean
        For Each link As Approach In node.stopline.Links
            For Each downstreamSource As LinkSource In link.DownstreamSources
                ' Widens the check from the single downstream approach to every approach on that
                ' downstream stopline, so sources that feed sibling approaches there are checked
                ' too.
                For Each downstreamLink As Approach In downstreamSource._downstreamLink.Stopline.Links
                    For Each upstreamSource As LinkSource In downstreamLink.UpstreamSources
                        If upstreamSource._upstreamLink.Stopline._modelType = SideKind.Mixed Then
                            Return False
                        End If
                    Next
                Next
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' A leaf is a node with no children, and it passes only if its stopline is signal controlled;
    ''' a non-signal stopline with no downstream stoplines fails.
    ''' </summary>
    Private Shared Function AllLeavesSignalControlled(node As StoplineNode) As Boolean
        If node._downstreams.Count = 0 Then
            If Not node._stopline._isSignalControlled Then
                Return False
            End If
            Return True
        Else
            For Each child As StoplineNode In node._downstreams
                If Not AllLeavesSignalControlled(child) Then
                    Return False
                End If
            Next
            Return True
        End If

    End Function

    ''' <summary>
    ''' Counts the nodes that have no children: root A with a leaf child B and a child C, where C
    ''' has child D, gives 2.
    ''' </summary>
    Private Shared Function CountLeaves(node As StoplineNode) As Integer
        If node._downstreams.Count = 0 Then
            Return 1
        End If
        Dim num As Integer = 0
        For Each child As StoplineNode In node._downstreams
            num += CountLeaves(child)
        Next
        Return num
    End Function

    Private Shared Function ContainsGiveway(node As StoplineNode) As Boolean
        If node._stopline._isGiveway Then
            Return True
        End If
        For Each child As StoplineNode In node._downstreams
            If ContainsGiveway(child) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Limits each node, at every level, to at most three children.
    ''' </summary>
    Private Shared Function HasAtMostThreeBranches(node As StoplineNode) As Boolean
        If node._downstreams.Count > 3 Then
            Return False
        End If
        For Each child As StoplineNode In node._downstreams
            If Not HasAtMostThreeBranches(child) Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Shared Function BuildNodeTree(stoplineIn As CtmLink, depth As Integer) As StoplineNode
        If depth <= 0 Then
            Return Nothing
        End If
        ' A signal-controlled stopline ends its branch as a leaf, even when it is the root.
        If stoplineIn._isSignalControlled Then
            Return New StoplineNode(stoplineIn, New List(Of StoplineNode)())
        End If
        Dim list As List(Of StoplineNode) = New List(Of StoplineNode)()
        For Each downstreamStopline As CtmLink In GetDownstreamStoplines(stoplineIn)
            Dim child As StoplineNode = BuildNodeTree(downstreamStopline, depth - 1)
            ' One branch that cannot end within the depth limit discards the whole tree, not just
            ' that branch.
            If child Is Nothing Then
                Return Nothing
            End If
            list.Add(child)
        Next
        Return New StoplineNode(stoplineIn, list)
    End Function

    ''' <summary>
    ''' Collects the distinct stoplines reached through the downstream sources of every approach, in
    ''' first-seen order, so a stopline reached by several sources appears once.
    ''' </summary>
    Private Shared Function GetDownstreamStoplines(stoplineIn As CtmLink) As List(Of CtmLink)
        Dim list As List(Of CtmLink) = New List(Of CtmLink)()
        For Each link As Approach In stoplineIn.Links
            For Each source As LinkSource In link.DownstreamSources
                If Not list.Contains(source._downstreamLink.Stopline) Then
                    list.Add(source._downstreamLink.Stopline)
                End If
            Next
        Next
        Return list
    End Function

End Class
End Namespace
