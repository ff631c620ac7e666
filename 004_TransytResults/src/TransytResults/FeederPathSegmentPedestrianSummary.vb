' Holds nine result values for a pedestrian summary below a results node, each one a child field
' object owned by this node and tied to the parent's "PedestrianSummary" schema. Values come in
' three ways: from defaults set in the constructor, from another instance through AddChild, or
' from child elements of an XML node in WriteXml. WriteText sends them out as a PedestrianSummary
' element on a stream. Any change event raised by a child is raised again from this node, so
' listeners can attach here instead of to each field. Dispose clears the children and the parent,
' so the other members can be used only before it.
Imports System.IO
Imports System.Xml

Imports Core

Imports Utilities

Imports DataTypes

Imports SchemaModel

Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
''' <summary>
''' Every value field below is declared WithEvents so that OnChildDataChanged can handle its
''' DataChangedEvent. Setting such a field to Nothing in Dispose also unhooks that handler.
''' </summary>
Public Class FeederPathSegmentPedestrianSummary
    Implements IDisposable, IModelObject, IResultsPedestrianSummary

    ''' <summary>
    ''' Raised only by OnChildDataChanged, and it carries the sender and args of the child that
    ''' changed rather than this object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by every constructor and cleared in Dispose, so Parent and IHierarchyNode_Parent both
    ''' return Nothing after disposal.
    ''' </summary>
    Private _parent As ResultsNode

    Public ReadOnly Property Parent As ResultsNode
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Private implementation, so the interface sees the parent as IModelObject while the public
    ''' Parent keeps the ResultsNode type.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Looked up from the parent's schema on normal construction, or shared with the source when
    ''' cloning. WriteText passes it to the permission check.
    ''' </summary>
    Private ReadOnly _schema As SchemaElement

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

    ''' <summary>
    ''' Four values are DoubleField, three are FlowPcuNode, MeanDelayPerPCU is a VehicleFlowItem and
    ''' MeanMaxQueue is a ScalarNode. Changing a field's type means changing both constructors,
    ''' because each one builds every field by its type.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation As DoubleField Implements IResultsPedestrianSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property

    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property

    Private WithEvents _ActualGreen As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property ActualGreen As DoubleField Implements IResultsPedestrianSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property

    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
    <CollectionItem(True, False)> Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements IResultsPedestrianSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    Private WithEvents _MeanMaxQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue As ScalarNode Implements IResultsPedestrianSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements IResultsPedestrianSummary.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property

    Private WithEvents _WeightedCostOfDelay As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements IResultsPedestrianSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    Private WithEvents _PerformanceIndex As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex As DoubleField Implements IResultsPedestrianSummary.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property


    ''' <summary>
    ''' Always passes True, so every field gets its initial value.
    ''' </summary>
    Sub New(ByVal parentIn As ResultsNode)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With SetDefaults False, each field stays as its own constructor left it. Only the True path
    ''' calls InitializeFieldValue.
    ''' </summary>
    Sub New(ByVal parentIn As ResultsNode, ByVal SetDefaults As Boolean)
        _parent = parentIn

        ' The child schema is found by the name "PedestrianSummary", the same tag WriteText
        ' writes, so the parent's schema must hold that child before this runs.
        _schema = _parent.Schema.Children("PedestrianSummary")

        ' Assigning each WithEvents field here hooks its DataChangedEvent to OnChildDataChanged.
        ' Any change event raised during the defaults step below is therefore passed on to this
        ' node's listeners.
        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
        _ActualGreen = New DoubleField(Me, "ActualGreen")
        _MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
        _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        _FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
        _WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
        _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")

        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty copy of the structure: it reuses the schema of the source and of each source
    ''' field, but copies no values and sets no defaults. Merge follows it with AddChild to fill in
    ''' the values.
    ''' </summary>
    Sub New(ByVal parentIn As ResultsNode, ByVal itemToClone As FeederPathSegmentPedestrianSummary)
        _parent = parentIn
        _schema = itemToClone.Schema

        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        _CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        _ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
        _MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
        _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        _WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        _PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)

    End Sub

    ''' <summary>
    ''' Set to true by the first Dispose call. Later calls skip the cleanup because of the check in
    ''' Dispose(Boolean).
    ''' </summary>
    Private _isDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Children are disposed only when disposing is True. _isDisposed is set either way, so a call
    ''' with False marks the object disposed while leaving its fields in place.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then
                _DegreeOfSaturation.Dispose()
                _DegreeOfSaturation = Nothing
                _CalculatedFlowEnteringLTS.Dispose()
                _CalculatedFlowEnteringLTS = Nothing
                _CalculatedSatFlow.Dispose()
                _CalculatedSatFlow = Nothing
                _ActualGreen.Dispose()
                _ActualGreen = Nothing
                _MeanDelayPerPCU.Dispose()
                _MeanDelayPerPCU = Nothing
                _MeanMaxQueue.Dispose()
                _MeanMaxQueue = Nothing
                _FlowDuringGapAccepting.Dispose()
                _FlowDuringGapAccepting = Nothing
                _WeightedCostOfDelay.Dispose()
                _WeightedCostOfDelay = Nothing
                _PerformanceIndex.Dispose()
                _PerformanceIndex = Nothing

                ' Cleared last, after every child has been released, which cuts the link up the
                ' hierarchy.
                _parent = Nothing
            End If
        End If
        _isDisposed = True
    End Sub

    ''' <summary>
    ''' Runs the full path that disposes the children.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new instance under newParent with this object's schema and values, and leaves this
    ''' one unchanged. newParent must be a ResultsNode, or CType throws InvalidCastException.
    ''' </summary>
    Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parentNode As ResultsNode = CType(newParent, ResultsNode)
        Dim copy As New FeederPathSegmentPedestrianSummary(parentNode, Me)
        ' Passing Me as the source copies each field's value into the copy, because AddChild
        ' copies values instead of attaching a node.
        copy.AddChild(Me)
        Return copy
    End Function

    ''' <summary>
    ''' This copies the values of every child from source rather than adding a node. Source must be
    ''' a FeederPathSegmentPedestrianSummary, or the cast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' A disposed source has Nothing in its fields, so the source must still be live for these
        ' CopyFrom calls.
        Dim other As FeederPathSegmentPedestrianSummary = CType(source, FeederPathSegmentPedestrianSummary)
        _DegreeOfSaturation.CopyFrom(other._DegreeOfSaturation)
        _CalculatedFlowEnteringLTS.CopyFrom(other._CalculatedFlowEnteringLTS)
        _CalculatedSatFlow.CopyFrom(other._CalculatedSatFlow)
        _ActualGreen.CopyFrom(other._ActualGreen)
        _MeanDelayPerPCU.CopyFrom(other._MeanDelayPerPCU)
        _MeanMaxQueue.CopyFrom(other._MeanMaxQueue)
        _FlowDuringGapAccepting.CopyFrom(other._FlowDuringGapAccepting)
        _WeightedCostOfDelay.CopyFrom(other._WeightedCostOfDelay)
        _PerformanceIndex.CopyFrom(other._PerformanceIndex)

    End Sub

    ''' <summary>
    ''' Reads rather than writes. Each of the nine child elements is looked up by tag directly under
    ''' xmlNodeIn and, if found, loaded into the matching field. A missing element leaves that
    ''' field's current value as it was. Element order does not matter because each lookup is by
    ''' name.
    ''' </summary>
    Public Sub WriteXml(xmlNodeIn As XmlNode) Implements IModelObject.WriteXml

        Dim node As XmlNode = xmlNodeIn.SelectSingleNode("DegreeOfSaturation")
        If Not node Is Nothing Then
            _DegreeOfSaturation.LoadFromXml(node)
        End If

        Dim node1 As XmlNode = xmlNodeIn.SelectSingleNode("CalculatedFlowEnteringLTS")
        If Not node1 Is Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(node1)
        End If

        Dim node2 As XmlNode = xmlNodeIn.SelectSingleNode("CalculatedSatFlow")
        If Not node2 Is Nothing Then
            _CalculatedSatFlow.LoadFromXml(node2)
        End If

        Dim node3 As XmlNode = xmlNodeIn.SelectSingleNode("ActualGreen")
        If Not node3 Is Nothing Then
            _ActualGreen.LoadFromXml(node3)
        End If

        Dim node4 As XmlNode = xmlNodeIn.SelectSingleNode("MeanDelayPerPCU")
        If Not node4 Is Nothing Then
            _MeanDelayPerPCU.LoadFromXml(node4)
        End If

        Dim node5 As XmlNode = xmlNodeIn.SelectSingleNode("MeanMaxQueue")
        If Not node5 Is Nothing Then
            _MeanMaxQueue.LoadFromXml(node5)
        End If

        Dim node6 As XmlNode = xmlNodeIn.SelectSingleNode("FlowDuringGapAccepting")
        If Not node6 Is Nothing Then
            _FlowDuringGapAccepting.LoadFromXml(node6)
        End If

        Dim node7 As XmlNode = xmlNodeIn.SelectSingleNode("WeightedCostOfDelay")
        If Not node7 Is Nothing Then
            _WeightedCostOfDelay.LoadFromXml(node7)
        End If

        Dim node8 As XmlNode = xmlNodeIn.SelectSingleNode("PerformanceIndex")
        If Not node8 Is Nothing Then
            _PerformanceIndex.LoadFromXml(node8)
        End If

    End Sub

    Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
        ' When the checker rejects this node's schema, nothing at all is written, not even an
        ' empty PedestrianSummary element.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then Exit Sub

        ' Only the opening and closing tags end with a line break. The nine field elements are
        ' written with Write, so they share one line, in the fixed order below.
        writer.WriteLine("<PedestrianSummary>")

        ' An empty value becomes a self-closing tag; otherwise the text goes between the tags
        ' exactly as ToXmlValue returns it. For example, "0.85" gives
        ' <DegreeOfSaturation>0.85</DegreeOfSaturation>, while "" gives <DegreeOfSaturation/>.
        Dim text As String = _DegreeOfSaturation.ToXmlValue()
        If text = "" Then
            writer.Write("<DegreeOfSaturation/>")
        Else
            writer.Write("<DegreeOfSaturation>" & text & "</DegreeOfSaturation>")
        End If

        ' The same empty-or-wrapped rule repeats for each remaining field. The text variable is
        ' reused, so each branch tests a fresh ToXmlValue result.
        text = _CalculatedFlowEnteringLTS.ToXmlValue()
        If text = "" Then
            writer.Write("<CalculatedFlowEnteringLTS/>")
        Else
            writer.Write("<CalculatedFlowEnteringLTS>" & text & "</CalculatedFlowEnteringLTS>")
        End If

        text = _CalculatedSatFlow.ToXmlValue()
        If text = "" Then
            writer.Write("<CalculatedSatFlow/>")
        Else
            writer.Write("<CalculatedSatFlow>" & text & "</CalculatedSatFlow>")
        End If

        text = _ActualGreen.ToXmlValue()
        If text = "" Then
            writer.Write("<ActualGreen/>")
        Else
            writer.Write("<ActualGreen>" & text & "</ActualGreen>")
        End If

        text = _MeanDelayPerPCU.ToXmlValue()
        If text = "" Then
            writer.Write("<MeanDelayPerPCU/>")
        Else
            writer.Write("<MeanDelayPerPCU>" & text & "</MeanDelayPerPCU>")
        End If

        text = _MeanMaxQueue.ToXmlValue()
        If text = "" Then
            writer.Write("<MeanMaxQueue/>")
        Else
            writer.Write("<MeanMaxQueue>" & text & "</MeanMaxQueue>")
        End If

        text = _FlowDuringGapAccepting.ToXmlValue()
        If text = "" Then
            writer.Write("<FlowDuringGapAccepting/>")
        Else
            writer.Write("<FlowDuringGapAccepting>" & text & "</FlowDuringGapAccepting>")
        End If

        text = _WeightedCostOfDelay.ToXmlValue()
        If text = "" Then
            writer.Write("<WeightedCostOfDelay/>")
        Else
            writer.Write("<WeightedCostOfDelay>" & text & "</WeightedCostOfDelay>")
        End If

        text = _PerformanceIndex.ToXmlValue()
        If text = "" Then
            writer.Write("<PerformanceIndex/>")
        Else
            writer.Write("<PerformanceIndex>" & text & "</PerformanceIndex>")
        End If

        ' WriteLine here ends the single line of field elements and closes the element.
        writer.WriteLine("</PedestrianSummary>")
    End Sub

    ''' <summary>
    ''' One handler serves all nine fields. It passes on the child's own sender, so listeners can
    ''' tell which value changed. It stops firing for a field once Dispose sets that field to
    ''' Nothing.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub
End Class
End Namespace
