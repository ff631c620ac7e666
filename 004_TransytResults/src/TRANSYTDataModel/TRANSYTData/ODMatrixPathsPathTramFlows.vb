' Holds the tram flow settings of one origin-destination path as eight child data nodes, placed
' under a parent path object whose schema supplies this node's "TramFlows" schema element. The
' normal constructors build all children and can apply schema defaults to the seven value fields.
' The clone constructor builds empty children that share the source's schema, and AddChild then
' copies the values across; Merge uses these two steps to produce a copy under a new parent.
' WriteXml loads the children from a saved XML node, and WriteText writes them back out as a
' TramFlows element, or writes nothing when the schema is not permitted. Change events from any
' child are passed upward through DataChangedEvent.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
Public Class ODMatrixPathsPathTramFlows
    Implements IDisposable
    Implements IModelObject
    Implements IOdpathFlows

    'Raised when one of the child items reports a change
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set once in each constructor and cleared on dispose, so Parent returns Nothing after
    ''' Dispose.
    ''' </summary>
    Private myParent As ODMatrixPathsPath
    'Parent object
    Public ReadOnly Property Parent() As ODMatrixPathsPath
        Get
            Parent = myParent
        End Get
    End Property
    ''' <summary>
    ''' Private explicit implementation, so the parent is exposed as IModelObject only to callers
    ''' holding this object through the interface.
    ''' </summary>
    Private ReadOnly Property HierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            HierarchyNode_Parent = myParent
        End Get
    End Property
    ''' <summary>
    ''' Read-only, so the schema element chosen in the constructor stays fixed for the object's
    ''' lifetime.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaElement

    'Schema data for this object.
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Schema = m_Schema
        End Get
    End Property

    'Constructor for this class - can only be created with a valid Schema and a parent class
    'XML schema parent
    Public Sub New(ByVal parentIn As ODMatrixPathsPath)
        ' Same as passing SetDefaults True: children start from their schema default values.
        Me.New(parentIn, True)
    End Sub

    'Constructor for this class - can only be created with a valid Schema and a parent class

    Public Sub New(ByVal parentIn As ODMatrixPathsPath, ByVal SetDefaults As Boolean)
        MyBase.New()
        myParent = parentIn
        ' The parent must be non-null, its Schema must already be set, and that schema must have a
        ' "TramFlows" child, or construction fails here before any child exists.
        m_Schema = myParent.Schema.Children("TramFlows")

        'create  child objects here

        _PermittedFlowType = New BoolDataItem(Me, "PermittedFlowType")
        _AllocationType = New MetaEnumerationAllocationType(Me, "AllocationType")
        _DisabledType = New DisabledTypeSetting(Me, "DisabledType")
        _Percentage = New IntNode(Me, "Percentage")
        _FixedFlow = New PcuFlowItem(Me, "FixedFlow")
        _FixedFlowPCU = New FlowPcuNode(Me, "FixedFlowPCU")
        _FixedFlowVeh = New FlowNode(Me, "FixedFlowVeh")
        ' The demand set node is created here but is left out of the default initialisation below.
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")


        ' Only the seven value fields get defaults; passing False leaves them as freshly
        ' constructed, which suits callers that will immediately load values from XML.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PermittedFlowType)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllocationType)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisabledType)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Percentage)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlowPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlowVeh)
        End If

    End Sub

    ''' <summary>
    ''' Copies only schema references, not values; the caller must follow with AddChild (as Merge
    ''' does) or the clone holds empty children.
    ''' </summary>
    Public Sub New(ByVal parentIn As ODMatrixPathsPath, ByVal itemToClone As ODMatrixPathsPathTramFlows)


        MyBase.New()
        myParent = parentIn
        ' Reuses the source's schema element instead of looking it up under parentIn, so a clone
        ' placed under another path keeps the original schema.
        m_Schema = itemToClone.Schema

        'create  child objects here


        _PermittedFlowType = New BoolDataItem(Me, itemToClone._PermittedFlowType.Schema)
        _AllocationType = New MetaEnumerationAllocationType(Me, itemToClone._AllocationType.Schema)
        _DisabledType = New DisabledTypeSetting(Me, itemToClone._DisabledType.Schema)
        _Percentage = New IntNode(Me, itemToClone._Percentage.Schema)
        _FixedFlow = New PcuFlowItem(Me, itemToClone._FixedFlow.Schema)
        _FixedFlowPCU = New FlowPcuNode(Me, itemToClone._FixedFlowPCU.Schema)
        _FixedFlowVeh = New FlowNode(Me, itemToClone._FixedFlowVeh.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)

    End Sub

    ''' <summary>
    ''' Guards Dispose so a second call returns at once instead of disposing already-cleared
    ''' children.
    ''' </summary>
    Private bIsDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            IsDisposed = bIsDisposed
        End Get
    End Property
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If bIsDisposed Then Exit Sub

        ' With disposing False the children are left alone, but the object is still marked
        ' disposed below.
        If disposing Then
            ' Dispose managed resources here ie other objects
            _PermittedFlowType.Dispose()
            ' Assigning Nothing to a WithEvents field also unhooks OnChildDataChanged from the old
            ' child.
            _PermittedFlowType = Nothing
            _AllocationType.Dispose()
            _AllocationType = Nothing
            _DisabledType.Dispose()
            _DisabledType = Nothing
            _Percentage.Dispose()
            _Percentage = Nothing
            _FixedFlow.Dispose()
            _FixedFlow = Nothing
            _FixedFlowPCU.Dispose()
            _FixedFlowPCU = Nothing
            _FixedFlowVeh.Dispose()
            _FixedFlowVeh = Nothing
            _DemandSetDataGroup.Dispose()
            _DemandSetDataGroup = Nothing
            myParent = Nothing

        End If

        bIsDisposed = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in the above Dispose(ByVal disposing As Boolean) sub
        Dispose(True)
        ' Tells the garbage collector that no finalizer run is needed, since cleanup has already
        ' been done.
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Returns a new object under parentObject holding the same values as this one; this object is
    ''' not changed.
    ''' </summary>
    Public Function Merge(ByVal parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim myNewParent As ODMatrixPathsPath
        ' Option Strict Off allows this implicit narrowing; a parent that is not an
        ' ODMatrixPathsPath throws InvalidCastException at run time.
        myNewParent = parentObject
        Merge = New ODMatrixPathsPathTramFlows(myNewParent, Me)
        ' Fills the empty clone with this object's values through the copy rules in AddChild.
        CType(Merge, ODMatrixPathsPathTramFlows).AddChild(Me)

    End Function

    ''' <summary>
    ''' Overwrites this object's values with those of itemtobecopied, which must be an
    ''' ODMatrixPathsPathTramFlows or the implicit cast below fails at run time.
    ''' </summary>
    Public Sub AddChild(ByVal itemtobecopied As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim ItemToBeCopied_ODMatrixPathsPathTramFlows As ODMatrixPathsPathTramFlows
        ItemToBeCopied_ODMatrixPathsPathTramFlows = itemtobecopied
        _PermittedFlowType.CopyFrom(ItemToBeCopied_ODMatrixPathsPathTramFlows._PermittedFlowType)
        _AllocationType.CopyFrom(ItemToBeCopied_ODMatrixPathsPathTramFlows._AllocationType)
        _DisabledType.CopyFrom(ItemToBeCopied_ODMatrixPathsPathTramFlows._DisabledType)
        _Percentage.CopyFrom(ItemToBeCopied_ODMatrixPathsPathTramFlows._Percentage)
        _FixedFlow.CopyFrom(ItemToBeCopied_ODMatrixPathsPathTramFlows._FixedFlow)
        _FixedFlowPCU.CopyFrom(ItemToBeCopied_ODMatrixPathsPathTramFlows._FixedFlowPCU)
        _FixedFlowVeh.CopyFrom(ItemToBeCopied_ODMatrixPathsPathTramFlows._FixedFlowVeh)
        ' The demand set is merged through its own AddChild rather than CopyFrom, so how it
        ' combines is set by that node type.
        _DemandSetDataGroup.AddChild(ItemToBeCopied_ODMatrixPathsPathTramFlows._DemandSetDataGroup)
    End Sub


    'Create data in this class from the data recalled from saved file.
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

        ' Each child is looked up by element name, so element order in the file does not matter,
        ' and a missing element leaves that child's current value, such as a constructor default,
        ' in place.
        Dim CurrentXmlNode As System.Xml.XmlNode

        CurrentXmlNode = sourceNode.SelectSingleNode("PermittedFlowType")
        ' PermittedFlowType and DemandSetDataGroup use ReadXml, matching the WriteXml and
        ' GetXmlText calls WriteText uses for them; the others use LoadFromXml.
        If CurrentXmlNode IsNot Nothing Then _PermittedFlowType.ReadXml(CurrentXmlNode)
        CurrentXmlNode = sourceNode.SelectSingleNode("AllocationType")
        If CurrentXmlNode IsNot Nothing Then _AllocationType.LoadFromXml(CurrentXmlNode)
        CurrentXmlNode = sourceNode.SelectSingleNode("DisabledType")
        If CurrentXmlNode IsNot Nothing Then _DisabledType.LoadFromXml(CurrentXmlNode)
        CurrentXmlNode = sourceNode.SelectSingleNode("Percentage")
        If CurrentXmlNode IsNot Nothing Then _Percentage.LoadFromXml(CurrentXmlNode)
        CurrentXmlNode = sourceNode.SelectSingleNode("FixedFlow")
        If CurrentXmlNode IsNot Nothing Then _FixedFlow.LoadFromXml(CurrentXmlNode)
        CurrentXmlNode = sourceNode.SelectSingleNode("FixedFlowPCU")
        If CurrentXmlNode IsNot Nothing Then _FixedFlowPCU.LoadFromXml(CurrentXmlNode)
        CurrentXmlNode = sourceNode.SelectSingleNode("FixedFlowVeh")
        If CurrentXmlNode IsNot Nothing Then _FixedFlowVeh.LoadFromXml(CurrentXmlNode)
        CurrentXmlNode = sourceNode.SelectSingleNode("DemandSetDataGroup")
        If CurrentXmlNode IsNot Nothing Then _DemandSetDataGroup.ReadXml(CurrentXmlNode)

    End Sub

    'Save data from this class in XML format to saved file.
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' Holds each child's serialised text in turn; an empty result produces a self-closing tag
        ' instead of an open and close pair.
        Dim RawData As String

        'if not removed
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) = True Then

            ' When the permission check fails nothing is written, so on reload every child keeps
            ' the value it was constructed with.
            writer.WriteLine("<TramFlows>")

            'Permitted Flow Type
            RawData = PermittedFlowType.WriteXml()
            ' For example, a PermittedFlowType that serialises to "" is written as
            ' <PermittedFlowType/>, while any other text is wrapped between the open and close
            ' tags.
            If RawData = "" Then writer.Write("<PermittedFlowType/>") Else writer.Write("<PermittedFlowType>" & RawData & "</PermittedFlowType>")
            'Allocation Type
            RawData = AllocationType.SaveToXml()
            If RawData = "" Then writer.Write("<AllocationType/>") Else writer.Write("<AllocationType>" & RawData & "</AllocationType>")
            'Disabled Type
            RawData = DisabledType.SaveToXml()
            If RawData = "" Then writer.Write("<DisabledType/>") Else writer.Write("<DisabledType>" & RawData & "</DisabledType>")
            'Percentage (to be overwritten)
            RawData = Percentage.SaveToXml()
            If RawData = "" Then writer.Write("<Percentage/>") Else writer.Write("<Percentage>" & RawData & "</Percentage>")
            'Fixed Flow
            RawData = FixedFlow.ToXmlValue()
            ' Fixed flow values use ToXmlValue, while the enumeration and integer fields above use
            ' SaveToXml.
            If RawData = "" Then writer.Write("<FixedFlow/>") Else writer.Write("<FixedFlow>" & RawData & "</FixedFlow>")
            'Fixed Flow Percent (PCU)
            RawData = FixedFlowPCU.ToXmlValue()
            If RawData = "" Then writer.Write("<FixedFlowPCU/>") Else writer.Write("<FixedFlowPCU>" & RawData & "</FixedFlowPCU>")
            'Fixed Flow Percent (Veh)
            RawData = FixedFlowVeh.ToXmlValue()
            If RawData = "" Then writer.Write("<FixedFlowVeh/>") Else writer.Write("<FixedFlowVeh>" & RawData & "</FixedFlowVeh>")
            'Demand Set Tag
            RawData = DemandSetDataGroup.GetXmlText()
            If RawData = "" Then writer.Write("<DemandSetDataGroup/>") Else writer.Write("<DemandSetDataGroup>" & RawData & "</DemandSetDataGroup>")

            ' Children are written with Write on one line, and only this closing tag ends with a
            ' line break.
            writer.WriteLine("</TramFlows>")
        End If

    End Sub

    'Child items tell the parent that they require an update
    Private Sub OnChildDataChanged(ByVal item As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _PermittedFlowType.DataChangedEvent, _AllocationType.DataChangedEvent, _DisabledType.DataChangedEvent, _Percentage.DataChangedEvent, _FixedFlow.DataChangedEvent, _FixedFlowPCU.DataChangedEvent, _FixedFlowVeh.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
        ' Passes the original child item as sender, so listeners see which field changed rather
        ' than this container.
        RaiseEvent DataChangedEvent(item, e)
    End Sub


    '
    'All variables inside this class are allocated here
    '

    'Permitted flow type
    <CollectionItem(True, False)>
    Public ReadOnly Property PermittedFlowType() As BoolDataItem Implements IOdpathFlows.PermittedFlowType
        'variable return value
        Get
            PermittedFlowType = _PermittedFlowType
        End Get
    End Property

    ''' <summary>
    ''' WithEvents is needed for the Handles clause on OnChildDataChanged to bind to this field.
    ''' </summary>
    Private WithEvents _PermittedFlowType As BoolDataItem

    'Allocation type
    <CollectionItem(True, False)>
    Public ReadOnly Property AllocationType() As MetaEnumerationAllocationType Implements IOdpathFlows.AllocationType
        'variable return value
        Get
            AllocationType = _AllocationType
        End Get
    End Property

    Private WithEvents _AllocationType As MetaEnumerationAllocationType

    'Disabled Type
    <CollectionItem(True, False)>
    Public ReadOnly Property DisabledType() As DisabledTypeSetting Implements IOdpathFlows.DisabledType
        'variable return value
        Get
            DisabledType = _DisabledType
        End Get
    End Property

    Private WithEvents _DisabledType As DisabledTypeSetting

    'Percentage (to be overwritten)
    <CollectionItem(True, False)>
    Public ReadOnly Property Percentage() As IntNode Implements IOdpathFlows.Percentage
        'variable return value
        Get
            Percentage = _Percentage
        End Get
    End Property

    Private WithEvents _Percentage As IntNode

    'Fixed Flow
    <CollectionItem(True, False)>
    Public ReadOnly Property FixedFlow() As PcuFlowItem Implements IOdpathFlows.FixedFlow
        'variable return value
        Get
            FixedFlow = _FixedFlow
        End Get
    End Property

    Private WithEvents _FixedFlow As PcuFlowItem

    'Fixed Flow Percent (PCU)
    <CollectionItem(True, False)>
    Public ReadOnly Property FixedFlowPCU() As FlowPcuNode Implements IOdpathFlows.FixedFlowPCU
        'variable return value
        Get
            FixedFlowPCU = _FixedFlowPCU
        End Get
    End Property

    Private WithEvents _FixedFlowPCU As FlowPcuNode

    'Fixed Flow Percent (Veh)
    <CollectionItem(True, False)>
    Public ReadOnly Property FixedFlowVeh() As FlowNode Implements IOdpathFlows.FixedFlowVeh
        'variable return value
        Get
            FixedFlowVeh = _FixedFlowVeh
        End Get
    End Property

    Private WithEvents _FixedFlowVeh As FlowNode

    'Demand Set Tag
    <CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode Implements IOdpathFlows.DemandSetDataGroup
        'variable return value
        Get
            DemandSetDataGroup = _DemandSetDataGroup
        End Get
    End Property

    ''' <summary>
    ''' Last child: copied through AddChild, loaded with ReadXml and saved through GetXmlText,
    ''' unlike the value fields.
    ''' </summary>
    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

End Class
End Namespace
