' Holds the nine pedestrian-summary result values under a BusResults parent, each as a typed field
' object owned by this node. Fields are created in a constructor and then filled from another
' instance through Merge and AddChild, or from an XML node through WriteXml. WriteText serialises
' them back out as XML text when the schema is permitted. Change events from any field are
' forwarded through this node's DataChangedEvent, so one listener here hears edits to every field.
' After Dispose the fields and parent are released and the getters return Nothing.
Imports System.Xml
Imports System.IO
Imports TRANSYTDataModel

Namespace TransytResults
Public Class BusPedestrianSummary
    Implements System.IDisposable
    Implements Core.IModelObject
    Implements TransytData.IResultsPedestrianSummary

    ''' <summary>
    ''' Raised with the original field as sender whenever any of the nine fields raises its own
    ''' DataChangedEvent; see _PassThruDataChangedEvent.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Private _Parent As BusResults
    Public ReadOnly Property Parent As BusResults
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Gives the interface the same parent as the general IModelObject type, while the public
    ''' Parent property stays typed as BusResults.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    Public Sub New(ByVal parentIn As BusResults)
        ' Plain construction always runs the field initialisation.
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Fields are always created here; SetDefaults only decides whether InitializeFieldValue is
    ''' then applied to each one. When it is False, the values are left for AddChild or WriteXml to
    ''' supply.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' The schema is looked up by a fixed child name in the parent's schema, so parentIn must
        ' not be Nothing and its Schema must already be set.
        _Schema = _Parent.Schema.Children("PedestrianSummary")

        ' Each field gets this node as owner and an element name. These are the same names that
        ' WriteXml looks up and WriteText emits.
        _DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
        _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
        _ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
        _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, "MeanDelayPerPCU")
        _MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
        _FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, "FlowDuringGapAccepting")
        _WeightedCostOfDelay = New DataTypes.DoubleField(Me, "WeightedCostOfDelay")
        _PerformanceIndex = New DataTypes.DoubleField(Me, "PerformanceIndex")
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
        End If
    End Sub

    ''' <summary>
    ''' Builds a structural copy: the schema objects of itemToClone are reused, but new field
    ''' objects are created and no values are copied. No initialisation runs either, so Merge
    ''' follows this with AddChild to bring the values across.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults, ByVal itemToClone As BusPedestrianSummary)
        _Parent = parentIn
        ' Schemas come from itemToClone, not from parentIn, so this constructor never dereferences
        ' parentIn and accepts Nothing for it.
        _Schema = itemToClone.Schema
        _DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        _ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
        _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
        _MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        _WeightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        _PerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._PerformanceIndex.Schema)
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set by Dispose(Boolean) and reported through IsDisposed. Once disposing has run, every field
    ''' property returns Nothing.
    ''' </summary>
    Private _disposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property

    ''' <summary>
    ''' Fields are disposed and dropped only on the first call, and only when disposing is True. A
    ''' later call finds _disposed set and does nothing more. A call with disposing False marks the
    ''' object disposed without touching the fields.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _DegreeOfSaturation.Dispose()
                ' Assigning Nothing to a WithEvents field also detaches _PassThruDataChangedEvent
                ' from it, so the released field can no longer raise events through this node.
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
                ' Clearing the back-reference makes Parent return Nothing after disposal.
                _Parent = Nothing
            End If
        End If
        _disposed = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' clones an item - the schemas are identical but the objects are different; the new parent object is specified
    ''' </summary>
    ''' <param name="parentIn">the parent object that owns this individual item</param>
    ''' <returns>new copy of this item</returns>
    ''' <remarks>this is a copy method, the item is copied and a new item created as a return</remarks>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' This implicit conversion requires parentIn to be a BusResults or Nothing; any other
        ' IModelObject throws InvalidCastException before a new node exists.
        Dim NewParent As BusResults = parentIn
        ' The new node shares this node's schema objects but has its own field objects. AddChild
        ' then passes each of this node's fields to the matching field's CopyFrom.
        Dim NewItem As New BusPedestrianSummary(NewParent, Me)
        NewItem.AddChild(Me)
        Return NewItem
    End Function

    ''' <summary>
    ''' copies all the data from the itemToCopy parameter to this instance
    ''' </summary>
    ''' <param name="itemToCopy">the item to copy from</param>
    ''' <remarks>used when updating a data schema or copy of the item</remarks>
    Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

        ' itemToCopy must be a BusPedestrianSummary, because the conversion throws
        ' InvalidCastException for any other node type. A Nothing argument fails at the first
        ' CopyFrom.
        Dim itemtocopyCasted As BusPedestrianSummary = itemToCopy


        ' Fields are copied one by one in declaration order. The receiver's parent and schema are
        ' left untouched, so it keeps its own place in the hierarchy.
        _DegreeOfSaturation.CopyFrom(itemtocopyCasted._DegreeOfSaturation)
        _CalculatedFlowEnteringLTS.CopyFrom(itemtocopyCasted._CalculatedFlowEnteringLTS)
        _CalculatedSatFlow.CopyFrom(itemtocopyCasted._CalculatedSatFlow)
        _ActualGreen.CopyFrom(itemtocopyCasted._ActualGreen)
        _MeanDelayPerPCU.CopyFrom(itemtocopyCasted._MeanDelayPerPCU)
        _MeanMaxQueue.CopyFrom(itemtocopyCasted._MeanMaxQueue)
        _FlowDuringGapAccepting.CopyFrom(itemtocopyCasted._FlowDuringGapAccepting)
        _WeightedCostOfDelay.CopyFrom(itemtocopyCasted._WeightedCostOfDelay)
        _PerformanceIndex.CopyFrom(itemtocopyCasted._PerformanceIndex)
    End Sub


    ''' <summary>
    ''' Despite the name, this reads into the node: each field loads from the direct child element
    ''' of xmlnodeIn that carries its name. A field whose element is absent keeps its current value.
    ''' A Nothing xmlnodeIn throws NullReferenceException on the first lookup.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlnodeIn As XmlNode) Implements Core.IModelObject.WriteXml
        Dim NodeToProcess As System.Xml.XmlNode

        ' SelectSingleNode with a bare name is an XPath child step, so only immediate children
        ' match and only the first match for each name is used.
        NodeToProcess = xmlnodeIn.SelectSingleNode("DegreeOfSaturation")
        If Not NodeToProcess Is Nothing Then
            _DegreeOfSaturation.LoadFromXml(NodeToProcess)
        End If
        NodeToProcess = xmlnodeIn.SelectSingleNode("CalculatedFlowEnteringLTS")
        If Not NodeToProcess Is Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(NodeToProcess)
        End If
        NodeToProcess = xmlnodeIn.SelectSingleNode("CalculatedSatFlow")
        If Not NodeToProcess Is Nothing Then
            _CalculatedSatFlow.LoadFromXml(NodeToProcess)
        End If
        NodeToProcess = xmlnodeIn.SelectSingleNode("ActualGreen")
        If Not NodeToProcess Is Nothing Then
            _ActualGreen.LoadFromXml(NodeToProcess)
        End If
        NodeToProcess = xmlnodeIn.SelectSingleNode("MeanDelayPerPCU")
        If Not NodeToProcess Is Nothing Then
            _MeanDelayPerPCU.LoadFromXml(NodeToProcess)
        End If
        NodeToProcess = xmlnodeIn.SelectSingleNode("MeanMaxQueue")
        If Not NodeToProcess Is Nothing Then
            _MeanMaxQueue.LoadFromXml(NodeToProcess)
        End If
        NodeToProcess = xmlnodeIn.SelectSingleNode("FlowDuringGapAccepting")
        If Not NodeToProcess Is Nothing Then
            _FlowDuringGapAccepting.LoadFromXml(NodeToProcess)
        End If
        NodeToProcess = xmlnodeIn.SelectSingleNode("WeightedCostOfDelay")
        If Not NodeToProcess Is Nothing Then
            _WeightedCostOfDelay.LoadFromXml(NodeToProcess)
        End If
        NodeToProcess = xmlnodeIn.SelectSingleNode("PerformanceIndex")
        If Not NodeToProcess Is Nothing Then
            _PerformanceIndex.LoadFromXml(NodeToProcess)
        End If

    End Sub

    ''' <summary>
    ''' Emits the summary only when PermittedTrafficChecker accepts this node's schema; otherwise
    ''' nothing is written, not even an empty PedestrianSummary element.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriterIn As StreamWriter) Implements Core.IModelObject.WriteText
        Dim Tempstr As String

        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = True Then
            ' The opening and closing tags end with a line break, while the nine field elements
            ' are written with Write, so all fields land on a single line between them.
            streamWriterIn.WriteLine("<PedestrianSummary>")
            Tempstr = _DegreeOfSaturation.ToXmlValue()
            ' An empty value string becomes a self-closing element, so every field element is
            ' always present. For example, a value string of 0.85 gives
            ' <DegreeOfSaturation>0.85</DegreeOfSaturation>, while empty text gives
            ' <DegreeOfSaturation/>.
            If Tempstr = "" Then
                streamWriterIn.Write("<DegreeOfSaturation/>")
            Else
                streamWriterIn.Write("<DegreeOfSaturation>" & Tempstr & "</DegreeOfSaturation>")
            End If
            ' The same pattern repeats for each field in the order WriteXml reads them, reusing
            ' Tempstr each time.
            Tempstr = _CalculatedFlowEnteringLTS.ToXmlValue()
            If Tempstr = "" Then
                streamWriterIn.Write("<CalculatedFlowEnteringLTS/>")
            Else
                streamWriterIn.Write("<CalculatedFlowEnteringLTS>" & Tempstr & "</CalculatedFlowEnteringLTS>")
            End If
            Tempstr = _CalculatedSatFlow.ToXmlValue()
            If Tempstr = "" Then
                streamWriterIn.Write("<CalculatedSatFlow/>")
            Else
                streamWriterIn.Write("<CalculatedSatFlow>" & Tempstr & "</CalculatedSatFlow>")
            End If
            Tempstr = _ActualGreen.ToXmlValue()
            If Tempstr = "" Then
                streamWriterIn.Write("<ActualGreen/>")
            Else
                streamWriterIn.Write("<ActualGreen>" & Tempstr & "</ActualGreen>")
            End If
            Tempstr = _MeanDelayPerPCU.ToXmlValue()
            If Tempstr = "" Then
                streamWriterIn.Write("<MeanDelayPerPCU/>")
            Else
                streamWriterIn.Write("<MeanDelayPerPCU>" & Tempstr & "</MeanDelayPerPCU>")
            End If
            Tempstr = _MeanMaxQueue.ToXmlValue()
            If Tempstr = "" Then
                streamWriterIn.Write("<MeanMaxQueue/>")
            Else
                streamWriterIn.Write("<MeanMaxQueue>" & Tempstr & "</MeanMaxQueue>")
            End If
            Tempstr = _FlowDuringGapAccepting.ToXmlValue()
            If Tempstr = "" Then
                streamWriterIn.Write("<FlowDuringGapAccepting/>")
            Else
                streamWriterIn.Write("<FlowDuringGapAccepting>" & Tempstr & "</FlowDuringGapAccepting>")
            End If
            Tempstr = _WeightedCostOfDelay.ToXmlValue()
            If Tempstr = "" Then
                streamWriterIn.Write("<WeightedCostOfDelay/>")
            Else
                streamWriterIn.Write("<WeightedCostOfDelay>" & Tempstr & "</WeightedCostOfDelay>")
            End If
            Tempstr = _PerformanceIndex.ToXmlValue()
            If Tempstr = "" Then
                streamWriterIn.Write("<PerformanceIndex/>")
            Else
                streamWriterIn.Write("<PerformanceIndex>" & Tempstr & "</PerformanceIndex>")
            End If
            ' Closes the element opened above; both tags sit inside the permission check, so the
            ' output is either the complete element or nothing.
            streamWriterIn.WriteLine("</PedestrianSummary>")
        End If
    End Sub

    ''' <summary>
    ''' A single handler serves all nine fields through the Handles clause. It passes the original
    ''' sender and arguments on unchanged, so listeners see which field changed rather than this
    ''' summary node.
    ''' </summary>
    Private Sub _PassThruDataChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) _
        Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub


    ''' <summary>
    ''' Like the other eight fields, this is declared WithEvents, so the Handles clause above
    ''' attaches as soon as a constructor assigns it.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField

    ''' <summary>
    ''' Each getter returns the field object itself rather than a value, so edits made through it
    ''' act directly on this node's data.
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DegreeOfSaturation As DataTypes.DoubleField Implements TransytData.IResultsPedestrianSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    ''' <summary>
    ''' This variable provides the flow value entering that was used in the last network analysis. @@ Units: VEH/H
    ''' </summary>
    ''' _@@ Category: RESULT

    Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode Implements TransytData.IResultsPedestrianSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property

    ''' <summary>
    ''' Calculates the mean saturation flow along a flow, taking into account the geometry and turning movements @@ Units: PCU/HR
    ''' </summary>
    ''' _@@ Category: RESULT

    Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedSatFlow As DataTypes.FlowPcuNode Implements TransytData.IResultsPedestrianSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property

    ''' <summary>
    ''' the mean green time after the optimisation process. @@ Units: s
    ''' </summary>
    ''' _@@ Category: RESULT

    Private WithEvents _ActualGreen As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ActualGreen As DataTypes.DoubleField Implements TransytData.IResultsPedestrianSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property

    ''' <summary>
    ''' Average delay per passenger car equivalent along a flow, calculated to the nearest whole number @@ Units: PCU.SECONDS/VEH
    ''' </summary>
    ''' _@@ Category: RESULT

    Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem

    ''' <summary>
    ''' Unlike its neighbours this is a VehicleFlowItem, and MeanMaxQueue below is a ScalarNode.
    ''' Both still go through the same CopyFrom, LoadFromXml, ToXmlValue and Dispose calls as the
    ''' other fields.
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MeanDelayPerPCU As DataTypes.VehicleFlowItem Implements TransytData.IResultsPedestrianSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    ''' <summary>
    ''' The mean of the maximum queue at the end of each cycle @@ Units: PCU
    ''' </summary>
    ''' _@@ Category: RESULT

    Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MeanMaxQueue As DataTypes.ScalarNode Implements TransytData.IResultsPedestrianSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    ''' <summary>
    ''' Flow entering a narrower lane plus the flow reverting back across the stopline during a gap is accepted, i.e. during the amber and all-red periods @@ Units: PCU/H
    ''' </summary>
    ''' _@@ Category: RESULT

    Private WithEvents _FlowDuringGapAccepting As DataTypes.FlowPcuNode

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlowDuringGapAccepting As DataTypes.FlowPcuNode Implements TransytData.IResultsPedestrianSummary.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property

    ''' <summary>
    ''' The delay suffered by a vehicle, weighted according to its waiting time, sums up to give an overall weighted cost of delay @@ Units: HR
    ''' </summary>
    ''' _@@ Category: RESULT

    Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property WeightedCostOfDelay As DataTypes.DoubleField Implements TransytData.IResultsPedestrianSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    ''' <summary>
    ''' A function f of queues, of costs and of weighted costs of delay, i.e. f(Qj, Cj, Wj) or f (Qij, Wij) or f (Mj) @@ Units: UNITLESS
    ''' </summary>
    ''' _@@ Category: RESULT

    Private WithEvents _PerformanceIndex As DataTypes.DoubleField

    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property PerformanceIndex As DataTypes.DoubleField Implements TransytData.IResultsPedestrianSummary.PerformanceIndex
        Get
            ' Returns Nothing after Dispose, as every field getter here does.
            Return _PerformanceIndex
        End Get
    End Property

End Class
End Namespace
