' Holds the nine result values of one pedestrian summary beneath an ExitLinkResults parent, each
' kept in its own field object tied to a schema node. The constructors either build fresh fields
' from the parent schema's "PedestrianSummary" child, optionally initialising them, or build
' fields that reuse another instance's field schemas. Merge combines the cloning constructor with
' AddChild to produce a value copy under a new parent. WriteXml fills fields from matching child
' XML elements, and WriteText writes them back out as XML text only when the schema is permitted.
' Change notices from every field are re-raised through one handler, and Dispose releases all nine
' fields and drops the parent link.
Imports System.Xml
Imports System.IO
Namespace TransytResults
''' <summary>
''' One pedestrian summary result set under a ExitLinkResults owner. Each value lives in its own
''' field object, and that field's change notices are passed on through DataChangedEvent.
''' </summary>
Public Class ExitLinkPedestrianSummary
    Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary


    ''' <summary>
    ''' Set once in a constructor and never reassigned; WriteText also passes it to the permission
    ''' check.
    ''' </summary>
    Private ReadOnly Schema_ As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Schema_
        End Get
    End Property

    ''' <summary>
    ''' Raised only from Item_DataChangedEvent, passing on the field that changed as the sender.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Assigned by every constructor and set to Nothing by Dispose, so Parent returns Nothing after
    ''' disposal.
    ''' </summary>
    Private parentItem As ExitLinkResults
    Public ReadOnly Property Parent() As ExitLinkResults
        Get
            Return parentItem
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface implementation that hands out the same parent object typed as
    ''' Core.IModelObject.
    ''' </summary>
    Private ReadOnly Property IFace3Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentItem
        End Get
    End Property


    ''' <summary>
    ''' Because the field is declared WithEvents, the Handles clause on Item_DataChangedEvent
    ''' follows whatever instance is assigned here, and assigning Nothing in Dispose detaches it.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property
    Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowEnteringLTS() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property
    Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculatedSatFlow() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property
    Private WithEvents _ActualGreen As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ActualGreen() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property
    Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU() As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property
    Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property
    Private WithEvents _FlowDuringGapAccepting As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FlowDuringGapAccepting() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property
    Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property
    Private WithEvents _PerformanceIndex As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property
    ''' <summary>
    ''' Delegates to the two-argument constructor with SetDefaults True, so fields built this way
    ''' are always initialised.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkResults)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing and its schema must have a "PedestrianSummary" child, because
    ''' the schema lookup below goes through the parent.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkResults, ByVal SetDefaults As Boolean)
        parentItem = parentIn


        ' parentItem has to be assigned on the previous line, since this lookup reads the schema
        ' through it.
        Me.Schema_ = Me.parentItem.Schema.Children("PedestrianSummary")
        Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
        Me._CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        Me._CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
        Me._ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
        Me._MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, "MeanDelayPerPCU")
        Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
        Me._FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, "FlowDuringGapAccepting")
        Me._WeightedCostOfDelay = New DataTypes.DoubleField(Me, "WeightedCostOfDelay")
        Me._PerformanceIndex = New DataTypes.DoubleField(Me, "PerformanceIndex")


        ' When SetDefaults is False the fields stay exactly as their constructors left them, and
        ' nothing here sets a value.
        If SetDefaults = True Then

            ' InitializeFieldValue needs every field to exist already, so this block has to stay after
            ' the field creation above.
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
    ''' Copies only schema references, not values. Each new field is built from the matching field's
    ''' schema in itemToClone, so the parent's schema is never consulted here. Values arrive later
    ''' through AddChild, which is the order Merge uses.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkResults, ByVal itemToClone As ExitLinkPedestrianSummary)
        parentItem = parentIn
        Me.Schema_ = itemToClone.Schema
        Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        Me._CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        Me._CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        Me._ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
        Me._MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
        Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        Me._FlowDuringGapAccepting = New DataTypes.FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        Me._WeightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        Me._PerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._PerformanceIndex.Schema)


    End Sub
    ''' <summary>
    ''' Becomes True at the end of Dispose(Boolean) and makes any later Dispose call return at once.
    ''' </summary>
    Private bIsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return bIsDisposed
        End Get
    End Property
    ''' <summary>
    ''' With bDisposing False nothing is released, but the object is still marked disposed. After a
    ''' True call every field is Nothing, so AddChild, WriteXml and WriteText on this object would
    ''' then throw NullReferenceException.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal bDisposing As Boolean)
        If bIsDisposed Then
            Exit Sub
        End If
        If bDisposing Then
            Me._DegreeOfSaturation.Dispose()
            Me._DegreeOfSaturation = Nothing
            Me._CalculatedFlowEnteringLTS.Dispose()
            Me._CalculatedFlowEnteringLTS = Nothing
            Me._CalculatedSatFlow.Dispose()
            Me._CalculatedSatFlow = Nothing
            Me._ActualGreen.Dispose()
            Me._ActualGreen = Nothing
            Me._MeanDelayPerPCU.Dispose()
            Me._MeanDelayPerPCU = Nothing
            Me._MeanMaxQueue.Dispose()
            Me._MeanMaxQueue = Nothing
            Me._FlowDuringGapAccepting.Dispose()
            Me._FlowDuringGapAccepting = Nothing
            Me._WeightedCostOfDelay.Dispose()
            Me._WeightedCostOfDelay = Nothing
            Me._PerformanceIndex.Dispose()
            Me._PerformanceIndex = Nothing
            ' From here on Parent and the Core.IHierarchyNode.Parent implementation both return
            ' Nothing.
            Me.parentItem = Nothing


        End If
        bIsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' Dispose(True) has already released everything, so finalization is suppressed.
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Builds a new ExitLinkPedestrianSummary under parentIn, then copies this object's values into it.
    ''' This object is left unchanged.
    ''' </summary>
    Public Overloads Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

        ' This implicit narrowing conversion throws at run time if parentIn is not an
        ' ExitLinkResults. A Nothing argument passes through and becomes the new object's parent.
        Dim interfaceParent As ExitLinkResults = parentIn

        ' The cloning constructor only creates fields with matching schemas. AddChild(Me) then
        ' copies each value, so if this object's ActualGreen holds 30, the returned object's
        ' ActualGreen holds 30 under the new parent.
        Dim returnVal As New ExitLinkPedestrianSummary(interfaceParent, Me)
        returnVal.AddChild(Me)
        Return returnVal


    End Function
    ''' <summary>
    ''' Despite its name, this copies values field by field from another ExitLinkPedestrianSummary into
    ''' this one's existing fields. It adds no child.
    ''' </summary>
    Public Overloads Sub AddChild(ByVal fromItem As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' fromItem must be a ExitLinkPedestrianSummary, or the conversion throws.
        Dim itemToCopy As ExitLinkPedestrianSummary = fromItem


        ' Copies go into this object's existing field instances, so any DataChangedEvent those
        ' fields raise is forwarded by Item_DataChangedEvent to this object's listeners.
        Me._DegreeOfSaturation.CopyFrom(itemToCopy._DegreeOfSaturation)
        Me._CalculatedFlowEnteringLTS.CopyFrom(itemToCopy._CalculatedFlowEnteringLTS)
        Me._CalculatedSatFlow.CopyFrom(itemToCopy._CalculatedSatFlow)
        Me._ActualGreen.CopyFrom(itemToCopy._ActualGreen)
        Me._MeanDelayPerPCU.CopyFrom(itemToCopy._MeanDelayPerPCU)
        Me._MeanMaxQueue.CopyFrom(itemToCopy._MeanMaxQueue)
        Me._FlowDuringGapAccepting.CopyFrom(itemToCopy._FlowDuringGapAccepting)
        Me._WeightedCostOfDelay.CopyFrom(itemToCopy._WeightedCostOfDelay)
        Me._PerformanceIndex.CopyFrom(itemToCopy._PerformanceIndex)


    End Sub
    ''' <summary>
    ''' Despite its name, this reads rather than writes. For each field it looks up the first direct
    ''' child element of parentNode with that field's name. An element that is missing leaves that
    ''' field's current value untouched, so partial XML updates only the values present. parentNode
    ''' is expected to be the PedestrianSummary element, which matches the shape WriteText produces.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml


        Dim DegreeOfSaturationNode As System.Xml.XmlNode = parentNode.SelectSingleNode("DegreeOfSaturation")
        If DegreeOfSaturationNode IsNot Nothing Then
            Me._DegreeOfSaturation.LoadFromXml(DegreeOfSaturationNode)

        End If

        Dim CalculatedFlowEnteringLTSNode As System.Xml.XmlNode = parentNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        If CalculatedFlowEnteringLTSNode IsNot Nothing Then
            Me._CalculatedFlowEnteringLTS.LoadFromXml(CalculatedFlowEnteringLTSNode)

        End If

        Dim CalculatedSatFlowNode As System.Xml.XmlNode = parentNode.SelectSingleNode("CalculatedSatFlow")
        If CalculatedSatFlowNode IsNot Nothing Then
            Me._CalculatedSatFlow.LoadFromXml(CalculatedSatFlowNode)

        End If

        Dim ActualGreenNode As System.Xml.XmlNode = parentNode.SelectSingleNode("ActualGreen")
        If ActualGreenNode IsNot Nothing Then
            Me._ActualGreen.LoadFromXml(ActualGreenNode)

        End If

        Dim MeanDelayPerPCUNode As System.Xml.XmlNode = parentNode.SelectSingleNode("MeanDelayPerPCU")
        If MeanDelayPerPCUNode IsNot Nothing Then
            Me._MeanDelayPerPCU.LoadFromXml(MeanDelayPerPCUNode)

        End If

        Dim MeanMaxQueueNode As System.Xml.XmlNode = parentNode.SelectSingleNode("MeanMaxQueue")
        If MeanMaxQueueNode IsNot Nothing Then
            Me._MeanMaxQueue.LoadFromXml(MeanMaxQueueNode)

        End If

        Dim FlowDuringGapAcceptingNode As System.Xml.XmlNode = parentNode.SelectSingleNode("FlowDuringGapAccepting")
        If FlowDuringGapAcceptingNode IsNot Nothing Then
            Me._FlowDuringGapAccepting.LoadFromXml(FlowDuringGapAcceptingNode)

        End If

        Dim WeightedCostOfDelayNode As System.Xml.XmlNode = parentNode.SelectSingleNode("WeightedCostOfDelay")
        If WeightedCostOfDelayNode IsNot Nothing Then
            Me._WeightedCostOfDelay.LoadFromXml(WeightedCostOfDelayNode)

        End If

        Dim PerformanceIndexNode As System.Xml.XmlNode = parentNode.SelectSingleNode("PerformanceIndex")
        If PerformanceIndexNode IsNot Nothing Then
            Me._PerformanceIndex.LoadFromXml(PerformanceIndexNode)

        End If


    End Sub
    Public Sub WriteText(ByVal xmlStreamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText


        ' When the check fails, nothing at all is written, not even an empty PedestrianSummary
        ' element. Reading that output back with WriteXml would then leave every field unchanged.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.Schema_) = True Then

            ' Only the opening and closing tags use WriteLine. Each value uses Write, so all nine
            ' value elements end up on one line between them.
            xmlStreamWriter.WriteLine("<PedestrianSummary>")

            Dim outString As String
            outString = Me._DegreeOfSaturation.ToXmlValue()
            ' An empty value becomes a self-closing element: "" gives <DegreeOfSaturation/>, while
            ' "0.85" gives <DegreeOfSaturation>0.85</DegreeOfSaturation>. The string from
            ' ToXmlValue is joined in as returned, with no escaping in this method.
            If outString = "" Then
                xmlStreamWriter.Write("<DegreeOfSaturation/>")
            Else
                xmlStreamWriter.Write("<DegreeOfSaturation>" & outString & "</DegreeOfSaturation>")
            End If


            ' Same empty-or-wrapped rule as above. The element order here fixes the order in the
            ' output text.
            outString = Me._CalculatedFlowEnteringLTS.ToXmlValue()
            If outString = "" Then
                xmlStreamWriter.Write("<CalculatedFlowEnteringLTS/>")
            Else
                xmlStreamWriter.Write("<CalculatedFlowEnteringLTS>" & outString & "</CalculatedFlowEnteringLTS>")
            End If


            outString = Me._CalculatedSatFlow.ToXmlValue()
            If outString = "" Then
                xmlStreamWriter.Write("<CalculatedSatFlow/>")
            Else
                xmlStreamWriter.Write("<CalculatedSatFlow>" & outString & "</CalculatedSatFlow>")
            End If


            outString = Me._ActualGreen.ToXmlValue()
            If outString = "" Then
                xmlStreamWriter.Write("<ActualGreen/>")
            Else
                xmlStreamWriter.Write("<ActualGreen>" & outString & "</ActualGreen>")
            End If


            outString = Me._MeanDelayPerPCU.ToXmlValue()
            If outString = "" Then
                xmlStreamWriter.Write("<MeanDelayPerPCU/>")
            Else
                xmlStreamWriter.Write("<MeanDelayPerPCU>" & outString & "</MeanDelayPerPCU>")
            End If


            outString = Me._MeanMaxQueue.ToXmlValue()
            If outString = "" Then
                xmlStreamWriter.Write("<MeanMaxQueue/>")
            Else
                xmlStreamWriter.Write("<MeanMaxQueue>" & outString & "</MeanMaxQueue>")
            End If


            outString = Me._FlowDuringGapAccepting.ToXmlValue()
            If outString = "" Then
                xmlStreamWriter.Write("<FlowDuringGapAccepting/>")
            Else
                xmlStreamWriter.Write("<FlowDuringGapAccepting>" & outString & "</FlowDuringGapAccepting>")
            End If


            outString = Me._WeightedCostOfDelay.ToXmlValue()
            If outString = "" Then
                xmlStreamWriter.Write("<WeightedCostOfDelay/>")
            Else
                xmlStreamWriter.Write("<WeightedCostOfDelay>" & outString & "</WeightedCostOfDelay>")
            End If


            ' This is the last value element, written before the closing tag.
            outString = Me._PerformanceIndex.ToXmlValue()
            If outString = "" Then
                xmlStreamWriter.Write("<PerformanceIndex/>")
            Else
                xmlStreamWriter.Write("<PerformanceIndex>" & outString & "</PerformanceIndex>")
            End If


            xmlStreamWriter.WriteLine("</PedestrianSummary>")

        End If

    End Sub

    ''' <summary>
    ''' One handler serves all nine fields. It forwards the original sender and args unchanged, so
    ''' listeners can tell which field changed rather than seeing this summary object as the sender.
    ''' </summary>
    Private Sub Item_DataChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal data As Core.IDataChangeArgs) Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, data)
    End Sub
End Class
End Namespace
