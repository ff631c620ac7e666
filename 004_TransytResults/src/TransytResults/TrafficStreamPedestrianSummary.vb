' Holds the pedestrian summary results of one traffic stream as nine child value nodes, each
' exposed through a read-only property and created by one of three constructors. Change events
' raised by any child node are forwarded unchanged through this object's own DataChangedEvent.
' Merge pairs the cloning constructor, which builds value-less nodes sharing another summary's
' schemas, with AddChild, which then copies that summary's values across. WriteXml pulls values
' from matching child elements of an XML node, while WriteText emits them as a PedestrianSummary
' element only when the permission check passes. Dispose releases all nine nodes and the parent
' link, after which the properties return Nothing.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel

Namespace TransytResults
Public Class TrafficStreamPedestrianSummary
    Implements IModelObject, TRANSYTData.IResultsPedestrianSummary, IDisposable

    ''' <summary>
    ''' Raised with the sender and arguments of whichever child node changed, so listeners see that
    ''' child, not this summary, as the source.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    Private m_Parent As TRANSYTData.TrafficStreamResults
    ''' <summary>
    ''' Looked up from the parent's schema by name in the default constructors but taken from the
    ''' source summary when cloning; WriteText passes it to the permission check.
    ''' </summary>
    Private m_Schema As SchemaElement

    ''' <summary>
    ''' Declared WithEvents so DataChangedHandler receives their change events; setting a field to
    ''' Nothing in Dispose detaches that handler.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DoubleField
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    Private WithEvents _ActualGreen As DoubleField
    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
    Private WithEvents _MeanMaxQueue As ScalarNode
    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    Private WithEvents _WeightedCostOfDelay As DoubleField
    Private WithEvents _PerformanceIndex As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements TRANSYTData.IResultsPedestrianSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowEnteringLTS() As FlowPcuNode Implements TRANSYTData.IResultsPedestrianSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedSatFlow() As FlowPcuNode Implements TRANSYTData.IResultsPedestrianSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property ActualGreen() As DoubleField Implements TRANSYTData.IResultsPedestrianSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements TRANSYTData.IResultsPedestrianSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements TRANSYTData.IResultsPedestrianSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringGapAccepting() As FlowPcuNode Implements TRANSYTData.IResultsPedestrianSummary.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements TRANSYTData.IResultsPedestrianSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property PerformanceIndex() As DoubleField Implements TRANSYTData.IResultsPedestrianSummary.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property

    ''' <summary>
    ''' Shortcut that always asks for InitializeFieldValue to run on every node.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTData.TrafficStreamResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As TRANSYTData.TrafficStreamResults, ByVal SetDefaults As Boolean)
        m_Parent = parentIn

        ' Requires a non-null parent whose schema has a PedestrianSummary child; this lookup runs
        ' before any node is created, so a failure here leaves no nodes built.
        m_Schema = m_Parent.Schema.Children("PedestrianSummary")

        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")

        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")

        _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")

        _ActualGreen = New DoubleField(Me, "ActualGreen")

        _MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")

        _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")

        _FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")

        _WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")

        _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")

        ' With SetDefaults False the nodes are left in whatever state their own constructors give
        ' them; only True runs InitializeFieldValue on each of the nine.
        If SetDefaults Then
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)

            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)

            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)

            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)

            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)

            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)

            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)

            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)

            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)

        End If

    End Sub

    ''' <summary>
    ''' Builds fresh nodes that reuse the source's schema objects instead of looking them up by
    ''' name; parentIn is stored but never dereferenced here. No values are copied and no defaults
    ''' are applied, which is why Merge follows it with AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTData.TrafficStreamResults, ByVal itemToClone As TrafficStreamPedestrianSummary)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema

        _DegreeOfSaturation = New DoubleField(Me, itemToClone.DegreeOfSaturation.Schema)

        _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone.CalculatedFlowEnteringLTS.Schema)

        _CalculatedSatFlow = New FlowPcuNode(Me, itemToClone.CalculatedSatFlow.Schema)

        _ActualGreen = New DoubleField(Me, itemToClone.ActualGreen.Schema)

        _MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone.MeanDelayPerPCU.Schema)

        _MeanMaxQueue = New ScalarNode(Me, itemToClone.MeanMaxQueue.Schema)

        _FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone.FlowDuringGapAccepting.Schema)

        _WeightedCostOfDelay = New DoubleField(Me, itemToClone.WeightedCostOfDelay.Schema)

        _PerformanceIndex = New DoubleField(Me, itemToClone.PerformanceIndex.Schema)

    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property
    Private m_IsDisposed As Boolean

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Makes a second call a no-op, so nodes already set to Nothing are not disposed again.
        If m_IsDisposed Then Return
        If disposing Then
            ' Disposes through the property getters, which still return the fields at this point;
            ' each field is cleared right after, which unhooks its WithEvents handler.
            DegreeOfSaturation.Dispose()
            _DegreeOfSaturation = Nothing

            CalculatedFlowEnteringLTS.Dispose()
            _CalculatedFlowEnteringLTS = Nothing

            CalculatedSatFlow.Dispose()
            _CalculatedSatFlow = Nothing

            ActualGreen.Dispose()
            _ActualGreen = Nothing

            MeanDelayPerPCU.Dispose()
            _MeanDelayPerPCU = Nothing

            MeanMaxQueue.Dispose()
            _MeanMaxQueue = Nothing

            FlowDuringGapAccepting.Dispose()
            _FlowDuringGapAccepting = Nothing

            WeightedCostOfDelay.Dispose()
            _WeightedCostOfDelay = Nothing

            PerformanceIndex.Dispose()
            _PerformanceIndex = Nothing

            ' After this, Parent and HierarchyParent both return Nothing.
            m_Parent = Nothing

        End If
        ' Set even when disposing is False, in which case the child nodes and parent are left
        ' untouched.
        m_IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Implicit narrowing conversion; a parent that is not a TrafficStreamResults throws here
        ' before anything is built.
        Dim p As TRANSYTData.TrafficStreamResults = parent
        ' Example: merging summary A under parent P yields a new summary B owned by P, whose nodes
        ' share A's schemas and, after the next line, hold A's values; A itself is neither
        ' modified nor attached to B.
        Dim o As New TrafficStreamPedestrianSummary(p, Me)
        o.AddChild(Me)
        Return o
    End Function

    ''' <summary>
    ''' Copies every value from source into this object's existing nodes; nothing is attached as a
    ''' child. Source must be a TrafficStreamPedestrianSummary, or the conversion throws.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim s As TrafficStreamPedestrianSummary = source

        DegreeOfSaturation.CopyFrom(s.DegreeOfSaturation)

        CalculatedFlowEnteringLTS.CopyFrom(s.CalculatedFlowEnteringLTS)

        CalculatedSatFlow.CopyFrom(s.CalculatedSatFlow)

        ActualGreen.CopyFrom(s.ActualGreen)

        MeanDelayPerPCU.CopyFrom(s.MeanDelayPerPCU)

        MeanMaxQueue.CopyFrom(s.MeanMaxQueue)

        FlowDuringGapAccepting.CopyFrom(s.FlowDuringGapAccepting)

        WeightedCostOfDelay.CopyFrom(s.WeightedCostOfDelay)

        PerformanceIndex.CopyFrom(s.PerformanceIndex)

    End Sub

    ''' <summary>
    ''' Reads rather than writes: for each of the nine child names it looks for a matching element
    ''' under xmlNode and loads it into the node of that name. A missing element leaves that node's
    ''' current value in place, so partial XML updates only the values it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim nodeData As XmlNode = Nothing

        ' The XPath is a bare name, so only direct children of xmlNode are matched, and the first
        ' match is used if a name repeats.
        nodeData = xmlNode.SelectSingleNode("DegreeOfSaturation")
        If nodeData IsNot Nothing Then
            Call DegreeOfSaturation.LoadFromXml(nodeData)
        End If

        nodeData = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        If nodeData IsNot Nothing Then
            Call CalculatedFlowEnteringLTS.LoadFromXml(nodeData)
        End If

        nodeData = xmlNode.SelectSingleNode("CalculatedSatFlow")
        If nodeData IsNot Nothing Then
            Call CalculatedSatFlow.LoadFromXml(nodeData)
        End If

        nodeData = xmlNode.SelectSingleNode("ActualGreen")
        If nodeData IsNot Nothing Then
            Call ActualGreen.LoadFromXml(nodeData)
        End If

        nodeData = xmlNode.SelectSingleNode("MeanDelayPerPCU")
        If nodeData IsNot Nothing Then
            Call MeanDelayPerPCU.LoadFromXml(nodeData)
        End If

        nodeData = xmlNode.SelectSingleNode("MeanMaxQueue")
        If nodeData IsNot Nothing Then
            Call MeanMaxQueue.LoadFromXml(nodeData)
        End If

        nodeData = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
        If nodeData IsNot Nothing Then
            Call FlowDuringGapAccepting.LoadFromXml(nodeData)
        End If

        nodeData = xmlNode.SelectSingleNode("WeightedCostOfDelay")
        If nodeData IsNot Nothing Then
            Call WeightedCostOfDelay.LoadFromXml(nodeData)
        End If

        nodeData = xmlNode.SelectSingleNode("PerformanceIndex")
        If nodeData IsNot Nothing Then
            Call PerformanceIndex.LoadFromXml(nodeData)
        End If

    End Sub

    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' When the check fails nothing at all is written, not even an empty PedestrianSummary
        ' element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            streamWriter.WriteLine("<PedestrianSummary>")

            Dim s As String

            ' An empty value becomes a self-closing tag; otherwise the text from ToXmlValue is
            ' placed between tags as is. For example a value text of 0.85 writes
            ' <DegreeOfSaturation>0.85</DegreeOfSaturation>, and all nine child elements land on
            ' one line because only the wrapper tags use WriteLine.
            s = DegreeOfSaturation.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<DegreeOfSaturation/>")
            Else
                streamWriter.Write("<DegreeOfSaturation>" & s & "</DegreeOfSaturation>")
            End If

            s = CalculatedFlowEnteringLTS.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<CalculatedFlowEnteringLTS/>")
            Else
                streamWriter.Write("<CalculatedFlowEnteringLTS>" & s & "</CalculatedFlowEnteringLTS>")
            End If

            s = CalculatedSatFlow.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<CalculatedSatFlow/>")
            Else
                streamWriter.Write("<CalculatedSatFlow>" & s & "</CalculatedSatFlow>")
            End If

            s = ActualGreen.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<ActualGreen/>")
            Else
                streamWriter.Write("<ActualGreen>" & s & "</ActualGreen>")
            End If

            s = MeanDelayPerPCU.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<MeanDelayPerPCU/>")
            Else
                streamWriter.Write("<MeanDelayPerPCU>" & s & "</MeanDelayPerPCU>")
            End If

            s = MeanMaxQueue.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<MeanMaxQueue/>")
            Else
                streamWriter.Write("<MeanMaxQueue>" & s & "</MeanMaxQueue>")
            End If

            s = FlowDuringGapAccepting.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<FlowDuringGapAccepting/>")
            Else
                streamWriter.Write("<FlowDuringGapAccepting>" & s & "</FlowDuringGapAccepting>")
            End If

            s = WeightedCostOfDelay.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<WeightedCostOfDelay/>")
            Else
                streamWriter.Write("<WeightedCostOfDelay>" & s & "</WeightedCostOfDelay>")
            End If

            s = PerformanceIndex.ToXmlValue()
            If s = "" Then
                streamWriter.Write("<PerformanceIndex/>")
            Else
                streamWriter.Write("<PerformanceIndex>" & s & "</PerformanceIndex>")
            End If

            streamWriter.WriteLine("</PedestrianSummary>")
        End If
    End Sub

    ''' <summary>
    ''' Shared by all nine child nodes; it only republishes the event and changes no state of this
    ''' summary.
    ''' </summary>
    Private Sub DataChangedHandler(ByVal [Interface] As IHierarchyNode, ByVal newValue As IDataChangeArgs) Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent([Interface], newValue)
    End Sub

    Public ReadOnly Property Parent() As TRANSYTData.TrafficStreamResults
        Get
            Return m_Parent
        End Get
    End Property
    ''' <summary>
    ''' Private implementation, so this parent is reachable only through IHierarchyNode; it returns
    ''' the same reference as Parent.
    ''' </summary>
    Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property
End Class
End Namespace
