' Holds twenty-three link text settings and moves them between a parent TextSet, XML nodes and a
' text stream. They come in five lettered groups, A to E, each with show, 3D, units and XPath
' items, plus a connector group with show, units and XPath items. Each setting is a data item
' owned by this object and tied to a schema element, and the same names serve as the XML element
' names for reading and writing. Change events from every item pass through CascadeData into this
' object's own DataChangedEvent, so listeners higher in the hierarchy hear of them. Merge pairs
' the cloning constructor with AddChild to build a copy under a new parent, and Dispose releases
' every item and the parent link.
Option Explicit On
Option Strict On

Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports System.Xml

Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
''' <summary>
''' Acts as one node in the model hierarchy beneath a TextSet. Its schema is either the LinkText
''' child of the parent's schema or, when cloned, the source object's schema.
''' </summary>
Public Class LinkTextSettings
    Implements IDisposable, IModelObject
    ' --------------------------------------------------------------------------------------
    ' Data type for process TRANSYT
    ' --------------------------------------------------------------------------------------

#Region "Instance Variables"
    ''' <summary>
    ''' Not ReadOnly because Dispose clears it, after which both Parent properties return Nothing.
    ''' </summary>
    Private _Parent As TextSet
    ''' <summary>
    ''' Fixed at construction, either looked up from the parent's schema or taken from the object
    ''' being cloned. It is handed out through Schema and is also the value WriteText passes to the
    ''' permission check.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
#End Region

#Region "Constructors and Initialisation"
    ''' <summary>
    ''' Convenience overload that always initialises each item to its schema default after creating
    ''' it.
    ''' </summary>
    Public Sub New(ByVal parentIn As TextSet)
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Creates all items first, then initialises their values only when SetDefaults is True.
    ''' Passing False skips that step and leaves the values as the item constructors left them, for
    ''' example before WriteXml loads them from a node.
    ''' </summary>
    Public Sub New(ByVal parentIn As TextSet, ByVal SetDefaults As Boolean)
      _Parent = parentIn
      ' parentIn must not be Nothing, since its Schema is read here before anything else is set
      ' up.
      _Schema = _Parent.Schema.Children("LinkText")

      ' Initialise variables
      Me._LinkTextAShow = New BoolDataItem(CType(Me, IModelObject), "Link_Text_AShow")
      Me._LinkTextA3D = New BoolDataItem(CType(Me, IModelObject), "Link_Text_A3D")
      Me._LinkTextAUnits = New BoolDataItem(CType(Me, IModelObject), "Link_Text_AUnits")
      Me._LinkTextAXPath = New Types.MetaString(CType(Me, IModelObject), "Link_Text_AXPath")
      Me._LinkTextBShow = New BoolDataItem(CType(Me, IModelObject), "Link_Text_BShow")
      Me._LinkTextB3D = New BoolDataItem(CType(Me, IModelObject), "Link_Text_B3D")
      Me._LinkTextBUnits = New BoolDataItem(CType(Me, IModelObject), "Link_Text_BUnits")
      Me._LinkTextBXPath = New Types.MetaString(CType(Me, IModelObject), "Link_Text_BXPath")
      Me._LinkTextCShow = New BoolDataItem(CType(Me, IModelObject), "Link_Text_CShow")
      Me._LinkTextC3D = New BoolDataItem(CType(Me, IModelObject), "Link_Text_C3D")
      Me._LinkTextCUnits = New BoolDataItem(CType(Me, IModelObject), "Link_Text_CUnits")
      Me._LinkTextCXPath = New Types.MetaString(CType(Me, IModelObject), "Link_Text_CXPath")
      Me._LinkTextDShow = New BoolDataItem(CType(Me, IModelObject), "Link_Text_DShow")
      Me._LinkTextD3D = New BoolDataItem(CType(Me, IModelObject), "Link_Text_D3D")
      Me._LinkTextDUnits = New BoolDataItem(CType(Me, IModelObject), "Link_Text_DUnits")
      Me._LinkTextDXPath = New Types.MetaString(CType(Me, IModelObject), "Link_Text_DXPath")
      Me._LinkTextEShow = New BoolDataItem(CType(Me, IModelObject), "Link_Text_EShow")
      Me._LinkTextE3D = New BoolDataItem(CType(Me, IModelObject), "Link_Text_E3D")
      Me._LinkTextEUnits = New BoolDataItem(CType(Me, IModelObject), "Link_Text_EUnits")
      Me._LinkTextEXPath = New Types.MetaString(CType(Me, IModelObject), "Link_Text_EXPath")
      Me._LinkTextConnectorShow = New BoolDataItem(CType(Me, IModelObject), "Link_Text_ConnectorShow")
      Me._LinkTextConnectorUnits = New BoolDataItem(CType(Me, IModelObject), "Link_Text_ConnectorUnits")
      Me._LinkTextConnectorXPath = New Types.MetaString(CType(Me, IModelObject), "Link_Text_ConnectorXPath")

      ' Defaults come from one InitializeFieldValue call per item, in creation order. A new
      ' setting has to be added here as well as to both constructors, Dispose, AddChild, WriteXml,
      ' WriteText and the Handles list of CascadeData.
      If SetDefaults Then
        ' Set default values
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextAShow)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextA3D)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextAUnits)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextAXPath)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextBShow)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextB3D)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextBUnits)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextBXPath)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextCShow)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextC3D)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextCUnits)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextCXPath)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextDShow)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextD3D)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextDUnits)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextDXPath)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextEShow)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextE3D)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextEUnits)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextEXPath)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextConnectorShow)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextConnectorUnits)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LinkTextConnectorXPath)
      End If
    End Sub

    ''' <summary>
    ''' Cloning constructor that builds fresh items on each source item's schema element but copies
    ''' no values and applies no defaults. The new object's values stay as the item constructors
    ''' left them until AddChild runs, as Merge does straight after.
    ''' </summary>
    Public Sub New(ByVal parentIn As TextSet, ByVal itemToClone As LinkTextSettings)
      _Parent = parentIn
      ' The schema comes from the source rather than from parentIn, so a clone keeps its source's
      ' schema even under a parent whose schema differs.
      _Schema = itemToClone.Schema

      ' Building each item from the source item's Schema instead of a name string ties the clone
      ' to the same schema elements as the source.
      Me._LinkTextAShow = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextAShow.Schema)
      Me._LinkTextA3D = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextA3D.Schema)
      Me._LinkTextAUnits = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextAUnits.Schema)
      Me._LinkTextAXPath = New Types.MetaString(CType(Me, IModelObject), itemToClone._LinkTextAXPath.Schema)
      Me._LinkTextBShow = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextBShow.Schema)
      Me._LinkTextB3D = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextB3D.Schema)
      Me._LinkTextBUnits = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextBUnits.Schema)
      Me._LinkTextBXPath = New Types.MetaString(CType(Me, IModelObject), itemToClone._LinkTextBXPath.Schema)
      Me._LinkTextCShow = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextCShow.Schema)
      Me._LinkTextC3D = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextC3D.Schema)
      Me._LinkTextCUnits = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextCUnits.Schema)
      Me._LinkTextCXPath = New Types.MetaString(CType(Me, IModelObject), itemToClone._LinkTextCXPath.Schema)
      Me._LinkTextDShow = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextDShow.Schema)
      Me._LinkTextD3D = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextD3D.Schema)
      Me._LinkTextDUnits = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextDUnits.Schema)
      Me._LinkTextDXPath = New Types.MetaString(CType(Me, IModelObject), itemToClone._LinkTextDXPath.Schema)
      Me._LinkTextEShow = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextEShow.Schema)
      Me._LinkTextE3D = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextE3D.Schema)
      Me._LinkTextEUnits = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextEUnits.Schema)
      Me._LinkTextEXPath = New Types.MetaString(CType(Me, IModelObject), itemToClone._LinkTextEXPath.Schema)
      Me._LinkTextConnectorShow = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextConnectorShow.Schema)
      Me._LinkTextConnectorUnits = New BoolDataItem(CType(Me, IModelObject), itemToClone._LinkTextConnectorUnits.Schema)
      Me._LinkTextConnectorXPath = New Types.MetaString(CType(Me, IModelObject), itemToClone._LinkTextConnectorXPath.Schema)
    End Sub

#End Region

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Private _disposed As Boolean

    ''' <summary>
    ''' Becomes True once Dispose has run with either argument. After a disposing call every item
    ''' field is Nothing, so callers should check this before touching the item properties.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
      Get
        Return Me._disposed
      End Get
    End Property

    ''' <summary>
    ''' The guard makes repeat calls do nothing, and only a call with disposing True releases the
    ''' items and the parent link.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not Me._disposed Then
        If disposing Then
          ' Each item is disposed and then cleared. Clearing a WithEvents field detaches
          ' CascadeData from that item, so nothing it raises afterwards reaches this object. A
          ' second pass would fail on the cleared fields, which the _disposed guard prevents.
          Me._LinkTextAShow.Dispose()
          Me._LinkTextAShow = Nothing
          Me._LinkTextA3D.Dispose()
          Me._LinkTextA3D = Nothing
          Me._LinkTextAUnits.Dispose()
          Me._LinkTextAUnits = Nothing
          Me._LinkTextAXPath.Dispose()
          Me._LinkTextAXPath = Nothing
          Me._LinkTextBShow.Dispose()
          Me._LinkTextBShow = Nothing
          Me._LinkTextB3D.Dispose()
          Me._LinkTextB3D = Nothing
          Me._LinkTextBUnits.Dispose()
          Me._LinkTextBUnits = Nothing
          Me._LinkTextBXPath.Dispose()
          Me._LinkTextBXPath = Nothing
          Me._LinkTextCShow.Dispose()
          Me._LinkTextCShow = Nothing
          Me._LinkTextC3D.Dispose()
          Me._LinkTextC3D = Nothing
          Me._LinkTextCUnits.Dispose()
          Me._LinkTextCUnits = Nothing
          Me._LinkTextCXPath.Dispose()
          Me._LinkTextCXPath = Nothing
          Me._LinkTextDShow.Dispose()
          Me._LinkTextDShow = Nothing
          Me._LinkTextD3D.Dispose()
          Me._LinkTextD3D = Nothing
          Me._LinkTextDUnits.Dispose()
          Me._LinkTextDUnits = Nothing
          Me._LinkTextDXPath.Dispose()
          Me._LinkTextDXPath = Nothing
          Me._LinkTextEShow.Dispose()
          Me._LinkTextEShow = Nothing
          Me._LinkTextE3D.Dispose()
          Me._LinkTextE3D = Nothing
          Me._LinkTextEUnits.Dispose()
          Me._LinkTextEUnits = Nothing
          Me._LinkTextEXPath.Dispose()
          Me._LinkTextEXPath = Nothing
          Me._LinkTextConnectorShow.Dispose()
          Me._LinkTextConnectorShow = Nothing
          Me._LinkTextConnectorUnits.Dispose()
          Me._LinkTextConnectorUnits = Nothing
          Me._LinkTextConnectorXPath.Dispose()
          Me._LinkTextConnectorXPath = Nothing

          ' Dropping the parent link means both Parent and the IHierarchyNode parent return
          ' Nothing from now on.
          _Parent = Nothing
        End If
      End If
      ' Set outside the disposing branch, so a call with False also marks the object disposed, and
      ' a later Dispose(True) then skips releasing the items.
      Me._disposed = True
    End Sub

    ''' <summary>
    ''' Public entry point that always runs the full release path.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
      Dispose(True)
      ' Tells the runtime not to run a finalizer for this object, since the release has already
      ' happened.
      GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "INTERFACE: IModelObject"
    ''' <summary>
    ''' Strongly typed parent for callers that need the TextSet itself. Returns Nothing after
    ''' disposal.
    ''' </summary>
    Public ReadOnly Property Parent() As TextSet
      Get
        Return _Parent
      End Get
    End Property

    ''' <summary>
    ''' Private interface implementation, so hierarchy code sees the same parent as an IModelObject
    ''' while the class keeps a single public Parent member.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
      Get
        Return _Parent
      End Get
    End Property
