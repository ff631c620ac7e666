' Holds the pedestrian flow settings of one assignment matrix path as eight child data items. Each
' item is created with this object as owner, and gets its schema either by name or from the
' matching item of another instance. Every item's DataChangedEvent is re-raised unchanged by
' OnChildDataChanged, so edits become visible outside. Copies are made in two steps: the cloning
' constructor builds empty items on the source's schemas, then AddChild pulls the values across,
' which is how Merge works. WriteXml loads values from child elements of a node, WriteText emits
' them as tagged text, and Dispose releases the items and drops the parent.
Namespace TransytResults
Public Class PedestrianFlows
Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IOdpathFlows

    ''' <summary>
    ''' Raised from OnChildDataChanged with the child's own sender and arguments, so listeners see
    ''' which item changed rather than this object.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Strongly typed owner, set by every constructor and cleared to Nothing by Dispose, so Parent
    ''' returns Nothing after disposal.
    ''' </summary>
    Private _parent As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath
    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent through the IHierarchyNode contract, typed as IModelObject; it is
    ''' private so callers of the class itself get the strongly typed Parent.
    ''' </summary>
    Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Fixed at construction: the normal constructors look up the child keyed "PedestrianFlows"
    ''' under the parent's schema, while the cloning constructor reuses the source object's schema.
    ''' </summary>
    Private ReadOnly _schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

    ''' <summary>
    ''' Delegates with SetDefaults True, so seven of the eight items receive their initial field
    ''' values.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its schema is read straight away. With SetDefaults
    ''' False the items stay as their constructors left them. DemandSetDataGroup never gets
    ''' InitializeFieldValue, even when SetDefaults is True.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath, ByVal SetDefaults As Boolean)
        _parent = parentIn
        ' The schema must be resolved before any item is built, which is why parentIn has to be
        ' assigned first; each item is then created with Me as owner and its key name.
        _schema = _parent.Schema.Children.Item("PedestrianFlows")
        _PermittedFlowType = New DataTypes.BoolDataItem(Me, "PermittedFlowType")
        _AllocationType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType(Me, "AllocationType")
        _DisabledType = New DisabledTypeSetting(Me, "DisabledType")
        _Percentage = New DataTypes.IntNode(Me, "Percentage")
        _FixedFlow = New DataTypes.PcuFlowItem(Me, "FixedFlow")
        _FixedFlowPCU = New DataTypes.FlowPcuNode(Me, "FixedFlowPCU")
        _FixedFlowVeh = New DataTypes.FlowNode(Me, "FixedFlowVeh")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        ' Each call fills in one item's starting value; with SetDefaults False this whole block is
        ' skipped.
        If SetDefaults Then
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PermittedFlowType)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllocationType)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisabledType)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Percentage)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlow)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlowPCU)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FixedFlowVeh)
        End If
    End Sub

    ''' <summary>
    ''' Builds fresh items that take their schemas from itemToClone but copies no values and runs no
    ''' defaults; values are filled afterwards by AddChild, as Merge does. itemToClone must not be
    ''' disposed, because Dispose sets its item fields to Nothing and reading their Schema would
    ''' then throw.
    ''' </summary>
    Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath, itemToClone As PedestrianFlows)
        ' The new object is attached to parentIn rather than to itemToClone's parent, so a copy
        ' can be placed under a different path.
        _parent = parentIn
        _schema = itemToClone.Schema
        _PermittedFlowType = New DataTypes.BoolDataItem(Me, itemToClone._PermittedFlowType.Schema)
        _AllocationType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType(Me, itemToClone._AllocationType.Schema)
        _DisabledType = New DisabledTypeSetting(Me, itemToClone._DisabledType.Schema)
        _Percentage = New DataTypes.IntNode(Me, itemToClone._Percentage.Schema)
        _FixedFlow = New DataTypes.PcuFlowItem(Me, itemToClone._FixedFlow.Schema)
        _FixedFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._FixedFlowPCU.Schema)
        _FixedFlowVeh = New DataTypes.FlowNode(Me, itemToClone._FixedFlowVeh.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

    ''' <summary>
    ''' Set by Dispose(Boolean) on every call, including the disposing False path where no items are
    ''' released.
    ''' </summary>
    Dim _isDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clause on OnChildDataChanged subscribe automatically, and
    ''' assigning Nothing in Dispose detaches that handler again; the same holds for the seven item
    ''' fields below.
    ''' </summary>
    Private WithEvents _PermittedFlowType As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property PermittedFlowType() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.PermittedFlowType
        Get
            Return _PermittedFlowType
        End Get
    End Property

    Private WithEvents _AllocationType As TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AllocationType() As TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.AllocationType
        Get
            Return _AllocationType
        End Get
    End Property

    Private WithEvents _DisabledType As DisabledTypeSetting
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DisabledType() As DisabledTypeSetting Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.DisabledType
        Get
            Return _DisabledType
        End Get
    End Property

    Private WithEvents _Percentage As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Percentage() As DataTypes.IntNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.Percentage
        Get
            Return _Percentage
        End Get
    End Property

    Private WithEvents _FixedFlow As DataTypes.PcuFlowItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FixedFlow() As DataTypes.PcuFlowItem Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.FixedFlow
        Get
            Return _FixedFlow
        End Get
    End Property

    Private WithEvents _FixedFlowPCU As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FixedFlowPCU() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.FixedFlowPCU
        Get
            Return _FixedFlowPCU
        End Get
    End Property

    Private WithEvents _FixedFlowVeh As DataTypes.FlowNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FixedFlowVeh() As DataTypes.FlowNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.FixedFlowVeh
        Get
            Return _FixedFlowVeh
        End Get
    End Property

    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.DemandSetDataGroup
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

    ''' <summary>
    ''' The guard makes repeated calls harmless. The first call with disposing True disposes each
    ''' item and clears the fields and the parent. A later call finds _isDisposed already True and
    ''' only sets it again. With disposing False nothing is released, but the object is still marked
    ''' disposed.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not _isDisposed Then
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
                _parent = Nothing
            End If
        End If
        _isDisposed = True
    End Sub

    ''' <summary>
    ''' SuppressFinalize tells the runtime that no finalization pass is needed once this managed
    ''' cleanup has run.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new copy under parentObject and leaves this instance untouched. parentObject must
    ''' be an AssignmentMatrixPathsPath, otherwise CType throws InvalidCastException. The copy
    ''' starts from the cloning constructor and is then filled from this object through AddChild.
    ''' </summary>
    Public Function Merge(parentObject As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim h1 As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath = CType(parentObject, TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath)
        Dim newFlows As New PedestrianFlows(h1, Me)
        newFlows.AddChild(Me)
        Return newFlows
    End Function

    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' source must be a PedestrianFlows, or CType throws. Seven items are overwritten with
        ' CopyFrom, while the demand set group is handed to its own AddChild, so how it combines
        ' is decided by that type.
        Dim sourceFlows As PedestrianFlows = CType(source, PedestrianFlows)
        _PermittedFlowType.CopyFrom(sourceFlows._PermittedFlowType)
        _AllocationType.CopyFrom(sourceFlows._AllocationType)
        _DisabledType.CopyFrom(sourceFlows._DisabledType)
        _Percentage.CopyFrom(sourceFlows._Percentage)
        _FixedFlow.CopyFrom(sourceFlows._FixedFlow)
        _FixedFlowPCU.CopyFrom(sourceFlows._FixedFlowPCU)
        _FixedFlowVeh.CopyFrom(sourceFlows._FixedFlowVeh)
        _DemandSetDataGroup.AddChild(sourceFlows._DemandSetDataGroup)
    End Sub

    ''' <summary>
    ''' Loads rather than writes: each item reads from the child element of xmlNode that carries its
    ''' name. SelectSingleNode takes only the first match, and an absent element leaves that item's
    ''' current value in place, so a partial node updates only what it contains.
    ''' </summary>
    Public Sub WriteXml(xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim node_PermittedFlowType As System.Xml.XmlNode = xmlNode.SelectSingleNode("PermittedFlowType")
        If node_PermittedFlowType IsNot Nothing Then
            Call _PermittedFlowType.ReadXml(node_PermittedFlowType)
        End If
        Dim node_AllocationType As System.Xml.XmlNode = xmlNode.SelectSingleNode("AllocationType")
        If node_AllocationType IsNot Nothing Then
            Call _AllocationType.LoadFromXml(node_AllocationType)
        End If
        Dim node_DisabledType As System.Xml.XmlNode = xmlNode.SelectSingleNode("DisabledType")
        If node_DisabledType IsNot Nothing Then
            Call _DisabledType.LoadFromXml(node_DisabledType)
        End If
        Dim node_Percentage As System.Xml.XmlNode = xmlNode.SelectSingleNode("Percentage")
        If node_Percentage IsNot Nothing Then
            Call _Percentage.LoadFromXml(node_Percentage)
        End If
        Dim node_FixedFlow As System.Xml.XmlNode = xmlNode.SelectSingleNode("FixedFlow")
        If node_FixedFlow IsNot Nothing Then
            Call _FixedFlow.LoadFromXml(node_FixedFlow)
        End If
        Dim node_FixedFlowPCU As System.Xml.XmlNode = xmlNode.SelectSingleNode("FixedFlowPCU")
        If node_FixedFlowPCU IsNot Nothing Then
            Call _FixedFlowPCU.LoadFromXml(node_FixedFlowPCU)
        End If
        Dim node_FixedFlowVeh As System.Xml.XmlNode = xmlNode.SelectSingleNode("FixedFlowVeh")
        If node_FixedFlowVeh IsNot Nothing Then
            Call _FixedFlowVeh.LoadFromXml(node_FixedFlowVeh)
        End If
        Dim node_DemandSetDataGroup As System.Xml.XmlNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
        If node_DemandSetDataGroup IsNot Nothing Then
            Call _DemandSetDataGroup.ReadXml(node_DemandSetDataGroup)
        End If
    End Sub

    ''' <summary>
    ''' Writes nothing at all when PermittedTrafficChecker rejects this schema for the object.
    ''' Otherwise it emits an opening line, then all items on one line through Write, then a closing
    ''' line. WriteXml finds elements by name, so it does not depend on the order used here.
    ''' </summary>
    Public Sub WriteText(writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            writer.WriteLine("<PedestrianFlows>")
            Dim valueText As String = _PermittedFlowType.WriteXml()
            ' Each item follows the same pattern: an empty value produces a self-closing tag,
            ' anything else is wrapped in an opening and closing tag of the same name.
            If valueText = "" Then
                writer.Write("<PermittedFlowType/>")
            Else
                writer.Write("<PermittedFlowType>" & valueText & "</PermittedFlowType>")
            End If
            valueText = _AllocationType.SaveToXml()
            If valueText = "" Then
                writer.Write("<AllocationType/>")
            Else
                writer.Write("<AllocationType>" & valueText & "</AllocationType>")
            End If
            valueText = _DisabledType.SaveToXml()
            If valueText = "" Then
                writer.Write("<DisabledType/>")
            Else
                writer.Write("<DisabledType>" & valueText & "</DisabledType>")
            End If
            valueText = _Percentage.SaveToXml()
            ' For example, a percentage that serializes as 50 is written as
            ' <Percentage>50</Percentage>, while one that serializes to no text becomes
            ' <Percentage/>.
            If valueText = "" Then
                writer.Write("<Percentage/>")
            Else
                writer.Write("<Percentage>" & valueText & "</Percentage>")
            End If
            ' The flow items produce their text with ToXmlValue and the demand set group with
            ' GetXmlText, while the earlier items use SaveToXml or WriteXml; each item type
            ' supplies its own text form.
            valueText = _FixedFlow.ToXmlValue()
            If valueText = "" Then
                writer.Write("<FixedFlow/>")
            Else
                writer.Write("<FixedFlow>" & valueText & "</FixedFlow>")
            End If
            valueText = _FixedFlowPCU.ToXmlValue()
            If valueText = "" Then
                writer.Write("<FixedFlowPCU/>")
            Else
                writer.Write("<FixedFlowPCU>" & valueText & "</FixedFlowPCU>")
            End If
            valueText = _FixedFlowVeh.ToXmlValue()
            If valueText = "" Then
                writer.Write("<FixedFlowVeh/>")
            Else
                writer.Write("<FixedFlowVeh>" & valueText & "</FixedFlowVeh>")
            End If
            valueText = _DemandSetDataGroup.GetXmlText()
            If valueText = "" Then
                writer.Write("<DemandSetDataGroup/>")
            Else
                writer.Write("<DemandSetDataGroup>" & valueText & "</DemandSetDataGroup>")
            End If
            writer.WriteLine("</PedestrianFlows>")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all eight items' DataChangedEvent and passes sender and arguments on
    ''' unchanged, so a change in any item surfaces as this object's event.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _PermittedFlowType.DataChangedEvent, _AllocationType.DataChangedEvent, _DisabledType.DataChangedEvent, _Percentage.DataChangedEvent, _FixedFlow.DataChangedEvent, _FixedFlowPCU.DataChangedEvent, _FixedFlowVeh.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
