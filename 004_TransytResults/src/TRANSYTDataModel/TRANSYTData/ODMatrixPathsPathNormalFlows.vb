' Holds the normal-flow settings of one OD matrix path as eight child data nodes: a permitted
' flag, allocation type, disabled type, percentage, three fixed-flow values and a demand set. Each
' child is created with this object as its owner. Its schema comes from the parent's "NormalFlows"
' schema or, when cloning, from the matching child of another instance. Every child's change event
' is funnelled into this object's single DataChangedEvent. Merge pairs the clone constructor with
' AddChild to make a value copy under a new parent. WriteXml pulls values from an XML node into
' the children, and WriteText emits a NormalFlows element to a stream when the schema is
' permitted.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' IOdpathFlows is satisfied by returning the class's own child nodes, so callers using the
''' interface touch the same instances that are serialised, copied and disposed here.
''' </summary>
Public Class ODMatrixPathsPathNormalFlows
    Implements IDisposable, IModelObject, IOdpathFlows

#Region "Data"

	''' <summary>
	''' Set by every constructor and cleared in Dispose, so Parent returns Nothing once the object
	''' is disposed.
	''' </summary>
	Private _Parent As ODMatrixPathsPath

#End Region ' Data

#Region "Events"

    ''' <summary>
    '''  event raised when collection item data changes
    ''' </summary>
    ''' <remarks></remarks>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region ' Events

#Region "Properties"

    ''' <summary>
    ''' Parent object.  The object that owns this collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Parent() As ODMatrixPathsPath
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Explicit interface implementation that exposes the same owner, typed as IModelObject, for
    ''' generic hierarchy traversal.
    ''' </summary>
    Private ReadOnly Property IParent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

	''' <summary>
	''' Assigned only during construction: looked up under the parent's schema, or shared with the
	''' instance being cloned.
	''' </summary>
	Private ReadOnly _Schema As SchemaElement

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
		Get
			Return _Schema
		End Get
	End Property

#End Region ' Properties

