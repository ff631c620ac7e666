' Models the drawn geometry of a pedestrian crossing connector as a tree of three classes.
' PedestrianNetcon holds a UFS value, a start and end Bezier position and projection, and one
' CrossingConnectorNetconBends. That collection object holds a DataCollection of
' CrossingConnectorNetconBend, and each bend has an index and a position. Each node finds its
' schema among its parent's schema children, so a parent must exist before its children are built.
' WriteXml loads values from an XmlNode tree, WriteText writes the same element layout to a
' StreamWriter, and Merge copies a node under a new parent by building the structure first and
' then copying values through AddChild.
Imports System.IO
Imports System.Xml

Namespace TransytResults

#Region "Pedestrian Crossing Connector"
  ''' <summary>
  ''' Root of the connector geometry tree. It exposes its fields both directly and through
  ''' ILinkGeometry, and it passes change events from every field and from the bend list on to its
  ''' own listeners.
  ''' </summary>
  Public Class PedestrianNetcon
    Implements System.IDisposable, Core.IModelObject, ILinkGeometry

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector
      Get
        Return m_Parent
      End Get
    End Property
    ''' <summary>
    ''' Explicit IHierarchyNode member that returns the same parent as Parent, typed as IModelObject
    ''' for generic tree walking.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
      Get
        Return m_Parent
      End Get
    End Property
#Region "Private Members"

    Private m_Parent As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
