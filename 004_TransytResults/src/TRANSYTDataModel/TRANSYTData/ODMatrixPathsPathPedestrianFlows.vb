' Holds the pedestrian flow settings of one OD matrix path as a node in a schema-driven data model
' tree, owning eight child value nodes that are each bound to this node. The first two
' constructors build the children from the parent's "PedestrianFlows" schema and can fill seven of
' them with defaults, while the clone constructor reuses another instance's schemas without
' copying values. Merge pairs the clone constructor with AddChild to make a value copy under a new
' parent. Change events from every child are funnelled through one handler and re-raised as this
' node's own DataChangedEvent. WriteXml loads child values from elements of a given XML node, and
' WriteText writes them out as tagged text, but only when the schema is permitted.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
Public Class ODMatrixPathsPathPedestrianFlows
    Implements IDisposable, IModelObject, IOdpathFlows

    ''' <summary>
    ''' Raised only by DataChangeHandler, which forwards the original child as sender, so listeners
    ''' see which child changed rather than this node.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private objparent As ODMatrixPathsPath
    Public ReadOnly Property Parent() As ODMatrixPathsPath
        Get
            Return objparent
        End Get
    End Property
    ''' <summary>
    ''' Private implementation of IHierarchyNode.Parent that returns the same object as Parent,
    ''' typed as IModelObject, so interface callers can walk up the tree without a second public
    ''' member.
    ''' </summary>
    Private ReadOnly Property myParent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return objparent
        End Get
    End Property


    ''' <summary>
    ''' Assigned once in a constructor, either looked up from the parent's schema or shared with the
    ''' clone source, and never changed afterwards.
    ''' </summary>
    Private ReadOnly readonly_schemaObject As SchemaElement

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return readonly_schemaObject
        End Get
    End Property

    ''' <summary>
    ''' Each child field is declared WithEvents so the Handles clause on DataChangeHandler attaches
    ''' to whatever instance the field holds; setting a field to Nothing in Dispose also detaches
    ''' the handler.
    ''' </summary>
    Private WithEvents _PermittedFlowType As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property PermittedFlowType() As BoolDataItem Implements IOdpathFlows.PermittedFlowType
        Get
            Return _PermittedFlowType
        End Get
    End Property

    Private WithEvents _AllocationType As MetaEnumerationAllocationType

    <CollectionItem(True, False)>
    Public ReadOnly Property AllocationType() As MetaEnumerationAllocationType Implements IOdpathFlows.AllocationType
        Get
            Return _AllocationType
        End Get
    End Property

    Private WithEvents _DisabledType As DisabledTypeSetting

    <CollectionItem(True, False)>
    Public ReadOnly Property DisabledType() As DisabledTypeSetting Implements IOdpathFlows.DisabledType
        Get
            Return _DisabledType
        End Get
    End Property

    Private WithEvents _Percentage As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property Percentage() As IntNode Implements IOdpathFlows.Percentage
        Get
            Return _Percentage
        End Get
    End Property

    Private WithEvents _FixedFlow As PcuFlowItem

    <CollectionItem(True, False)>
    Public ReadOnly Property FixedFlow() As PcuFlowItem Implements IOdpathFlows.FixedFlow
        Get
            Return _FixedFlow
        End Get
    End Property

    Private WithEvents _FixedFlowPCU As FlowPcuNode

    <CollectionItem(True, False)>
    Public ReadOnly Property FixedFlowPCU() As FlowPcuNode Implements IOdpathFlows.FixedFlowPCU
        Get
            Return _FixedFlowPCU
        End Get
    End Property

    Private WithEvents _FixedFlowVeh As FlowNode

    <CollectionItem(True, False)>
    Public ReadOnly Property FixedFlowVeh() As FlowNode Implements IOdpathFlows.FixedFlowVeh
        Get
            Return _FixedFlowVeh
        End Get
    End Property

    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

    <CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode Implements IOdpathFlows.DemandSetDataGroup
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

    ''' <summary>
    ''' Convenience constructor that always applies defaults.
    ''' </summary>
    Sub New(parentIn As ODMatrixPathsPath)
        Me.New(parentIn, True)

    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing and its schema must have a "PedestrianFlows" child, because
    ''' both are read before any child exists. Pass SetDefaults False when values will be loaded
    ''' straight afterwards, so the defaults are not written only to be overwritten.
    ''' </summary>
    Sub New(parentIn As ODMatrixPathsPath, SetDefaults As Boolean)
        objparent = parentIn

        ' Set up Schema Object
        readonly_schemaObject = objparent.Schema.Children("PedestrianFlows")

        ' Create Child Objects
        _PermittedFlowType = New BoolDataItem(Me, "PermittedFlowType")
        ' Each child is passed Me as its owner, which is how a child's DataChangedEvent reaches
        ' this node's handler.
        _AllocationType = New MetaEnumerationAllocationType(Me, "AllocationType")
        _DisabledType = New DisabledTypeSetting(Me, "DisabledType")
        _Percentage = New IntNode(Me, "Percentage")
        _FixedFlow = New PcuFlowItem(Me, "FixedFlow")
        _FixedFlowPCU = New FlowPcuNode(Me, "FixedFlowPCU")
        _FixedFlowVeh = New FlowNode(Me, "FixedFlowVeh")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

        ' DemandSetDataGroup is not passed to InitializeFieldValue, so it keeps the state its constructor
        ' gives it.
        If SetDefaults Then
            ' Set Defaults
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
    ''' Creates children with the same schema objects as itemToClone but copies none of their
    ''' values; callers such as Merge must follow it with AddChild to fill them in. The parent is
    ''' not read here, so parentIn is only stored.
    ''' </summary>
    Sub New(parentIn As ODMatrixPathsPath, itemToClone As ODMatrixPathsPathPedestrianFlows)
        objparent = parentIn

        ' Set up Schema Object
        readonly_schemaObject = itemToClone.Schema

        ' Create Child Objects
        _PermittedFlowType = New BoolDataItem(Me, itemToClone._PermittedFlowType.Schema)
        _AllocationType = New MetaEnumerationAllocationType(Me, itemToClone._AllocationType.Schema)
        _DisabledType = New DisabledTypeSetting(Me, itemToClone._DisabledType.Schema)
        _Percentage = New IntNode(Me, itemToClone._Percentage.Schema)
        _FixedFlow = New PcuFlowItem(Me, itemToClone._FixedFlow.Schema)
        _FixedFlowPCU = New FlowPcuNode(Me, itemToClone._FixedFlowPCU.Schema)
        _FixedFlowVeh = New FlowNode(Me, itemToClone._FixedFlowVeh.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' The disposing flag only decides whether children are freed; disposedValue is set either way,
    ''' so after a call with False a later Dispose() frees nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If (Not Me.disposedValue) Then
            If (disposing) Then

                ' Free other state (managed objects).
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
                objparent = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' parentIn must be an ODMatrixPathsPath or the CType throws InvalidCastException. The result
    ''' is a new node under parentIn holding copies of this node's values, while this node is left
    ''' unchanged.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        Dim newIODmatrixPaths As New ODMatrixPathsPathPedestrianFlows(CType(parentIn, ODMatrixPathsPath), Me)
        newIODmatrixPaths.AddChild(Me)
        Return newIODmatrixPaths

    End Function

    ''' <summary>
    ''' item must be an ODMatrixPathsPathPedestrianFlows or the cast throws. Seven children copy
    ''' their values with CopyFrom, but the demand set group is handed to its own AddChild, so how
    ''' its contents combine is left to that type.
    ''' </summary>
    Public Sub AddChild(ByVal item As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim copyFroIODmatrixPaths As ODMatrixPathsPathPedestrianFlows = CType(item, ODMatrixPathsPathPedestrianFlows)

        _PermittedFlowType.CopyFrom(copyFroIODmatrixPaths._PermittedFlowType)
        _AllocationType.CopyFrom(copyFroIODmatrixPaths._AllocationType)
        _DisabledType.CopyFrom(copyFroIODmatrixPaths._DisabledType)
        _Percentage.CopyFrom(copyFroIODmatrixPaths._Percentage)
        _FixedFlow.CopyFrom(copyFroIODmatrixPaths._FixedFlow)
        _FixedFlowPCU.CopyFrom(copyFroIODmatrixPaths._FixedFlowPCU)
        _FixedFlowVeh.CopyFrom(copyFroIODmatrixPaths._FixedFlowVeh)
        _DemandSetDataGroup.AddChild(copyFroIODmatrixPaths._DemandSetDataGroup)

    End Sub

    ''' <summary>
    ''' Despite the name, this reads from xmlNode into the children. Each element is looked up by
    ''' name directly under xmlNode, and a missing element leaves that child's current value
    ''' untouched, so a partial node updates only the fields it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

        Dim ndPermittedFlowType As XmlNode = xmlNode.SelectSingleNode("PermittedFlowType")
        ' PermittedFlowType and DemandSetDataGroup load through ReadXml, while the other children
        ' use LoadFromXml.
        If Not ndPermittedFlowType Is Nothing Then _PermittedFlowType.ReadXml(ndPermittedFlowType)
        Dim ndAllocationType As XmlNode = xmlNode.SelectSingleNode("AllocationType")
        If Not ndAllocationType Is Nothing Then _AllocationType.LoadFromXml(ndAllocationType)
        Dim ndDisabledType As XmlNode = xmlNode.SelectSingleNode("DisabledType")
        If Not ndDisabledType Is Nothing Then _DisabledType.LoadFromXml(ndDisabledType)
        Dim ndPercentage As XmlNode = xmlNode.SelectSingleNode("Percentage")
        If Not ndPercentage Is Nothing Then _Percentage.LoadFromXml(ndPercentage)
        Dim ndFixedFlow As XmlNode = xmlNode.SelectSingleNode("FixedFlow")
        If Not ndFixedFlow Is Nothing Then _FixedFlow.LoadFromXml(ndFixedFlow)
        Dim ndFixedFlowPCU As XmlNode = xmlNode.SelectSingleNode("FixedFlowPCU")
        If Not ndFixedFlowPCU Is Nothing Then _FixedFlowPCU.LoadFromXml(ndFixedFlowPCU)
        Dim ndFixedFlowVeh As XmlNode = xmlNode.SelectSingleNode("FixedFlowVeh")
        If Not ndFixedFlowVeh Is Nothing Then _FixedFlowVeh.LoadFromXml(ndFixedFlowVeh)
        Dim ndDemandSetDataGroup As XmlNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
        If Not ndDemandSetDataGroup Is Nothing Then _DemandSetDataGroup.ReadXml(ndDemandSetDataGroup)
    End Sub

    ''' <summary>
    ''' Writes nothing at all when PermittedTrafficChecker rejects this schema. Otherwise the
    ''' opening and closing PedestrianFlows tags each end with a line break, while the eight child
    ''' elements are written back to back on one line in the same order WriteXml reads them.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then
            streamWriter.WriteLine("<PedestrianFlows>")
            Dim data As String
            data = _PermittedFlowType.WriteXml()
            ' In Visual Basic, Nothing compares equal to "", so a child returning either an empty
            ' string or Nothing gives a self-closing element. For example, a Percentage text of
            ' "50" writes <Percentage>50</Percentage>, and an empty one writes <Percentage/>.
            If data = "" Then
                streamWriter.Write("<PermittedFlowType/>")
            Else
                streamWriter.Write("<PermittedFlowType>" & data & "</PermittedFlowType>")
            End If
            data = _AllocationType.SaveToXml()
            If data = "" Then
                streamWriter.Write("<AllocationType/>")
            Else
                streamWriter.Write("<AllocationType>" & data & "</AllocationType>")
            End If
            data = _DisabledType.SaveToXml()
            If data = "" Then
                streamWriter.Write("<DisabledType/>")
            Else
                streamWriter.Write("<DisabledType>" & data & "</DisabledType>")
            End If
            data = _Percentage.SaveToXml()
            If data = "" Then
                streamWriter.Write("<Percentage/>")
            Else
                streamWriter.Write("<Percentage>" & data & "</Percentage>")
            End If
            data = _FixedFlow.ToXmlValue()
            If data = "" Then
                streamWriter.Write("<FixedFlow/>")
            Else
                streamWriter.Write("<FixedFlow>" & data & "</FixedFlow>")
            End If
            data = _FixedFlowPCU.ToXmlValue()
            If data = "" Then
                streamWriter.Write("<FixedFlowPCU/>")
            Else
                streamWriter.Write("<FixedFlowPCU>" & data & "</FixedFlowPCU>")
            End If
            data = _FixedFlowVeh.ToXmlValue()
            If data = "" Then
                streamWriter.Write("<FixedFlowVeh/>")
            Else
                streamWriter.Write("<FixedFlowVeh>" & data & "</FixedFlowVeh>")
            End If
            ' The demand set group writes its own inner text through GetXmlText; this method only
            ' wraps the result in DemandSetDataGroup tags.
            data = _DemandSetDataGroup.GetXmlText()
            If data = "" Then
                streamWriter.Write("<DemandSetDataGroup/>")
            Else
                streamWriter.Write("<DemandSetDataGroup>" & data & "</DemandSetDataGroup>")
            End If

            streamWriter.WriteLine("</PedestrianFlows>")
        End If

    End Sub

    ''' <summary>
    ''' A single handler serves all eight children, so a new child field must be added to this
    ''' Handles list for its changes to propagate upward.
    ''' </summary>
    Private Sub DataChangeHandler(ByVal sender As IHierarchyNode, ByVal eventRecord As IDataChangeArgs) Handles _PermittedFlowType.DataChangedEvent, _AllocationType.DataChangedEvent, _DisabledType.DataChangedEvent, _Percentage.DataChangedEvent, _FixedFlow.DataChangedEvent, _FixedFlowPCU.DataChangedEvent, _FixedFlowVeh.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent

        RaiseEvent DataChangedEvent(sender, eventRecord)

    End Sub

End Class
End Namespace