#Region "Children"

    ''' <summary>
    ''' Children are declared WithEvents so that ChildDataChanged handles their DataChangedEvent;
    ''' setting a field to Nothing in Dispose also unhooks that handler.
    ''' </summary>
    Private WithEvents _PermittedFlowType As BoolDataItem

    ''' <summary>
	''' Permitted type of normal flow.  NormalFlow
    ''' Schema details....
    ''' * Specification Status: Draft; FD allocation
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
        ''' <remarks></remarks>
    <CollectionItem(True, False)>
    Public ReadOnly Property PermittedFlowType() As BoolDataItem Implements IOdpathFlows.PermittedFlowType
        Get
			Return _PermittedFlowType
		End Get
	End Property

	' allocation 0, 1, 2 or 3, 4 = percentage
    Private WithEvents _AllocationType As MetaEnumerationAllocationType

    ''' <summary>
		''' select if this is a fixed flow or general proportion of parent flow.
    ''' Schema details....
    ''' * Specification Status: Draft; FD allocation
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
        ''' <remarks></remarks>
    <CollectionItem(True, False)>
    Public ReadOnly Property AllocationType() As MetaEnumerationAllocationType Implements IOdpathFlows.AllocationType
        Get
            Return _AllocationType
        End Get
    End Property

    Private WithEvents _DisabledType As DisabledTypeSetting
    ''' <summary>
		''' If disabled, what type of limitation on demand this disables.
    ''' Schema details....
    ''' * Specification Status: Draft; FD disabling
    ''' </summary>
    ''' <value>integer</value>
    ''' <returns>integer</returns>
        ''' <remarks></remarks>
    <CollectionItem(True, False)>
    Public ReadOnly Property DisabledType() As DisabledTypeSetting Implements IOdpathFlows.DisabledType
        Get
            Return _DisabledType
        End Get
    End Property

    Private WithEvents _Percentage As IntNode

    ''' <summary>
	''' %age of preceding normal flow governed by D200.  Not included for fixed flows.  normalflows
    ''' Schema details....
    ''' * Specification Status: Draft; FD allocation
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
        ''' <remarks></remarks>
    <CollectionItem(True, False)>
    Public ReadOnly Property Percentage() As IntNode Implements IOdpathFlows.Percentage
        Get
            Return _Percentage
        End Get
    End Property

    Private WithEvents _FixedFlow As PcuFlowItem
    ''' <summary>
    ''' Schema details....
    ''' * Specification Status: Draft; FD allocation
    ''' </summary>
    ''' <value>Double</value>
    ''' <returns>Double</returns>
        ''' <remarks></remarks>
    <CollectionItem(True, False)>
        Public ReadOnly Property FixedFlow() As PcuFlowItem Implements IOdpathFlows.FixedFlow
            Get
                Return _FixedFlow
            End Get
        End Property

    ''' <summary>
    ''' The fixed flow is held in three separate nodes (FixedFlow, FixedFlowPCU, FixedFlowVeh), each
    ''' created, copied, loaded and written on its own.
    ''' </summary>
    Private WithEvents _FixedFlowPCU As FlowPcuNode
    ''' <summary>
        ''' include in this use to show both pcu and veh - complicated.  Don't show - just send both variables.
    ''' Schema details....
    ''' * Specification Status: Draft
    ''' </summary>
    ''' <value>Double</value>
    ''' <returns>Double</returns>
        ''' <remarks></remarks>
    <CollectionItem(True, False)>
    Public ReadOnly Property FixedFlowPCU() As FlowPcuNode Implements IOdpathFlows.FixedFlowPCU
        Get
            Return _FixedFlowPCU
        End Get
    End Property

    Private WithEvents _FixedFlowVeh As FlowNode
    ''' <summary>
    ''' Schema details....
    ''' * Specification Status: Draft
    ''' </summary>
    ''' <value>Double</value>
    ''' <returns>Double</returns>
        ''' <remarks></remarks>
    <CollectionItem(True, False)>
    Public ReadOnly Property FixedFlowVeh() As FlowNode Implements IOdpathFlows.FixedFlowVeh
        Get
            Return _FixedFlowVeh
        End Get
    End Property

    ''' <summary>
    ''' This is the only child that AddChild merges through its own AddChild rather than CopyFrom,
    ''' and the only one not passed to InitializeFieldValue.
    ''' </summary>
    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    ''' <summary>
    ''' Schema details....
    ''' * Specification Status: Draft
    ''' </summary>
    ''' <value>id</value>
    ''' <returns>id</returns>
        ''' <remarks></remarks>
    <CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode Implements IOdpathFlows.DemandSetDataGroup
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

#End Region ' Children