#End Region

#Region "INTERFACE: IHierarchyNode"
    ''' <summary>
    ''' Schema element this node represents. It is not cleared by Dispose.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
      Get
        Return _Schema
      End Get
    End Property

#Region "Instance variables (items in the Schema)"

    ''' <summary>
    ''' Every setting has the same shape: a WithEvents backing field, so CascadeData can handle its
    ''' events, and a read-only property that exposes the item itself. Callers change values through
    ''' the item and cannot replace it.
    ''' </summary>
    Private WithEvents _LinkTextAShow As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextAShow() As BoolDataItem
      Get
        Return Me._LinkTextAShow
      End Get
    End Property

    Private WithEvents _LinkTextA3D As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextA3D() As BoolDataItem
      Get
        Return Me._LinkTextA3D
      End Get
    End Property

    Private WithEvents _LinkTextAUnits As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextAUnits() As BoolDataItem
      Get
        Return Me._LinkTextAUnits
      End Get
    End Property

    ''' <summary>
    ''' XPath settings are MetaString items rather than BoolDataItem, and WriteText reads their
    ''' content with GetXmlText instead of WriteXml.
    ''' </summary>
    Private WithEvents _LinkTextAXPath As Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextAXPath() As Types.MetaString
      Get
        Return Me._LinkTextAXPath
      End Get
    End Property

    Private WithEvents _LinkTextBShow As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextBShow() As BoolDataItem
      Get
        Return Me._LinkTextBShow
      End Get
    End Property

    Private WithEvents _LinkTextB3D As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextB3D() As BoolDataItem
      Get
        Return Me._LinkTextB3D
      End Get
    End Property

    Private WithEvents _LinkTextBUnits As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextBUnits() As BoolDataItem
      Get
        Return Me._LinkTextBUnits
      End Get
    End Property

    Private WithEvents _LinkTextBXPath As Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextBXPath() As Types.MetaString
      Get
        Return Me._LinkTextBXPath
      End Get
    End Property

    Private WithEvents _LinkTextCShow As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextCShow() As BoolDataItem
      Get
        Return Me._LinkTextCShow
      End Get
    End Property

    Private WithEvents _LinkTextC3D As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextC3D() As BoolDataItem
      Get
        Return Me._LinkTextC3D
      End Get
    End Property

    Private WithEvents _LinkTextCUnits As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextCUnits() As BoolDataItem
      Get
        Return Me._LinkTextCUnits
      End Get
    End Property

    Private WithEvents _LinkTextCXPath As Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextCXPath() As Types.MetaString
      Get
        Return Me._LinkTextCXPath
      End Get
    End Property

    Private WithEvents _LinkTextDShow As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextDShow() As BoolDataItem
      Get
        Return Me._LinkTextDShow
      End Get
    End Property

    Private WithEvents _LinkTextD3D As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextD3D() As BoolDataItem
      Get
        Return Me._LinkTextD3D
      End Get
    End Property

    Private WithEvents _LinkTextDUnits As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextDUnits() As BoolDataItem
      Get
        Return Me._LinkTextDUnits
      End Get
    End Property

    Private WithEvents _LinkTextDXPath As Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextDXPath() As Types.MetaString
      Get
        Return Me._LinkTextDXPath
      End Get
    End Property

    Private WithEvents _LinkTextEShow As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextEShow() As BoolDataItem
      Get
        Return Me._LinkTextEShow
      End Get
    End Property

    Private WithEvents _LinkTextE3D As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextE3D() As BoolDataItem
      Get
        Return Me._LinkTextE3D
      End Get
    End Property

    Private WithEvents _LinkTextEUnits As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextEUnits() As BoolDataItem
      Get
        Return Me._LinkTextEUnits
      End Get
    End Property

    Private WithEvents _LinkTextEXPath As Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextEXPath() As Types.MetaString
      Get
        Return Me._LinkTextEXPath
      End Get
    End Property

    ''' <summary>
    ''' Unlike groups A to E, the connector group has show, units and XPath items but no 3D item.
    ''' </summary>
    Private WithEvents _LinkTextConnectorShow As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextConnectorShow() As BoolDataItem
      Get
        Return Me._LinkTextConnectorShow
      End Get
    End Property

    Private WithEvents _LinkTextConnectorUnits As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextConnectorUnits() As BoolDataItem
      Get
        Return Me._LinkTextConnectorUnits
      End Get
    End Property

    Private WithEvents _LinkTextConnectorXPath As Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property LinkTextConnectorXPath() As Types.MetaString
      Get
        Return Me._LinkTextConnectorXPath
      End Get
    End Property