#End Region
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
      Get
        Return m_Schema
      End Get
    End Property


    ''' <summary>
    ''' Declared WithEvents so the Handles clause on Child_DataChanged can attach to it. Setting it
    ''' to Nothing in Dispose also detaches that handler.
    ''' </summary>
    Private WithEvents _Bends As CrossingConnectorNetconBends

    ''' <summary>
    ''' ILinkGeometry sees the bend list as an IBendCollection, and it is the same instance that
    ''' Bends returns.
    ''' </summary>
    Private ReadOnly Property ILinkGeometry_Bends() As IBendCollection Implements ILinkGeometry.Bends
      Get
        Return _Bends
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Bends() As CrossingConnectorNetconBends
      Get
        Return _Bends
      End Get
    End Property

    Private WithEvents _UFS As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UFS() As DataTypes.DoubleField Implements ILinkGeometry.UFS
      Get
        Return _UFS
      End Get
    End Property

    Private WithEvents _BezierStrPos As Framework.DataModel.Types.MetaVector

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BezierStrPos() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrPos
      Get
        Return _BezierStrPos
      End Get
    End Property

    Private WithEvents _BezierStrProjection As Framework.DataModel.Types.MetaVector

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BezierStrProjection() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrProjection
      Get
        Return _BezierStrProjection
      End Get
    End Property

    Private WithEvents _BezierEndPos As Framework.DataModel.Types.MetaVector

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BezierEndPos() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndPos
      Get
        Return _BezierEndPos
      End Get
    End Property

    Private WithEvents _BezierEndProjection As Framework.DataModel.Types.MetaVector

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BezierEndProjection() As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndProjection
      Get
        Return _BezierEndProjection
      End Get
    End Property

    ''' <summary>
    ''' Passes SetDefaults True, so a connector built this way starts with initialised fields and
    ''' the two default bends added by CrossingConnectorNetconBends.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' SetDefaults False builds the fields without initial values, leaving them to be filled later
    ''' by loading or copying.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector, ByVal SetDefaults As Boolean)
      m_Parent = parentIn
      ' The parent must not be Nothing and its schema must have a "Netcon" child. This must run
      ' before the bends are created, because CrossingConnectorNetconBends reads its schema from this object's
      ' Schema.
      m_Schema = m_Parent.Schema.Children("Netcon")
      _Bends = New CrossingConnectorNetconBends(Me, SetDefaults)
      ' Fields are bound here by schema child name, whereas the cloning constructor passes each
      ' source field's schema object.
      _UFS = New DataTypes.DoubleField(Me, "UFS")
      _BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, "BezierStrPos")
      _BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierStrProjection")
      _BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, "BezierEndPos")
      _BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierEndProjection")
      ' Defaults for the bends are not applied here. They follow from the SetDefaults flag passed
      ' to CrossingConnectorNetconBends above.
      If SetDefaults = True Then
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UFS)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierStrPos)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierStrProjection)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierEndPos)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierEndProjection)
      End If
    End Sub

    ''' <summary>
    ''' Cloning constructor that copies only structure: the schemas of the source and its fields. No
    ''' values are copied and the bend list starts empty. Merge relies on a later AddChild call to
    ''' fill both.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector, ByVal itemToClone As PedestrianNetcon)
      m_Parent = parentIn
      ' Takes the schema from the source object rather than looking it up under parentIn.Schema,
      ' so this path needs no "Netcon" child on the new parent.
      m_Schema = itemToClone.Schema
      _Bends = New CrossingConnectorNetconBends(Me, itemToClone._Bends)
      _UFS = New DataTypes.DoubleField(Me, itemToClone._UFS.Schema)
      _BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrPos.Schema)
      _BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrProjection.Schema)
      _BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndPos.Schema)
      _BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndProjection.Schema)
    End Sub

    Private m_bDisposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
      Get
        Return m_bDisposedValue
      End Get
    End Property
    ''' <summary>
    ''' Disposes each child field and the bend list, then drops the references so the WithEvents
    ''' handlers detach. The flag is set even when disposing is False, and it turns any later call
    ''' into a no-op.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not m_bDisposedValue Then
        If disposing Then
          _Bends.Dispose()
          _Bends = Nothing
          _UFS.Dispose()
          _UFS = Nothing
          _BezierStrPos.Dispose()
          _BezierStrPos = Nothing
          _BezierStrProjection.Dispose()
          _BezierStrProjection = Nothing
          _BezierEndPos.Dispose()
          _BezierEndPos = Nothing
          _BezierEndProjection.Dispose()
          _BezierEndProjection = Nothing
          m_Parent = Nothing
        End If
      End If
      m_bDisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Builds an empty copy under ParentIn, then pulls this object's values and bends into it. For
    ''' example, a source with three bends gives a clone holding three new bend objects parented to
    ''' the clone's bend list. ParentIn must be a PedestrianCrossingConnector or the cast throws.
    ''' </summary>
    Public Function Merge(ByVal ParentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
      Dim aClone As New PedestrianNetcon(CType(ParentIn, TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector), Me)
      aClone.AddChild(Me)
      Return aClone
    End Function

    ''' <summary>
    ''' Copies every value from another PedestrianNetcon into this one. The bend list is rebuilt,
    ''' not appended to, because CrossingConnectorNetconBends.AddChild clears it first. Any other
    ''' node type makes the cast throw.
    ''' </summary>
    Public Sub AddChild(ByVal interfaceIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
      Dim NewNcn As PedestrianNetcon = CType(interfaceIn, PedestrianNetcon)
      _Bends.AddChild(NewNcn._Bends)
      _UFS.CopyFrom(NewNcn._UFS)
      _BezierStrPos.CopyFrom(NewNcn._BezierStrPos)
      _BezierStrProjection.CopyFrom(NewNcn._BezierStrProjection)
      _BezierEndPos.CopyFrom(NewNcn._BezierEndPos)
      _BezierEndProjection.CopyFrom(NewNcn._BezierEndProjection)
    End Sub

    ''' <summary>
    ''' Despite its name, this reads: it loads values from the child elements of xmlNode that share
    ''' the field names. An element that is missing leaves the current value untouched.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) _
    Implements Core.IModelObject.WriteXml
      Dim n As XmlNode

      n = xmlNode.SelectSingleNode("Bends")
      ' When there is no Bends element, the existing bends stay in place, for example the two
      ' defaults from construction.
      If n IsNot Nothing Then _Bends.WriteXml(n)

      n = xmlNode.SelectSingleNode("UFS")
      If n IsNot Nothing Then _UFS.LoadFromXml(n)

      n = xmlNode.SelectSingleNode("BezierStrPos")
      If n IsNot Nothing Then _BezierStrPos.LoadFromXml(n)

      n = xmlNode.SelectSingleNode("BezierStrProjection")
      If n IsNot Nothing Then _BezierStrProjection.LoadFromXml(n)

      n = xmlNode.SelectSingleNode("BezierEndPos")
      If n IsNot Nothing Then _BezierEndPos.LoadFromXml(n)

      n = xmlNode.SelectSingleNode("BezierEndProjection")
      If n IsNot Nothing Then _BezierEndProjection.LoadFromXml(n)

    End Sub

    ''' <summary>
    ''' Writes the connector as a Netcon element whose layout matches what WriteXml reads. When the
    ''' permission check fails, nothing at all is written, including the bends.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) _
    Implements Core.IModelObject.WriteText
      If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) = True Then
        ' Only the opening and closing tags end with a line break. The field elements are written
        ' one after another on a single line.
        streamWriter.WriteLine("<Netcon>")
        _Bends.WriteText(streamWriter)

        Dim value As String

        ' UFS is turned into text with ToXmlValue, while the vector fields below use SaveToXml.
        value = _UFS.ToXmlValue()
        ' An empty value produces a self-closing element instead of an open and close pair with
        ' nothing between them.
        If value = "" Then
          streamWriter.Write("<UFS/>")
        Else
          streamWriter.Write("<UFS>" & value & "</UFS>")
        End If

        value = _BezierStrPos.SaveToXml()
        If value = "" Then
          streamWriter.Write("<BezierStrPos/>")
        Else
          streamWriter.Write("<BezierStrPos>" & value & "</BezierStrPos>")
        End If

        value = _BezierStrProjection.SaveToXml()
        If value = "" Then
          streamWriter.Write("<BezierStrProjection/>")
        Else
          streamWriter.Write("<BezierStrProjection>" & value & "</BezierStrProjection>")
        End If

        value = _BezierEndPos.SaveToXml()
        If value = "" Then
          streamWriter.Write("<BezierEndPos/>")
        Else
          streamWriter.Write("<BezierEndPos>" & value & "</BezierEndPos>")
        End If

        value = _BezierEndProjection.SaveToXml()
        If value = "" Then
          streamWriter.Write("<BezierEndProjection/>")
        Else
          streamWriter.Write("<BezierEndProjection>" & value & "</BezierEndProjection>")
        End If
        streamWriter.WriteLine("</Netcon>")
      End If
    End Sub


    ''' <summary>
    ''' One handler serves all six children. It passes the original sender on unchanged, so
    ''' listeners see the field that changed rather than this connector.
    ''' </summary>
    Private Sub Child_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent, _UFS.DataChangedEvent, _BezierStrPos.DataChangedEvent, _BezierStrProjection.DataChangedEvent, _BezierEndPos.DataChangedEvent, _BezierEndProjection.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub

  End Class