#Region "Construction"

    ''' <summary>
    ''' Convenience overload that always applies default values to the children.
    ''' </summary>
    Public Sub New(ByVal parentIn As ODMatrixPathsPath)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Children are constructed by name against this object, so they exist before any default is
    ''' applied. With SetDefaults False, they keep whatever their own constructors set.
    ''' </summary>
    Public Sub New(ByVal parentIn As ODMatrixPathsPath, ByVal SetDefaults As Boolean)
		_Parent = parentIn
		' The parent's Schema is dereferenced here, so the parent must already have its schema
		' before this object is built.
		_Schema = _Parent.Schema.Children("NormalFlows")
        _PermittedFlowType = New BoolDataItem(Me, "PermittedFlowType")
        _AllocationType = New MetaEnumerationAllocationType(Me, "AllocationType")
        _DisabledType = New DisabledTypeSetting(Me, "DisabledType")
        _Percentage = New IntNode(Me, "Percentage")
        _FixedFlow = New PcuFlowItem(Me, "FixedFlow")
        _FixedFlowPCU = New FlowPcuNode(Me, "FixedFlowPCU")
        _FixedFlowVeh = New FlowNode(Me, "FixedFlowVeh")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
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
    ''' Copies only the schemas of itemToClone and its children, not their values; the values arrive
    ''' afterwards through AddChild, as Merge does.
    ''' </summary>
    Public Sub New(ByVal parentIn As ODMatrixPathsPath, ByVal itemToClone As ODMatrixPathsPathNormalFlows)
		_Parent = parentIn
        _Schema = itemToClone.Schema
        _PermittedFlowType = New BoolDataItem(Me, itemToClone._PermittedFlowType.Schema)
        _AllocationType = New MetaEnumerationAllocationType(Me, itemToClone._AllocationType.Schema)
        _DisabledType = New DisabledTypeSetting(Me, itemToClone._DisabledType.Schema)
        _Percentage = New IntNode(Me, itemToClone._Percentage.Schema)
        _FixedFlow = New PcuFlowItem(Me, itemToClone._FixedFlow.Schema)
        _FixedFlowPCU = New FlowPcuNode(Me, itemToClone._FixedFlowPCU.Schema)
        _FixedFlowVeh = New FlowNode(Me, itemToClone._FixedFlowVeh.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

#End Region ' Construction

#Region "Destruction"

    Private _IsDisposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Standard dispose pattern: with disposing True, each child is disposed and released, and the
    ''' parent link is dropped. A second call finds _IsDisposed set and skips the release block.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed Then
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
                _Parent = Nothing
            End If
        End If
        ' This is set outside both checks, so a call with disposing False still marks the object
        ' disposed without touching the children.
        _IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime that no finalizer needs to run for this instance, because cleanup has
        ' already happened.
        GC.SuppressFinalize(Me)
    End Sub

#End Region ' Destruction

#Region "Methods"

    ''' <summary>
    ''' Produces a copy owned by parentIn. The clone constructor reuses this object's schemas, then
    ''' AddChild copies each child's value into the clone. parentIn must be an ODMatrixPathsPath, or
    ''' the CType cast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) _
           As IModelObject Implements IModelObject.Merge
        Dim parentPath As ODMatrixPathsPath = CType(parentIn, ODMatrixPathsPath)
        Dim clone As New ODMatrixPathsPathNormalFlows(parentPath, Me)
        clone.AddChild(Me)
        Return clone
    End Function

    ''' <summary>
    ''' Despite the name, this overwrites this object's seven value children with those of item and
    ''' merges its demand set node. item must be an ODMatrixPathsPathNormalFlows, or the cast
    ''' throws.
    ''' </summary>
    Public Sub AddChild(ByVal item As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim source As ODMatrixPathsPathNormalFlows = CType(item, ODMatrixPathsPathNormalFlows)
        _PermittedFlowType.CopyFrom(source._PermittedFlowType)
        _AllocationType.CopyFrom(source._AllocationType)
        _DisabledType.CopyFrom(source._DisabledType)
        _Percentage.CopyFrom(source._Percentage)
        _FixedFlow.CopyFrom(source._FixedFlow)
        _FixedFlowPCU.CopyFrom(source._FixedFlowPCU)
        _FixedFlowVeh.CopyFrom(source._FixedFlowVeh)
        _DemandSetDataGroup.AddChild(source._DemandSetDataGroup)
	End Sub

    ''' <summary>
    ''' Re-raises any child's change with the original sender, so listeners on this node can tell
    ''' which field changed.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) _
            Handles _PermittedFlowType.DataChangedEvent, _AllocationType.DataChangedEvent,
                    _DisabledType.DataChangedEvent, _Percentage.DataChangedEvent,
                    _FixedFlow.DataChangedEvent, _FixedFlowPCU.DataChangedEvent,
                    _FixedFlowVeh.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region ' Methods

#Region "Serialisation"

    ''' <summary>
    ''' Reads rather than writes: each child is loaded from the element of the same name under
    ''' xmlNode. An element that is absent leaves that child's current value unchanged, so partial
    ''' XML only updates the fields it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

		' SelectSingleNode with a bare name matches only direct child elements of xmlNode, and
		' takes the first when there are duplicates.
		Dim permittedFlowTypeNode As XmlNode = xmlNode.SelectSingleNode("PermittedFlowType")
		If Not permittedFlowTypeNode Is Nothing Then
			_PermittedFlowType.ReadXml(permittedFlowTypeNode)
		End If

		Dim allocationTypeNode As XmlNode = xmlNode.SelectSingleNode("AllocationType")
		If Not allocationTypeNode Is Nothing Then
			_AllocationType.LoadFromXml(allocationTypeNode)
		End If

		Dim disabledTypeNode As XmlNode = xmlNode.SelectSingleNode("DisabledType")
		If Not disabledTypeNode Is Nothing Then
			_DisabledType.LoadFromXml(disabledTypeNode)
		End If

		Dim percentageNode As XmlNode = xmlNode.SelectSingleNode("Percentage")
		If Not percentageNode Is Nothing Then
			_Percentage.LoadFromXml(percentageNode)
		End If

		Dim fixedFlowNode As XmlNode = xmlNode.SelectSingleNode("FixedFlow")
		If Not fixedFlowNode Is Nothing Then
			_FixedFlow.LoadFromXml(fixedFlowNode)
		End If

        Dim FixedFlowPCUNode As XmlNode = xmlNode.SelectSingleNode("FixedFlowPCU")
        If Not FixedFlowPCUNode Is Nothing Then
            _FixedFlowPCU.LoadFromXml(FixedFlowPCUNode)
        End If

        Dim FixedflowvehNode As XmlNode = xmlNode.SelectSingleNode("FixedFlowVeh")
        If Not FixedflowvehNode Is Nothing Then
            _FixedFlowVeh.LoadFromXml(FixedflowvehNode)
        End If

        Dim demandsetdatagroupNode As XmlNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
        If Not demandsetdatagroupNode Is Nothing Then
            _DemandSetDataGroup.ReadXml(demandsetdatagroupNode)
        End If

	End Sub

    ''' <summary>
    ''' Emits the NormalFlows element as text, writing the children in a fixed order. Only the
    ''' opening and closing tags end with a line break, so all child elements sit on a single line
    ''' between them.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

		' When the checker rejects this schema, nothing at all is written, not even an empty
		' NormalFlows element.
		If (PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema)) Then
			streamWriter.WriteLine("<NormalFlows>")
            Dim text As String

            text = _PermittedFlowType.WriteXml()
            ' An empty value becomes a self-closing tag. For example, if Percentage's SaveToXml
            ' returns "" the output is "<Percentage/>", and if it returns "50" it is
            ' "<Percentage>50</Percentage>".
            If text = "" Then
                streamWriter.Write("<PermittedFlowType/>")
            Else
                streamWriter.Write("<PermittedFlowType>" + text + "</PermittedFlowType>")
            End If

            text = _AllocationType.SaveToXml()
            If text = "" Then
                streamWriter.Write("<AllocationType/>")
            Else
                streamWriter.Write("<AllocationType>" + text + "</AllocationType>")
            End If

            text = _DisabledType.SaveToXml()
            If text = "" Then
                streamWriter.Write("<DisabledType/>")
            Else
                streamWriter.Write("<DisabledType>" + text + "</DisabledType>")
            End If

            text = _Percentage.SaveToXml()
            If text = "" Then
                streamWriter.Write("<Percentage/>")
            Else
                streamWriter.Write("<Percentage>" + text + "</Percentage>")
            End If

            ' The flow nodes supply their text through ToXmlValue, while the enumeration and
            ' integer nodes above use SaveToXml. The text is inserted between the tags as
            ' returned.
            text = _FixedFlow.ToXmlValue()
            If text = "" Then
                streamWriter.Write("<FixedFlow/>")
            Else
                streamWriter.Write("<FixedFlow>" + text + "</FixedFlow>")
            End If

            text = _FixedFlowPCU.ToXmlValue()
            If text = "" Then
                streamWriter.Write("<FixedFlowPCU/>")
            Else
                streamWriter.Write("<FixedFlowPCU>" + text + "</FixedFlowPCU>")
            End If

            text = _FixedFlowVeh.ToXmlValue()
            If text = "" Then
                streamWriter.Write("<FixedFlowVeh/>")
            Else
                streamWriter.Write("<FixedFlowVeh>" + text + "</FixedFlowVeh>")
            End If

            ' The demand set contributes its text through GetXmlText, which goes through the same
            ' empty-versus-wrapped rule as the other children.
            text = _DemandSetDataGroup.GetXmlText()
            If text = "" Then
                streamWriter.Write("<DemandSetDataGroup/>")
            Else
                streamWriter.Write("<DemandSetDataGroup>" + text + "</DemandSetDataGroup>")
            End If
            ' The closing tag is written only inside the permitted branch, so it always pairs with
            ' the opening tag.
            streamWriter.WriteLine("</NormalFlows>")
        End If

	End Sub


#End Region ' Serialisation

End Class
End Namespace
