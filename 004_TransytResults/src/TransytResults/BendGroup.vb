' Models a group of bend points as a two-level tree: BendGroup owns a Core.DataCollection of
' FeederPathSegmentSourceNetconBend items, and each bend owns an Index field and a Position
' vector. Change events bubble upward from each field, through its bend and the collection, to the
' group. Copying goes through Merge, which builds an empty shell with the clone constructor and
' then calls AddChild to fill it, so those two steps must run in that order. WriteXml reloads the
' tree from XML nodes, and WriteText writes it back out as Bends and Bend elements, gated by
' PermittedTrafficChecker.
Namespace TransytResults
  ''' <summary>
  ''' Holds a NetconGroup's bend points as FeederPathSegmentSourceNetconBend items and re-raises any change inside them as its
  ''' own DataChanged event.
  ''' </summary>
  Public Class BendGroup : Implements IDisposable, Core.IModelObject, BendContracts.IBendList, IBendCollection
#Region "Occurences"
    ''' <summary>
    ''' Set once at construction, either from the parent's schema or shared with the group being
    ''' cloned, and never changed afterwards.
    ''' </summary>
    Private ReadOnly _Schema As SchemaModel.SchemaElement
#End Region 'Occurences
#Region "Constructors"

    Public Sub New(ByVal parentIn As NetconGroup)
      Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing, since the schema is read through Parent before anything else.
    ''' With SetDefaults True the group starts with two bends, each built with defaults so that its
    ''' Index and Position are initialized. With False it starts empty, which is what WriteXml
    ''' relies on.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconGroup, ByVal SetDefaults As Boolean)
      parentM = parentIn
      _Schema = Parent.Schema.Children("Bends")
      Me._Bends = New Core.DataCollection(Of FeederPathSegmentSourceNetconBend)(Me, "Bend")
      If SetDefaults Then
        'Bends
        With Me._Bends
          .Add(New FeederPathSegmentSourceNetconBend(Me, SetDefaults))
          .Add(New FeederPathSegmentSourceNetconBend(Me, SetDefaults))
        End With
      End If
    End Sub
    ''' <summary>
    ''' Shares the source's schemas but leaves the collection empty; Merge fills it afterwards
    ''' through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconGroup, ByVal itemToClone As BendGroup)
      parentM = parentIn
      _Schema = itemToClone.Schema
      Me._Bends = New Core.DataCollection(Of FeederPathSegmentSourceNetconBend)(Me, itemToClone._Bends.Schema)
    End Sub
#End Region 'Constructors
#Region "Ancestors"
    Private parentM As NetconGroup

    Public ReadOnly Property Parent() As NetconGroup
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
    ''' Runs because _Bends is declared WithEvents. The source argument is passed through unchanged,
    ''' so listeners see the field that changed rather than this group.
    ''' </summary>
    Private Sub _broadcastEvent(ByVal source As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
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

    'Bends
    Private WithEvents _Bends As Core.DataCollection(Of FeederPathSegmentSourceNetconBend)
#End Region 'Immediate Children
#Region "Collections"

    ''' <summary>
    ''' Both interface views hand out the same collection object as Bends, so an edit made through
    ''' any of them changes one shared list.
    ''' </summary>
    Private ReadOnly Property IBendList_Bend() As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
      Get
        Return _Bends
      End Get
    End Property

    Private ReadOnly Property IBendCollection_Bend() As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
      Get
        Return _Bends
      End Get
    End Property

    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Bends() As Core.ISortableList(Of FeederPathSegmentSourceNetconBend)
      Get
        Return _Bends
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
    ''' Disposes every bend before clearing the list. Assigning Nothing to the WithEvents field also
    ''' detaches _broadcastEvent, so a disposed group raises no further changes and Bends returns
    ''' Nothing. A second call does nothing except set the flag again.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not disposedValue Then
        If disposing Then
          For Each item As FeederPathSegmentSourceNetconBend In _Bends
            item.Dispose()
          Next
          _Bends.Clear()
          _Bends = Nothing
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
    ''' newParent must be a NetconGroup, or DirectCast throws. The result gets new FeederPathSegmentSourceNetconBend items owned
    ''' by the result, not shared ones.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
      Dim parentGroup As NetconGroup = DirectCast(newParent, NetconGroup)
      Dim result As New BendGroup(parentGroup, Me)
      result.AddChild(Me)
      Return result
    End Function

    ''' <summary>
    ''' Replaces rather than appends: existing bends are removed first, then each source bend is
    ''' copied through its own Merge with this group as the parent. Example: a source holding bends
    ''' indexed 1 and 2 leaves this group with two new bends holding 1 and 2, whatever it held
    ''' before.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
      Dim sourceGroup As BendGroup = DirectCast(source, BendGroup)
      _Bends.Clear()
      For Each item As FeederPathSegmentSourceNetconBend In sourceGroup._Bends
        _Bends.Add(DirectCast(item.Merge(Me), FeederPathSegmentSourceNetconBend))
      Next
    End Sub
#End Region 'IClonable Support
#Region "Tree XML Support"

    ''' <summary>
    ''' Reads rather than writes: it clears the list, then builds one bend per child Bend element,
    ''' in document order. Bends are made without defaults, so a field missing from the XML keeps
    ''' its uninitialized value. A node with no Bend children leaves the group empty.
    ''' </summary>
    Public Sub WriteXml(ByVal node As Xml.XmlNode) Implements Core.IModelObject.WriteXml
      _Bends.Clear()
      For Each childNode As Xml.XmlNode In node.SelectNodes("Bend")
        Dim item As New FeederPathSegmentSourceNetconBend(Me, False)
        item.WriteXml(childNode)
        _Bends.Add(item)
      Next
    End Sub

    ''' <summary>
    ''' When the schema check fails, nothing is written, not even the Bends tags.
    ''' </summary>
    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
      If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
        writer.WriteLine("<Bends>")
        For Each item As FeederPathSegmentSourceNetconBend In _Bends
          item.WriteText(writer)
        Next
        writer.WriteLine("</Bends>")
      End If
    End Sub
#End Region 'Tree XML Support
  End Class 'BendGroup

  Public Class FeederPathSegmentSourceNetconBend : Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, BendContracts.IIndexedBend, TRANSYTDataModel.TRANSYTData.IBend
#Region "Occurences"
    Private ReadOnly _Schema As SchemaModel.SchemaElement
#End Region 'Occurences
#Region "Constructors"
    Public Sub New(ByVal parentIn As BendGroup)
      Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing, since the schema comes from Parent.Schema.
    ''' </summary>
    Public Sub New(ByVal parentIn As BendGroup, ByVal SetDefaults As Boolean)
      MyBase.New()
      parentM = parentIn
      _Schema = Parent.Schema.Children("Bend")
      Me._AttIndex = New DataTypes.ResultIntField(Me, "Index")
      Me._Position = New Framework.DataModel.Types.MetaVector(Me, "Position")
      If SetDefaults Then
        'Index
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(DirectCast(Me._AttIndex, Core.IHierarchyNode))
        'Position
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(DirectCast(Me._Position, Core.IHierarchyNode))
      End If
    End Sub
    ''' <summary>
    ''' Creates fresh Index and Position fields that use the source's schemas but carry no values;
    ''' Merge copies the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As BendGroup, ByVal itemToClone As FeederPathSegmentSourceNetconBend)
      MyBase.New()
      parentM = parentIn
      _Schema = itemToClone.Schema
      Me._AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
      Me._Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
    End Sub
#End Region 'Constructors
#Region "Properties"
    ''' <summary>
    ''' Starts False; nothing in this class sets it.
    ''' </summary>
    Public Property IsInCollection() As Boolean = False Implements Core.IMembershipItem.IsInCollection