#End Region

#Region "NetconBends Class"
  ''' <summary>
  ''' Ordered list of intermediate bends for a PedestrianNetcon. It is exposed as an IBendList, an
  ''' IBendCollection and a sortable list, all backed by one DataCollection.
  ''' </summary>
  Public Class CrossingConnectorNetconBends
    Implements System.IDisposable, Core.IModelObject, BendContracts.IBendList, IBendCollection

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Private m_Parent As PedestrianNetcon
    Public ReadOnly Property Parent() As PedestrianNetcon
      Get
        Return m_Parent
      End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
      Get
        Return m_Parent
      End Get
    End Property

    ''' <summary>
    ''' Read-only auto property, assigned only in the constructors.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema

    ''' <summary>
    ''' WithEvents so Bends_DataChanged can pass collection change events up to the parent
    ''' connector.
    ''' </summary>
    Private WithEvents _Bends As Core.DataCollection(Of CrossingConnectorNetconBend)
    Private ReadOnly Property IBendList_Bend() As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
      Get
        Return _Bends
      End Get
    End Property
    Private ReadOnly Property Netcon_Bend() As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
      Get
        Return _Bends
      End Get
    End Property
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Bends() As Core.ISortableList(Of CrossingConnectorNetconBend)
      Get
        Return _Bends
      End Get
    End Property

    Public Sub New(ByVal parentIn As PedestrianNetcon)
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The parent's Schema must already be set, because this looks up its "Bends" child. With
    ''' SetDefaults True, exactly two bends are added, each with initialised index and position.
    ''' </summary>
    Public Sub New(ByVal parentIn As PedestrianNetcon, ByVal SetDefaults As Boolean)
      m_Parent = parentIn
      Schema = m_Parent.Schema.Children("Bends")
      ' The collection is created with the item name "Bend", which is the same name each bend uses
      ' to find its own schema.
      _Bends = New Core.DataCollection(Of CrossingConnectorNetconBend)(Me, "Bend")
      If SetDefaults Then
        _Bends.Add(New CrossingConnectorNetconBend(Me, SetDefaults))
        _Bends.Add(New CrossingConnectorNetconBend(Me, SetDefaults))
      End If
    End Sub

    ''' <summary>
    ''' Cloning constructor that copies schemas only and leaves the collection empty until AddChild
    ''' fills it.
    ''' </summary>
    Public Sub New(ByVal parentIn As PedestrianNetcon, ByVal itemToClone As CrossingConnectorNetconBends)
      m_Parent = parentIn
      Schema = itemToClone.Schema
      _Bends = New Core.DataCollection(Of CrossingConnectorNetconBend)(Me, itemToClone._Bends.Schema)
    End Sub

    Private _bDisposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
      Get
        Return _bDisposedValue
      End Get
    End Property
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not _bDisposedValue Then
        If disposing Then
          ' Loops over a ToArray snapshot so that disposing bends does not change the collection
          ' while it is being enumerated. Clear then empties it.
          For Each Bend In _Bends.ToArray
            Bend.Dispose()
          Next
          _Bends.Clear()
          _Bends = Nothing
          m_Parent = Nothing
        End If
      End If
      _bDisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#Region "Copy Constructor Implementation"
    ''' <summary>
    ''' Builds an empty copy under ParentIn and fills it with merged copies of this list's bends.
    ''' ParentIn must be a PedestrianNetcon.
    ''' </summary>
    Public Function Merge(ByVal ParentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
      Dim aClone As New CrossingConnectorNetconBends(CType(ParentIn, PedestrianNetcon), Me)
      aClone.AddChild(Me)
      Return aClone
    End Function

    Public Sub AddChild(ByVal interfaceIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
      Dim NewNcn As CrossingConnectorNetconBends = CType(interfaceIn, CrossingConnectorNetconBends)
      ' Clearing first makes the result match the source list exactly. For example, a target
      ' holding two default bends and a source holding three ends up with three bends.
      _Bends.Clear()
      Dim Net As CrossingConnectorNetconBend
      For Each Item In NewNcn._Bends
        ' Each source bend is merged with Me as its parent, so the copies belong to this list and
        ' share no objects with the source.
        Net = CType(Item.Merge(Me), CrossingConnectorNetconBend)
        _Bends.Add(Net)
      Next
    End Sub
#End Region

#Region "XML Reader Functionality Implementation"
    ''' <summary>
    ''' Replaces the whole list with the Bend elements under xmlNode, kept in document order. A node
    ''' with no Bend elements leaves the list empty, which drops any defaults.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
      _Bends.Clear()
      Dim n As XmlNode
      For Each n In xmlNode.SelectNodes("Bend")
        ' Created with SetDefaults False, so only the values present in the XML are set on the new
        ' bend.
        Dim bend As New CrossingConnectorNetconBend(Me, False)
        bend.WriteXml(n)
        _Bends.Add(bend)
      Next
    End Sub
#End Region


#Region "streamWriter- WriteXML"
    ''' <summary>
    ''' Writes a Bends element. Each bend runs its own permission check, so a bend can be left out
    ''' even when the list itself is written.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
      If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) = True Then
        streamWriter.WriteLine("<Bends>")
        For Each Bend In _Bends.ToArray
          Bend.WriteText(streamWriter)
        Next
        streamWriter.WriteLine("</Bends>")
      End If
    End Sub
#End Region

    ''' <summary>
    ''' Passes change events from the collection on to PedestrianNetcon with the original sender.
    ''' </summary>
    Private Sub Bends_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub

  End Class
#End Region


#Region "NetconBend Class"
  ''' <summary>
  ''' A single bend point in the connector geometry, made of an index and a position. It also
  ''' implements the index, membership and bend contracts so generic collection and geometry code
  ''' can use it.
  ''' </summary>
  Public Class CrossingConnectorNetconBend
    Implements System.IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, BendContracts.IIndexedBend,
    TRANSYTDataModel.TRANSYTData.IBend

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Private m_Parent As CrossingConnectorNetconBends
    Public ReadOnly Property Parent() As CrossingConnectorNetconBends
      Get
        Return m_Parent
      End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
      Get
        Return m_Parent
      End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
    ''' <summary>
    ''' Plain flag storage. Nothing in these classes sets or reads it except through the
    ''' IMembershipItem property.
    ''' </summary>
    Private _bIsInCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
      Get
        Return _bIsInCollection
      End Get
      Set(ByVal Value As Boolean)
        _bIsInCollection = Value
      End Set
    End Property

    ''' <summary>
    ''' Index value, which is read from and written to the Bend element's Index attribute rather
    ''' than a child element.
    ''' </summary>
    Private WithEvents _AttIndex As DataTypes.ResultIntField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
      Get
        Return _AttIndex
      End Get
    End Property

    Private WithEvents _Position As Framework.DataModel.Types.MetaVector
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
      Get
        Return _Position
      End Get
    End Property

    Public Sub New(ByVal parentIn As CrossingConnectorNetconBends)
      Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' Finds its schema under the parent's "Bend" child, so the parent list's Schema must already
    ''' be set.
    ''' </summary>
    Public Sub New(ByVal parentIn As CrossingConnectorNetconBends, ByVal SetDefaults As Boolean)
      m_Parent = parentIn
      Schema = Me.Parent.Schema.Children("Bend")
      _AttIndex = New DataTypes.ResultIntField(Me, "Index")
      _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")
      If SetDefaults Then
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
      End If
    End Sub

    ''' <summary>
    ''' Cloning constructor that copies schemas only. Merge follows it with AddChild to copy the
    ''' index and position values.
    ''' </summary>
    Public Sub New(ByVal parentIn As CrossingConnectorNetconBends, ByVal itemToClone As CrossingConnectorNetconBend)
      m_Parent = parentIn
      Schema = itemToClone.Schema
      _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
      _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
    End Sub

    Private _bDisposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
      Get
        Return _bDisposedValue
      End Get
    End Property
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not _bDisposedValue Then
        If disposing Then
          _AttIndex.Dispose()
          _AttIndex = Nothing
          _Position.Dispose()
          _Position = Nothing
          m_Parent = Nothing
        End If
      End If
      _bDisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub


#Region "Copy Constructor Implementation"
    ''' <summary>
    ''' Makes a copy of this bend under ParentIn, which must be a CrossingConnectorNetconBends.
    ''' </summary>
    Public Function Merge(ByVal ParentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
      Dim aClone As New CrossingConnectorNetconBend(CType(ParentIn, CrossingConnectorNetconBends), Me)
      aClone.AddChild(Me)
      Return aClone
    End Function

    ''' <summary>
    ''' Copies index and position values from another bend. Any other node type makes the cast
    ''' throw.
    ''' </summary>
    Public Sub AddChild(ByVal interfaceIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
      Dim NewNcn As CrossingConnectorNetconBend = CType(interfaceIn, CrossingConnectorNetconBend)
      _AttIndex.CopyFrom(NewNcn._AttIndex)
      _Position.CopyFrom(NewNcn._Position)
    End Sub
#End Region

#Region "XML Reader Functionality Implementation"
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
      Dim AttIndex As XmlNode = xmlNode.SelectSingleNode("@Index")
      If AttIndex IsNot Nothing Then _AttIndex.LoadFromXml(AttIndex)
      Dim Position As XmlNode = xmlNode.SelectSingleNode("Position")
      If Position IsNot Nothing Then _Position.LoadFromXml(Position)
    End Sub
#End Region

#Region "WRITEXML"
    ''' <summary>
    ''' For example, an index of 2 gives a Bend element with Index="2", then the Position element,
    ''' then the closing tag. The Index attribute is always written, even when its value is empty.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
      If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) = True Then
        streamWriter.Write("<Bend")
        streamWriter.Write(" Index=""")
        streamWriter.Write(_AttIndex.ToXmlValue())
        streamWriter.Write("""")
        streamWriter.WriteLine(">")

        Dim value As String
        value = _Position.SaveToXml()
        If value = "" Then
          streamWriter.Write("<Position/>")
        Else
          streamWriter.Write("<Position>" & value & "</Position>")
        End If
        streamWriter.WriteLine("</Bend>")
      End If
    End Sub
#End Region
    ''' <summary>
    ''' Passes index and position changes on to the parent list with the original sender, which lets
    ''' the change reach PedestrianNetcon.
    ''' </summary>
    Private Sub NetconBend_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub

  End Class
#End Region

End Namespace
