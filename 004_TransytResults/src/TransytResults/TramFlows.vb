' Holds the tram flow settings for one assignment matrix path as a set of typed child data nodes,
' each tied back to this object as its owner. Constructors either build fresh children from the
' parent's schema, optionally setting default values, or build empty children that reuse another
' instance's schemas. Merge and AddChild then copy values across. Values load from an XML node and
' are written out as text. Change events raised by any child are passed on through this object's
' own DataChangedEvent.
Option Strict Off

Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel
Imports System.IO

Namespace TransytResults
Public Class TramFlows
    Implements IDisposable, IModelObject, IOdpathFlows
    ''' <summary>
    ''' Raised only by ChildTypeChangedHandler, which forwards the child's own Sender and arguments,
    ''' so subscribers can tell which child changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Fixed at construction. It is either the parent schema's "TramFlows" child or the schema of
    ''' the instance being cloned.
    ''' </summary>
    Private ReadOnly _schema As SchemaElement

    Public ReadOnly Property Parent() As AssignmentMatrixPathsPath
        Get
            Return _parent
        End Get
    End Property
    Private _parent As AssignmentMatrixPathsPath
    ''' <summary>
    ''' Exposes the same parent through IHierarchyNode under a private name, so the public Parent
    ''' property can keep its strongly typed return.
    ''' </summary>
    Private ReadOnly Property ParentNode() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

    ''' <summary>
    ''' Every child field is declared WithEvents so ChildTypeChangedHandler can subscribe to it.
    ''' Assigning Nothing to such a field, as Dispose does, also removes that handler from the old
    ''' object.
    ''' </summary>
    Private WithEvents _PermittedFlowType As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property PermittedFlowType As BoolDataItem Implements IOdpathFlows.PermittedFlowType
        Get
            Return _PermittedFlowType
        End Get
    End Property

    Private WithEvents _AllocationType As MetaEnumerationAllocationType
    <CollectionItem(True, False)> Public ReadOnly Property AllocationType As MetaEnumerationAllocationType Implements IOdpathFlows.AllocationType
        Get
            Return _AllocationType
        End Get
    End Property

    Private WithEvents _DisabledType As DisabledTypeSetting
    <CollectionItem(True, False)> Public ReadOnly Property DisabledType As DisabledTypeSetting Implements IOdpathFlows.DisabledType
        Get
            Return _DisabledType
        End Get
    End Property

    Private WithEvents _Percentage As IntNode
    <CollectionItem(True, False)> Public ReadOnly Property Percentage As IntNode Implements IOdpathFlows.Percentage
        Get
            Return _Percentage
        End Get
    End Property

    Private WithEvents _FixedFlow As PcuFlowItem
    <CollectionItem(True, False)> Public ReadOnly Property FixedFlow As PcuFlowItem Implements IOdpathFlows.FixedFlow
        Get
            Return _FixedFlow
        End Get
    End Property

    Private WithEvents _FixedFlowPCU As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property FixedFlowPCU As FlowPcuNode Implements IOdpathFlows.FixedFlowPCU
        Get
            Return _FixedFlowPCU
        End Get
    End Property

    Private WithEvents _FixedFlowVeh As FlowNode
    <CollectionItem(True, False)> Public ReadOnly Property FixedFlowVeh As FlowNode Implements IOdpathFlows.FixedFlowVeh
        Get
            Return _FixedFlowVeh
        End Get
    End Property

    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <CollectionItem(True, False)> Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode Implements IOdpathFlows.DemandSetDataGroup
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

    Public Sub New(ByVal parentIn As AssignmentMatrixPathsPath)
        ' Delegates with SetDefaults True, so callers who just need a fresh instance get
        ' initialized field values.
        Me.New(parentIn, True)
    End Sub

    ' This is used if we want to start with a blank or default - we then copy from another XElement that does actually have data
    Public Sub New(ByVal parentIn As AssignmentMatrixPathsPath, ByVal SetDefaults As Boolean)
        _parent = parentIn
        ' Uses _parent, so the parent must be assigned on the line before. The child nodes below
        ' are named to match their element names in WriteText and WriteXml.
        _schema = _parent.Schema.Children("TramFlows")
        _PermittedFlowType = New BoolDataItem(DirectCast(Me, IModelObject), "PermittedFlowType")
        _AllocationType = New MetaEnumerationAllocationType(DirectCast(Me, IModelObject), "AllocationType")
        _DisabledType = New DisabledTypeSetting(DirectCast(Me, IModelObject), "DisabledType")
        _Percentage = New IntNode(DirectCast(Me, IModelObject), "Percentage")
        _FixedFlow = New PcuFlowItem(DirectCast(Me, IModelObject), "FixedFlow")
        _FixedFlowPCU = New FlowPcuNode(DirectCast(Me, IModelObject), "FixedFlowPCU")
        _FixedFlowVeh = New FlowNode(DirectCast(Me, IModelObject), "FixedFlowVeh")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(DirectCast(Me, IModelObject), "DemandSetDataGroup")
        ' Only the seven value fields are initialized here. The demand set group keeps whatever
        ' state its constructor gave it.
        If SetDefaults = True Then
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
    ''' Builds children that share the source item's schemas but copies none of their values. Merge
    ''' relies on AddChild to fill them afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As AssignmentMatrixPathsPath, ByVal itemToClone As TramFlows)
        _parent = parentIn
        _schema = itemToClone.Schema
        _PermittedFlowType = New BoolDataItem(DirectCast(Me, IModelObject), itemToClone._PermittedFlowType.Schema)
        _AllocationType = New MetaEnumerationAllocationType(DirectCast(Me, IModelObject), itemToClone._AllocationType.Schema)
        _DisabledType = New DisabledTypeSetting(DirectCast(Me, IModelObject), itemToClone._DisabledType.Schema)
        _Percentage = New IntNode(DirectCast(Me, IModelObject), itemToClone._Percentage.Schema)
        _FixedFlow = New PcuFlowItem(DirectCast(Me, IModelObject), itemToClone._FixedFlow.Schema)
        _FixedFlowPCU = New FlowPcuNode(DirectCast(Me, IModelObject), itemToClone._FixedFlowPCU.Schema)
        _FixedFlowVeh = New FlowNode(DirectCast(Me, IModelObject), itemToClone._FixedFlowVeh.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(DirectCast(Me, IModelObject), itemToClone._DemandSetDataGroup.Schema)
    End Sub

    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' The clone constructor must run first so every child exists before AddChild copies into
        ' it. The result belongs to newParent, which must be an AssignmentMatrixPathsPath or
        ' DirectCast throws.
        Dim newItem As TramFlows = New TramFlows(DirectCast(newParent, AssignmentMatrixPathsPath), Me)
        newItem.AddChild(Me)
        Return newItem
    End Function

    Public Sub AddChild(ByVal x As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' DirectCast throws InvalidCastException if x is not a TramFlows. Children are copied one
        ' by one into this instance's own nodes, so ownership stays with this object.
        Dim itemToCopy As TramFlows = DirectCast(x, TramFlows)
        _PermittedFlowType.CopyFrom(itemToCopy._PermittedFlowType)
        _AllocationType.CopyFrom(itemToCopy._AllocationType)
        _DisabledType.CopyFrom(itemToCopy._DisabledType)
        _Percentage.CopyFrom(itemToCopy._Percentage)
        _FixedFlow.CopyFrom(itemToCopy._FixedFlow)
        _FixedFlowPCU.CopyFrom(itemToCopy._FixedFlowPCU)
        _FixedFlowVeh.CopyFrom(itemToCopy._FixedFlowVeh)
        ' The demand set group is merged through its own AddChild rather than copied with
        ' CopyFrom.
        _DemandSetDataGroup.AddChild(itemToCopy._DemandSetDataGroup)
    End Sub

    ''' <summary>
    ''' Despite its name, this loads values from the child elements of rootNode into this object's
    ''' nodes.
    ''' </summary>
    Public Sub WriteXml(ByVal rootNode As Xml.XmlNode) Implements IModelObject.WriteXml
        Dim Node As Xml.XmlNode
        Node = rootNode.SelectSingleNode("PermittedFlowType")
        ' A missing element leaves that field's current value untouched. This means a partial node
        ' only overrides the fields it contains.
        If Not Node Is Nothing Then _PermittedFlowType.ReadXml(Node)
        Node = rootNode.SelectSingleNode("AllocationType")
        If Not Node Is Nothing Then _AllocationType.LoadFromXml(Node)
        Node = rootNode.SelectSingleNode("DisabledType")
        If Not Node Is Nothing Then _DisabledType.LoadFromXml(Node)
        Node = rootNode.SelectSingleNode("Percentage")
        If Not Node Is Nothing Then _Percentage.LoadFromXml(Node)
        Node = rootNode.SelectSingleNode("FixedFlow")
        If Not Node Is Nothing Then _FixedFlow.LoadFromXml(Node)
        Node = rootNode.SelectSingleNode("FixedFlowPCU")
        If Not Node Is Nothing Then _FixedFlowPCU.LoadFromXml(Node)
        Node = rootNode.SelectSingleNode("FixedFlowVeh")
        If Not Node Is Nothing Then _FixedFlowVeh.LoadFromXml(Node)
        Node = rootNode.SelectSingleNode("DemandSetDataGroup")
        If Not Node Is Nothing Then _DemandSetDataGroup.ReadXml(Node)
    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' Nothing at all is written, not even the wrapper element, unless PermittedTrafficChecker
        ' allows this schema for this object.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            Dim temp As String
            ' Opening and closing tags end with a line break, while each field is written inline.
            ' For example, a Percentage of 50 gives "<Percentage>50</Percentage>" and an empty
            ' value gives "<Percentage/>".
            writer.WriteLine("<TramFlows>")
            temp = _PermittedFlowType.WriteXml()
            If temp = "" Then
                writer.Write("<PermittedFlowType/>")
            Else
                writer.Write("<PermittedFlowType>" & temp & "</PermittedFlowType>")
            End If
            temp = _AllocationType.SaveToXml()
            If temp = "" Then
                writer.Write("<AllocationType/>")
            Else
                writer.Write("<AllocationType>" & temp & "</AllocationType>")
            End If
            temp = _DisabledType.SaveToXml()
            If temp = "" Then
                writer.Write("<DisabledType/>")
            Else
                writer.Write("<DisabledType>" & temp & "</DisabledType>")
            End If
            temp = _Percentage.SaveToXml()
            If temp = "" Then
                writer.Write("<Percentage/>")
            Else
                writer.Write("<Percentage>" & temp & "</Percentage>")
            End If
            ' The three flow fields serialize through ToXmlValue, unlike the Save/WriteXml calls
            ' used above. The same empty-string rule picks the self-closing tag.
            temp = _FixedFlow.ToXmlValue()
            If temp = "" Then
                writer.Write("<FixedFlow/>")
            Else
                writer.Write("<FixedFlow>" & temp & "</FixedFlow>")
            End If
            temp = _FixedFlowPCU.ToXmlValue()
            If temp = "" Then
                writer.Write("<FixedFlowPCU/>")
            Else
                writer.Write("<FixedFlowPCU>" & temp & "</FixedFlowPCU>")
            End If
            temp = _FixedFlowVeh.ToXmlValue()
            If temp = "" Then
                writer.Write("<FixedFlowVeh/>")
            Else
                writer.Write("<FixedFlowVeh>" & temp & "</FixedFlowVeh>")
            End If
            ' The demand set group supplies its inner XML text, which is wrapped the same way as
            ' the scalar fields.
            temp = _DemandSetDataGroup.GetXmlText()
            If temp = "" Then
                writer.Write("<DemandSetDataGroup/>")
            Else
                writer.Write("<DemandSetDataGroup>" & temp & "</DemandSetDataGroup>")
            End If
            writer.WriteLine("</TramFlows>")
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Guards against a second call disposing children that are already Nothing, which would
        ' throw NullReferenceException.
        If Not Me.disposedValue Then
            If disposing Then
                _PermittedFlowType.Dispose()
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
                ' Clearing the parent reference means Parent returns Nothing after disposal.
                _parent = Nothing
            End If
        End If
        ' Set even when disposing is False, so IsDisposed reports True after any call.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Disposal is already complete, so finalization is skipped.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Handles every child's DataChangedEvent. Because the original Sender is passed on unchanged,
    ''' listeners above see the child node itself rather than this TramFlows.
    ''' </summary>
    Private Sub ChildTypeChangedHandler(ByVal Sender As IHierarchyNode, ByVal changedEventArgs As IDataChangeArgs) Handles _PermittedFlowType.DataChangedEvent, _AllocationType.DataChangedEvent, _DisabledType.DataChangedEvent, _Percentage.DataChangedEvent, _FixedFlow.DataChangedEvent, _FixedFlowPCU.DataChangedEvent, _FixedFlowVeh.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
        ' Report back to any subscriber that these tram flows have been modified
        RaiseEvent DataChangedEvent(Sender, changedEventArgs)
    End Sub

End Class

End Namespace