#End Region 'Properties
#Region "Ancestors"
    Private parentM As BendGroup

    Public ReadOnly Property Parent() As BendGroup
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
    ''' Forwards changes from either field and keeps the original source, so listeners can tell an
    ''' Index change from a Position change.
    ''' </summary>
    Private Sub _broadcastEvent(ByVal source As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
      RaiseEvent DataChangedEvent(source, e)
    End Sub
#End Region 'Descendants
#Region "Properties"

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
      Get
        Return _Schema
      End Get
    End Property
#End Region 'Properties
#Region "Immediate Children"
    Private WithEvents _AttIndex As DataTypes.ResultIntField
    Private WithEvents _Position As Framework.DataModel.Types.MetaVector

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
      Get
        Return _AttIndex
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
      Get
        Return _Position
      End Get
    End Property
#End Region 'Immediate Children
#Region "IDisposable Support"
    Private disposedValue As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
      Get
        Return disposedValue
      End Get
    End Property

    ''' <summary>
    ''' Also clears parentM, so Parent returns Nothing after disposal.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not disposedValue Then
        If disposing Then
          _AttIndex.Dispose()
          _AttIndex = Nothing
          _Position.Dispose()
          _Position = Nothing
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
    ''' newParent must be a BendGroup, or DirectCast throws. The copy gets its own fields rather
    ''' than sharing the source's.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
      Dim parentGroup As BendGroup = DirectCast(newParent, BendGroup)
      Dim result As New FeederPathSegmentSourceNetconBend(parentGroup, Me)
      result.AddChild(Me)
      Return result
    End Function

    ''' <summary>
    ''' Copies values into this bend's existing fields. The source must be a FeederPathSegmentSourceNetconBend, or DirectCast
    ''' throws.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
      Dim sourceBend As FeederPathSegmentSourceNetconBend = DirectCast(source, FeederPathSegmentSourceNetconBend)
      _AttIndex.CopyFrom(sourceBend._AttIndex)
      _Position.CopyFrom(sourceBend._Position)
    End Sub
#End Region 'IClonable Support
#Region "Tree XML Support"

    ''' <summary>
    ''' Loads from an element such as a Bend with Index attribute 3 and a Position child. The Index
    ''' attribute and the Position element are each read only when present, so an absent part leaves
    ''' the current field value alone.
    ''' </summary>
    Public Sub WriteXml(ByVal node As Xml.XmlNode) Implements Core.IModelObject.WriteXml
      Dim indexNode As Xml.XmlNode = node.SelectSingleNode("@Index")
      If indexNode IsNot Nothing Then
        _AttIndex.LoadFromXml(indexNode)
      End If
      Dim positionNode As Xml.XmlNode = node.SelectSingleNode("Position")
      If positionNode IsNot Nothing Then
        _Position.LoadFromXml(positionNode)
      End If
    End Sub

    ''' <summary>
    ''' Writes the Index attribute, then the Position element. An empty SaveToXml result becomes a
    ''' self-closing Position tag, and the closing Bend tag follows on the same line as Position.
    ''' </summary>
    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
      If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
        writer.Write("<Bend")
        'Index
        writer.Write(" Index=""")
        writer.Write(_AttIndex.ToXmlValue())
        writer.Write("""")
        writer.WriteLine(">")
        'Position
        Dim data As String = _Position.SaveToXml()
        If data = "" Then
          writer.Write("<Position/>")
        Else
          writer.Write("<Position>" & data & "</Position>")
        End If
        writer.WriteLine("</Bend>")
      End If
    End Sub
#End Region 'Tree XML Support
  End Class 'FeederPathSegmentSourceNetconBend
End Namespace
