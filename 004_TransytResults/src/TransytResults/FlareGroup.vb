' Keeps a FeederPathSegment's flares in a Core.DataCollection, passes their change events up to
' the group, and copies, loads and writes them. Copying builds an empty shell with the clone
' constructor and then calls AddChild. WriteXml reloads the list from Flare child elements, and
' WriteText emits a Flares element gated by PermittedTrafficChecker.
Namespace TransytResults
  ''' <summary>
  ''' Holds a FeederPathSegment's lane flares as FeederPathSegmentFlare items and re-raises changes inside them as its own
  ''' DataChanged event.
  ''' </summary>
  Public Class FlareGroup : Implements IDisposable, Core.IModelObject, IFlareList
#Region "Occurences"
    Private ReadOnly _Schema As SchemaModel.SchemaElement
#End Region 'Occurences
#Region "Constructors"

    Public Sub New(ByVal parentIn As FeederPathSegment)
      Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing. SetDefaults has no effect here: a new group always starts with
    ''' no flares.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegment, ByVal SetDefaults As Boolean)
      parentM = parentIn
      _Schema = Parent.Schema.Children("Flares")
      Me._Flares = New Core.DataCollection(Of FeederPathSegmentFlare)(Me, "Flare")
    End Sub
    ''' <summary>
    ''' Copies only the schemas; the list stays empty until Merge calls AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegment, ByVal itemToClone As FlareGroup)
      parentM = parentIn
      _Schema = itemToClone.Schema
      Me._Flares = New Core.DataCollection(Of FeederPathSegmentFlare)(Me, itemToClone._Flares.Schema)
    End Sub
#End Region 'Constructors
#Region "Ancestors"
    Private parentM As FeederPathSegment

    Public ReadOnly Property Parent() As FeederPathSegment
      Get
        Return parentM
      End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
      Get
        Return parentM
      End Get
    End Property
#End Region 'Ancestors
#Region "Delegates"

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region 'Delegates
#Region "Descendants"

    ''' <summary>
    ''' Wired through the WithEvents field, so it stops firing once Dispose sets _Flares to Nothing.
    ''' </summary>
    Private Sub _broadcastEvent(ByVal source As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Flares.DataChangedEvent
      RaiseEvent DataChangedEvent(source, e)
    End Sub
#End Region 'Descendants
#Region "Properties"

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
      Get
        Return _Schema
      End Get
    End Property
#End Region 'Properties
#Region "Immediate Children"

    'Flares
    Private WithEvents _Flares As Core.DataCollection(Of FeederPathSegmentFlare)
#End Region 'Immediate Children
#Region "Collections"

    ''' <summary>
    ''' Returns the same collection object as Flares, so both views share one list.
    ''' </summary>
    Private ReadOnly Property IFlareList_Flare() As Core.ISchemaEnumerable(Of IFlare) Implements IFlareList.Flare
      Get
        Return _Flares
      End Get
    End Property

    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Flares() As Core.ISortableList(Of FeederPathSegmentFlare)
      Get
        Return _Flares
      End Get
    End Property
#End Region 'Collections
#Region "IDisposable Support"
    Private disposedValue As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
      Get
        Return disposedValue
      End Get
    End Property

    ''' <summary>
    ''' Disposes each flare before clearing the list and dropping the parent; repeat calls skip this
    ''' work.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not disposedValue Then
        If disposing Then
          For Each item As FeederPathSegmentFlare In _Flares
            item.Dispose()
          Next
          _Flares.Clear()
          _Flares = Nothing
          parentM = Nothing
        End If
      End If
      disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region 'IDisposable Support
#Region "IClonable Support"

    ''' <summary>
    ''' newParent must be a FeederPathSegment, or DirectCast throws.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
      Dim parentLink As FeederPathSegment = DirectCast(newParent, FeederPathSegment)
      Dim result As New FlareGroup(parentLink, Me)
      result.AddChild(Me)
      Return result
    End Function

    ''' <summary>
    ''' Clears this group first, then adds a copy of each source flare made by that flare's Merge
    ''' with this group as the parent. The result holds exactly the source's flares, in the source's
    ''' enumeration order.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
      Dim sourceGroup As FlareGroup = DirectCast(source, FlareGroup)
      _Flares.Clear()
      For Each item As FeederPathSegmentFlare In sourceGroup._Flares
        _Flares.Add(DirectCast(item.Merge(Me), FeederPathSegmentFlare))
      Next
    End Sub
#End Region 'IClonable Support
#Region "Tree XML Support"

    ''' <summary>
    ''' Reads from XML despite its name: it replaces the list with one flare per Flare child
    ''' element, each built without defaults. A node with no such children leaves the group empty.
    ''' </summary>
    Public Sub WriteXml(ByVal node As Xml.XmlNode) Implements Core.IModelObject.WriteXml
      _Flares.Clear()
      For Each childNode As Xml.XmlNode In node.SelectNodes("Flare")
        Dim item As New FeederPathSegmentFlare(Me, False)
        item.WriteXml(childNode)
        _Flares.Add(item)
      Next
    End Sub

    ''' <summary>
    ''' A failed schema check writes nothing, not even empty Flares tags.
    ''' </summary>
    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
      If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
        writer.WriteLine("<Flares>")
        For Each item As FeederPathSegmentFlare In _Flares
          item.WriteText(writer)
        Next
        writer.WriteLine("</Flares>")
      End If
    End Sub
#End Region 'Tree XML Support
  End Class 'FlareGroup
End Namespace
