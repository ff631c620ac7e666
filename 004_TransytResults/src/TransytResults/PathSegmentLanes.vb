' Holds the lanes of one path segment in a UniqueIdCollection, exposed as PathSegmentLane through
' Lanes and as ILane for ILaneOwner. A default-built instance starts with one defaulted lane,
' while loading from XML or merging replaces the whole collection. WriteText wraps each lane's own
' output in a <Lanes> element. Change events from the collection are re-raised as this object's
' DataChangedEvent.
Imports System.Xml
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports System.IO

Namespace TransytResults
Public Class PathSegmentLanes
  Implements Core.IModelObject, ILaneOwner
  Implements IDisposable

  Public Event DataChangedEvent(ByVal source As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Implements Core.IHierarchyNode.DataChangedEvent

  Private m_parent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment

  Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
    Get
      Return m_parent
    End Get
  End Property

  Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Return Parent
    End Get
  End Property

  Private ReadOnly m_schema As SchemaModel.SchemaElement
  Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Get
      Return m_schema
    End Get
  End Property

  Private WithEvents _Lanes As Core.UniqueIdCollection(Of PathSegmentLane)

  Private ReadOnly Property ILaneOwner_Lane() As Core.ISchemaEnumerable(Of ILane) Implements ILaneOwner.Lane
    Get
      Return _Lanes
    End Get
  End Property

  <Core.CollectionItem(True, True)> _
  Public ReadOnly Property Lanes() As Core.IUniqueIndexed(Of PathSegmentLane)
    Get
      Return _Lanes
    End Get
  End Property

  Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)
    Me.New(parentIn, True)
  End Sub

  Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, ByVal SetDefaults As Boolean)

    Me.m_parent = parentIn
    ' parentIn must not be Nothing, because the schema here is its schema's "Lanes" child.
    Me.m_schema = m_parent.Schema.Children("Lanes")

    _Lanes = New Core.UniqueIdCollection(Of PathSegmentLane)(Me, "Lane")

    ' With defaults on, the collection starts with exactly one lane, itself built with defaults.
    ' With defaults off, it starts empty.
    If SetDefaults Then
      Me._Lanes.Add(New PathSegmentLane(Me, SetDefaults))
    End If

  End Sub

  ''' <summary>
  ''' Builds an empty collection with the source's schema and copies no lanes. Merge fills it
  ''' afterwards through AddChild.
  ''' </summary>
  Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, ByVal itemToClone As PathSegmentLanes)
    Me.m_parent = parentIn
    Me.m_schema = itemToClone.Schema
    _Lanes = New Core.UniqueIdCollection(Of PathSegmentLane)(Me, itemToClone._Lanes.Schema)
  End Sub

  Private m_isDisposed As Boolean

  Public Overloads Sub Dispose() Implements Core.IModelObject.Dispose
    Dispose(True)
    System.GC.SuppressFinalize(Me)
  End Sub

  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return m_isDisposed
    End Get

  End Property

  ''' <summary>
  ''' Each lane is disposed before the collection itself, and then the collection field and the
  ''' parent link are cleared.
  ''' </summary>
  Protected Overridable Overloads Sub Dispose(ByVal isDisposing As Boolean)
    If m_isDisposed = False Then

      If isDisposing Then

        '  Dispose of any 'owned' objects here.
        For Each l In _Lanes
          l.Dispose()
        Next

        _Lanes.Dispose()
        _Lanes = Nothing

        m_parent = Nothing

      End If

    End If

    m_isDisposed = True
  End Sub


  Public Function Merge(ByVal parentOb As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim ob As New PathSegmentLanes(parentOb, Me)
    ob.AddChild(Me)
    Return ob
  End Function

  ''' <summary>
  ''' Replaces the lanes rather than appending to them. The collection is cleared, then each source
  ''' lane is merged, so every entry is a new PathSegmentLane parented to this object.
  ''' </summary>
  Public Sub AddChild(ByVal itemToCloneIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    Dim itemToClone As PathSegmentLanes = itemToCloneIn

    _Lanes.Clear()
    For Each child In itemToClone._Lanes
      _Lanes.Add(child.Merge(Me))
    Next
  End Sub

  ''' <summary>
  ''' Reads from node, replacing the current lanes with one lane per direct Lane child element. Each
  ''' lane is built with defaults off, so only values present in the XML are set. A node with no
  ''' Lane children leaves the collection empty.
  ''' </summary>
  Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml

    _Lanes.Clear()

    For Each childElement As XmlNode In node.SelectNodes("Lane")
      Dim item As New PathSegmentLane(Me, False)
      item.WriteXml(childElement)
      _Lanes.Add(item)
    Next
  End Sub

  Public Sub WriteText(ByVal s As StreamWriter) Implements Core.IModelObject.WriteText

    ' When this schema is not permitted, neither the wrapper nor any lane is written. Each lane
    ' still applies its own permission check inside its WriteText.
    If PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema) Then
      s.WriteLine("<Lanes>")
      For Each child In _Lanes
        child.WriteText(s)
      Next
      s.WriteLine("</Lanes>")
    End If

  End Sub

  Private Sub OnDataChanged(ByVal source As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Lanes.DataChangedEvent
    RaiseEvent DataChangedEvent(source, e)
  End Sub

End Class
End Namespace