#End Region

#End Region


#Region "INTERFACE: IHierarchyNode"

    ''' <summary>
    ''' Single handler for all twenty-three items, wired through their WithEvents fields by the
    ''' Handles clause. It passes the original sender and change on unchanged, so listeners one
    ''' level up can tell which item changed.
    ''' </summary>
    Private Sub CascadeData(ByVal sender As IHierarchyNode, ByVal change As IDataChangeArgs) Handles _
    _LinkTextAShow.DataChangedEvent, _
    _LinkTextA3D.DataChangedEvent, _
    _LinkTextAUnits.DataChangedEvent, _
    _LinkTextAXPath.DataChangedEvent, _
    _LinkTextBShow.DataChangedEvent, _
    _LinkTextB3D.DataChangedEvent, _
    _LinkTextBUnits.DataChangedEvent, _
    _LinkTextBXPath.DataChangedEvent, _
    _LinkTextCShow.DataChangedEvent, _
    _LinkTextC3D.DataChangedEvent, _
    _LinkTextCUnits.DataChangedEvent, _
    _LinkTextCXPath.DataChangedEvent, _
    _LinkTextDShow.DataChangedEvent, _
    _LinkTextD3D.DataChangedEvent, _
    _LinkTextDUnits.DataChangedEvent, _
    _LinkTextDXPath.DataChangedEvent, _
    _LinkTextEShow.DataChangedEvent, _
    _LinkTextE3D.DataChangedEvent, _
    _LinkTextEUnits.DataChangedEvent, _
    _LinkTextEXPath.DataChangedEvent, _
    _LinkTextConnectorShow.DataChangedEvent, _
    _LinkTextConnectorUnits.DataChangedEvent, _
    _LinkTextConnectorXPath.DataChangedEvent

      ' Data has been changed in the Schema, so cascade this change to
      ' the object at the next level
      RaiseEvent DataChangedEvent(sender, change)

    End Sub

    ''' <summary>
    ''' Raised only from CascadeData; none of this class's other methods raise it.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Produces a copy of this object under parentIn. The cloning constructor gives the copy the
    ''' same schema elements, then AddChild copies every value across. parentIn must be a TextSet,
    ''' otherwise the CType throws.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim newItem As New LinkTextSettings(CType(parentIn, TextSet), Me)
      newItem.AddChild(Me)
      Return newItem
    End Function

    ''' <summary>
    ''' Copies every value from objectToCopy into this object's existing items, one CopyFrom per
    ''' item. The items, the schema and the parent all stay this object's own. objectToCopy must be
    ''' a LinkTextSettings, otherwise the cast throws.
    ''' </summary>
    Public Sub AddChild(ByVal objectToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
      ' Note that the parent cannot be copied
      With CType(objectToCopy, LinkTextSettings)
        Me._LinkTextAShow.CopyFrom(.LinkTextAShow)
        Me._LinkTextA3D.CopyFrom(.LinkTextA3D)
        Me._LinkTextAUnits.CopyFrom(.LinkTextAUnits)
        Me._LinkTextAXPath.CopyFrom(.LinkTextAXPath)
        Me._LinkTextBShow.CopyFrom(.LinkTextBShow)
        Me._LinkTextB3D.CopyFrom(.LinkTextB3D)
        Me._LinkTextBUnits.CopyFrom(.LinkTextBUnits)
        Me._LinkTextBXPath.CopyFrom(.LinkTextBXPath)
        Me._LinkTextCShow.CopyFrom(.LinkTextCShow)
        Me._LinkTextC3D.CopyFrom(.LinkTextC3D)
        Me._LinkTextCUnits.CopyFrom(.LinkTextCUnits)
        Me._LinkTextCXPath.CopyFrom(.LinkTextCXPath)
        Me._LinkTextDShow.CopyFrom(.LinkTextDShow)
        Me._LinkTextD3D.CopyFrom(.LinkTextD3D)
        Me._LinkTextDUnits.CopyFrom(.LinkTextDUnits)
        Me._LinkTextDXPath.CopyFrom(.LinkTextDXPath)
        Me._LinkTextEShow.CopyFrom(.LinkTextEShow)
        Me._LinkTextE3D.CopyFrom(.LinkTextE3D)
        Me._LinkTextEUnits.CopyFrom(.LinkTextEUnits)
        Me._LinkTextEXPath.CopyFrom(.LinkTextEXPath)
        Me._LinkTextConnectorShow.CopyFrom(.LinkTextConnectorShow)
        Me._LinkTextConnectorUnits.CopyFrom(.LinkTextConnectorUnits)
        Me._LinkTextConnectorXPath.CopyFrom(.LinkTextConnectorXPath)
      End With
    End Sub

#End Region

#Region "INTERFACE: IModelObject"

    ''' <summary>
    ''' Loads the settings from the child elements of xmlNode, finding each one by its element name
    ''' and passing it to that item's ReadXml. A missing element leaves that item's current value as
    ''' it was, so an object built with defaults keeps the default for anything absent.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
      Dim Node As XmlNode

      ' A bare name in SelectSingleNode matches only direct children, so xmlNode must be the
      ' LinkText element itself and not one of its ancestors.
      Node = xmlNode.SelectSingleNode("Link_Text_AShow")
      If Node IsNot Nothing Then Me._LinkTextAShow.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_A3D")
      If Node IsNot Nothing Then Me._LinkTextA3D.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_AUnits")
      If Node IsNot Nothing Then Me._LinkTextAUnits.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_AXPath")
      If Node IsNot Nothing Then Me._LinkTextAXPath.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_BShow")
      If Node IsNot Nothing Then Me._LinkTextBShow.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_B3D")
      If Node IsNot Nothing Then Me._LinkTextB3D.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_BUnits")
      If Node IsNot Nothing Then Me._LinkTextBUnits.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_BXPath")
      If Node IsNot Nothing Then Me._LinkTextBXPath.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_CShow")
      If Node IsNot Nothing Then Me._LinkTextCShow.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_C3D")
      If Node IsNot Nothing Then Me._LinkTextC3D.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_CUnits")
      If Node IsNot Nothing Then Me._LinkTextCUnits.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_CXPath")
      If Node IsNot Nothing Then Me._LinkTextCXPath.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_DShow")
      If Node IsNot Nothing Then Me._LinkTextDShow.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_D3D")
      If Node IsNot Nothing Then Me._LinkTextD3D.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_DUnits")
      If Node IsNot Nothing Then Me._LinkTextDUnits.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_DXPath")
      If Node IsNot Nothing Then Me._LinkTextDXPath.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_EShow")
      If Node IsNot Nothing Then Me._LinkTextEShow.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_E3D")
      If Node IsNot Nothing Then Me._LinkTextE3D.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_EUnits")
      If Node IsNot Nothing Then Me._LinkTextEUnits.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_EXPath")
      If Node IsNot Nothing Then Me._LinkTextEXPath.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_ConnectorShow")
      If Node IsNot Nothing Then Me._LinkTextConnectorShow.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_ConnectorUnits")
      If Node IsNot Nothing Then Me._LinkTextConnectorUnits.ReadXml(Node)

      Node = xmlNode.SelectSingleNode("Link_Text_ConnectorXPath")
      If Node IsNot Nothing Then Me._LinkTextConnectorXPath.ReadXml(Node)

    End Sub

    ''' <summary>
    ''' Writes this object to the stream as a LinkText element holding one child element per
    ''' setting. When the permission check on _Schema fails, the method returns before writing
    ''' anything, not even the enclosing tags.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText
      Dim s As String

      ' Only write the data if the schema permits it.
      If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub

      With streamWriter

        ' The opening and closing tags each end with a line break, while the child elements
        ' between them are written back to back on a single line.
        .WriteLine("<LinkText>")

        ' Each item's content comes back as a string s. An empty s gives a self-closing element
        ' such as <Link_Text_AShow/>, and any other s is wrapped as
        ' <Link_Text_AShow>s</Link_Text_AShow>.
        s = Me._LinkTextAShow.WriteXml()
        If s = "" Then .Write("<Link_Text_AShow/>") Else .Write("<Link_Text_AShow>" & s & "</Link_Text_AShow>")

        s = Me._LinkTextA3D.WriteXml()
        If s = "" Then .Write("<Link_Text_A3D/>") Else .Write("<Link_Text_A3D>" & s & "</Link_Text_A3D>")

        s = Me._LinkTextAUnits.WriteXml()
        If s = "" Then .Write("<Link_Text_AUnits/>") Else .Write("<Link_Text_AUnits>" & s & "</Link_Text_AUnits>")

        ' For MetaString items the content comes from GetXmlText, and it is inserted exactly as
        ' returned, with no escaping applied here.
        s = Me._LinkTextAXPath.GetXmlText()
        If s = "" Then .Write("<Link_Text_AXPath/>") Else .Write("<Link_Text_AXPath>" & s & "</Link_Text_AXPath>")

        s = Me._LinkTextBShow.WriteXml()
        If s = "" Then .Write("<Link_Text_BShow/>") Else .Write("<Link_Text_BShow>" & s & "</Link_Text_BShow>")

        s = Me._LinkTextB3D.WriteXml()
        If s = "" Then .Write("<Link_Text_B3D/>") Else .Write("<Link_Text_B3D>" & s & "</Link_Text_B3D>")

        s = Me._LinkTextBUnits.WriteXml()
        If s = "" Then .Write("<Link_Text_BUnits/>") Else .Write("<Link_Text_BUnits>" & s & "</Link_Text_BUnits>")

        s = Me._LinkTextBXPath.GetXmlText()
        If s = "" Then .Write("<Link_Text_BXPath/>") Else .Write("<Link_Text_BXPath>" & s & "</Link_Text_BXPath>")

        s = Me._LinkTextCShow.WriteXml()
        If s = "" Then .Write("<Link_Text_CShow/>") Else .Write("<Link_Text_CShow>" & s & "</Link_Text_CShow>")

        s = Me._LinkTextC3D.WriteXml()
        If s = "" Then .Write("<Link_Text_C3D/>") Else .Write("<Link_Text_C3D>" & s & "</Link_Text_C3D>")

        s = Me._LinkTextCUnits.WriteXml()
        If s = "" Then .Write("<Link_Text_CUnits/>") Else .Write("<Link_Text_CUnits>" & s & "</Link_Text_CUnits>")

        s = Me._LinkTextCXPath.GetXmlText()
        If s = "" Then .Write("<Link_Text_CXPath/>") Else .Write("<Link_Text_CXPath>" & s & "</Link_Text_CXPath>")

        s = Me._LinkTextDShow.WriteXml()
        If s = "" Then .Write("<Link_Text_DShow/>") Else .Write("<Link_Text_DShow>" & s & "</Link_Text_DShow>")

        s = Me._LinkTextD3D.WriteXml()
        If s = "" Then .Write("<Link_Text_D3D/>") Else .Write("<Link_Text_D3D>" & s & "</Link_Text_D3D>")

        s = Me._LinkTextDUnits.WriteXml()
        If s = "" Then .Write("<Link_Text_DUnits/>") Else .Write("<Link_Text_DUnits>" & s & "</Link_Text_DUnits>")

        s = Me._LinkTextDXPath.GetXmlText()
        If s = "" Then .Write("<Link_Text_DXPath/>") Else .Write("<Link_Text_DXPath>" & s & "</Link_Text_DXPath>")

        s = Me._LinkTextEShow.WriteXml()
        If s = "" Then .Write("<Link_Text_EShow/>") Else .Write("<Link_Text_EShow>" & s & "</Link_Text_EShow>")

        s = Me._LinkTextE3D.WriteXml()
        If s = "" Then .Write("<Link_Text_E3D/>") Else .Write("<Link_Text_E3D>" & s & "</Link_Text_E3D>")

        s = Me._LinkTextEUnits.WriteXml()
        If s = "" Then .Write("<Link_Text_EUnits/>") Else .Write("<Link_Text_EUnits>" & s & "</Link_Text_EUnits>")

        s = Me._LinkTextEXPath.GetXmlText()
        If s = "" Then .Write("<Link_Text_EXPath/>") Else .Write("<Link_Text_EXPath>" & s & "</Link_Text_EXPath>")

        ' Child elements appear in creation order: groups A to E, then the connector group.
        s = Me._LinkTextConnectorShow.WriteXml()
        If s = "" Then .Write("<Link_Text_ConnectorShow/>") Else .Write("<Link_Text_ConnectorShow>" & s & "</Link_Text_ConnectorShow>")

        s = Me._LinkTextConnectorUnits.WriteXml()
        If s = "" Then .Write("<Link_Text_ConnectorUnits/>") Else .Write("<Link_Text_ConnectorUnits>" & s & "</Link_Text_ConnectorUnits>")

        s = Me._LinkTextConnectorXPath.GetXmlText()
        If s = "" Then .Write("<Link_Text_ConnectorXPath/>") Else .Write("<Link_Text_ConnectorXPath>" & s & "</Link_Text_ConnectorXPath>")

        ' The closing tag is written even when every item was empty, so a permitted object always
        ' yields a complete LinkText element.
        .WriteLine("</LinkText>")

      End With

    End Sub

#End Region

End Class
End Namespace
