' Holds the nine pedestrian-summary result values of one tram results object and moves them
' between the in-memory model, XML and a text stream. Each value is a child object created in a
' constructor, owned by this summary and exposed through a read-only property. The children's
' change events are funnelled through one handler and re-raised as this object's own event. Merge
' builds a copy under a new parent in two steps: the cloning constructor creates children with the
' same schemas, then AddChild copies each child's data across. WriteXml fills the children from
' matching XML elements, WriteText writes them out as one PedestrianSummary element, and Dispose
' releases every child and drops the parent link.
Imports TRANSYTDataModel.TRANSYTData
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' The only state kept is the schema, the parent, the nine children and the disposed flag; all
''' value handling is delegated to the children.
''' </summary>
Public Class TramPedestrianSummary
	Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary

    ''' <summary>
    ''' Set once in a constructor, either by name lookup under the parent's schema or taken from the
    ''' item being cloned, and later passed to the permission check in WriteText.
    ''' </summary>
    Private ReadOnly m_oSchema As SchemaModel.SchemaElement


#Region " Fields & Properties "

    ''' <summary>
    ''' Cleared by Dispose(True), so Parent returns Nothing after disposal.
    ''' </summary>
    Private m_oParent As TramResults        ' Recursion...
    Public ReadOnly Property Parent() As TramResults
        Get
            Return m_oParent
        End Get
    End Property
    ''' <summary>
    ''' Explicit implementation of the hierarchy interface's parent; it returns the same object as
    ''' Parent, only typed as the interface.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return m_oParent
        End Get
    End Property
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_oSchema
        End Get
    End Property

    ''' <summary>
    ''' Each child is declared WithEvents so the Handles clause on DataChangeHandler follows
    ''' whatever object the field holds: assigning a new child attaches the handler, and setting the
    ''' field to Nothing in Dispose detaches it.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS() As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property

    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow() As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property

    Private WithEvents _ActualGreen As DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property ActualGreen() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property

    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    Private WithEvents _MeanMaxQueue As ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property FlowDuringGapAccepting() As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property

    Private WithEvents _WeightedCostOfDelay As DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    Private WithEvents _PerformanceIndex As DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property


#End Region


#Region " Construction "

    Public Sub New(ByVal parentIn As TramResults)

        ' Delegates with SetDefaults True, so a summary made this way always has its nine values
        ' passed through InitializeFieldValue.
        Me.New(parentIn, True)

    End Sub
    ''' <summary>
    ''' SetDefaults False leaves the nine values as their constructors built them, without
    ''' InitializeFieldValue.
    ''' </summary>
    Public Sub New(ByVal parentIn As TramResults, ByVal SetDefaults As Boolean)

        m_oParent = parentIn
        ' parentIn must not be Nothing, because its Schema is read here; the summary's schema is
        ' the parent's child entry named PedestrianSummary.
        m_oSchema = m_oParent.Schema.Children.Item("PedestrianSummary")

        ' Each child is created by element name with Me as owner; these names are the same ones
        ' WriteXml searches for and WriteText writes, so a rename has to be made in all three
        ' places.
        Me._DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        Me._CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        Me._CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
        Me._ActualGreen = New DoubleField(Me, "ActualGreen")
        Me._MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
        Me._MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        Me._FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
        Me._WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
        Me._PerformanceIndex = New DoubleField(Me, "PerformanceIndex")

        ' Runs only after all nine children exist, so the initializer is never handed a Nothing
        ' field.
        If SetDefaults = True Then

            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedFlowEnteringLTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedSatFlow)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ActualGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanDelayPerPCU)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlowDuringGapAccepting)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfDelay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PerformanceIndex)

        End If

    End Sub

    ' Use this constructor to create an identical copy of itemToClone except with a different parent...
    Public Sub New(ByVal parentIn As TramResults, ByVal itemToClone As TramPedestrianSummary)

        ' The parent comes from the argument while the schema is shared with itemToClone, so the
        ' copy can sit under a different TramResults yet describe the same schema element.
        m_oParent = parentIn
        m_oSchema = itemToClone.Schema

        ' Children are built from the source children's schemas rather than by name, and no values
        ' are copied and no defaults applied here; Merge follows this constructor with AddChild to
        ' bring the data across, so calling it alone leaves the children as their constructors
        ' built them.
        Me._DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        Me._CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        Me._CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        Me._ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
        Me._MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
        Me._MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        Me._FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        Me._WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        Me._PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)

    End Sub

#End Region


#Region " IModelObject Methods / Properties "

    ''' <summary>
    ''' Set by Dispose(Boolean) whether or not disposing is True, and checked first there so
    ''' repeated calls do nothing.
    ''' </summary>
    Private m_bIsDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IResultsPedestrianSummary.IsDisposed
        Get
            Return m_bIsDisposed
        End Get
    End Property

    ''' <summary>
    ''' With disposing True every child is disposed and its field set to Nothing, which also
    ''' detaches DataChangeHandler from that child; with False only the flag is set. After disposal
    ''' the properties may return Nothing, and the copy and write methods would fail on those
    ''' fields.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

        ' A second call returns here, so this object never disposes its children twice.
        If m_bIsDisposed = True Then Exit Sub
        If disposing Then
            ' Free other state (managed objects).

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

            ' Napalm the parent
            m_oParent = Nothing

        End If

        ' Reached whether or not disposing was True.
        m_bIsDisposed = True

    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Standard pattern step once the object has released its children itself.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Throws InvalidCastException when newParent is not a TramResults; a Nothing newParent casts
    ''' to Nothing and is accepted, since the cloning constructor never reads the parent.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

        Dim oNewResultsPedestrianSummary As TramPedestrianSummary = Nothing
        Dim ParentCast As TramResults = CType(newParent, TramResults)
        ' The constructor must come first so the nine target children exist before AddChild copies
        ' into them.
        oNewResultsPedestrianSummary = New TramPedestrianSummary(ParentCast, Me)
        ' Me is the source here, so the new summary ends up holding copies of this object's values
        ' while this object keeps its own children.
        oNewResultsPedestrianSummary.AddChild(Me)
        Return oNewResultsPedestrianSummary

    End Function
    ''' <summary>
    ''' Despite its name, this copies rather than attaches: each of this object's nine children
    ''' takes its data from the matching child of itemToCopyFrom through CopyFrom. Throws
    ''' InvalidCastException if the item is not a TramPedestrianSummary.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopyFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

        Dim oCastItem As TramPedestrianSummary = CType(itemToCopyFrom, TramPedestrianSummary)
        Me._DegreeOfSaturation.CopyFrom(oCastItem._DegreeOfSaturation)
        Me._CalculatedFlowEnteringLTS.CopyFrom(oCastItem._CalculatedFlowEnteringLTS)
        Me._CalculatedSatFlow.CopyFrom(oCastItem._CalculatedSatFlow)
        Me._ActualGreen.CopyFrom(oCastItem._ActualGreen)
        Me._MeanDelayPerPCU.CopyFrom(oCastItem._MeanDelayPerPCU)
        Me._MeanMaxQueue.CopyFrom(oCastItem._MeanMaxQueue)
        Me._FlowDuringGapAccepting.CopyFrom(oCastItem._FlowDuringGapAccepting)
        Me._WeightedCostOfDelay.CopyFrom(oCastItem._WeightedCostOfDelay)
        Me._PerformanceIndex.CopyFrom(oCastItem._PerformanceIndex)

    End Sub

    ''' <summary>
    ''' Despite its name, this reads: for each of the nine element names it looks up a child element
    ''' of xmlNode and, when found, hands it to that child's LoadFromXml. A missing element leaves
    ''' that child's current value untouched, so a partial node only updates the values it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        Dim xmlNodeToRead As XmlNode

        ' A bare name is an XPath step relative to xmlNode, so only immediate children match, and
        ' if the name repeats only the first match is loaded.
        xmlNodeToRead = xmlNode.SelectSingleNode("DegreeOfSaturation")
        ' Parsed as (xmlNodeToRead Is Nothing) = False, since Is and = share precedence and bind
        ' left to right, so the branch runs only when the element was found.
        If (xmlNodeToRead Is Nothing = False) Then
            Me._DegreeOfSaturation.LoadFromXml(xmlNodeToRead)
        End If
        xmlNodeToRead = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        If (xmlNodeToRead Is Nothing = False) Then
            Me._CalculatedFlowEnteringLTS.LoadFromXml(xmlNodeToRead)
        End If
        xmlNodeToRead = xmlNode.SelectSingleNode("CalculatedSatFlow")
        If (xmlNodeToRead Is Nothing = False) Then
            Me._CalculatedSatFlow.LoadFromXml(xmlNodeToRead)
        End If
        xmlNodeToRead = xmlNode.SelectSingleNode("ActualGreen")
        If (xmlNodeToRead Is Nothing = False) Then
            Me._ActualGreen.LoadFromXml(xmlNodeToRead)
        End If
        xmlNodeToRead = xmlNode.SelectSingleNode("MeanDelayPerPCU")
        If (xmlNodeToRead Is Nothing = False) Then
            Me._MeanDelayPerPCU.LoadFromXml(xmlNodeToRead)
        End If
        xmlNodeToRead = xmlNode.SelectSingleNode("MeanMaxQueue")
        If (xmlNodeToRead Is Nothing = False) Then
            Me._MeanMaxQueue.LoadFromXml(xmlNodeToRead)
        End If
        xmlNodeToRead = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
        If (xmlNodeToRead Is Nothing = False) Then
            Me._FlowDuringGapAccepting.LoadFromXml(xmlNodeToRead)
        End If
        xmlNodeToRead = xmlNode.SelectSingleNode("WeightedCostOfDelay")
        If (xmlNodeToRead Is Nothing = False) Then
            Me._WeightedCostOfDelay.LoadFromXml(xmlNodeToRead)
        End If
        xmlNodeToRead = xmlNode.SelectSingleNode("PerformanceIndex")
        If (xmlNodeToRead Is Nothing = False) Then
            Me._PerformanceIndex.LoadFromXml(xmlNodeToRead)
        End If

    End Sub
    ''' <summary>
    ''' Writes nothing at all, not even the wrapper tags, when the permission check rejects this
    ''' object and its schema. Otherwise it emits one PedestrianSummary element whose nine children
    ''' always appear in the same fixed order.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_oSchema) = False Then
            Exit Sub
        End If
        ' Opening and closing tags end with a line break while the nine value elements use Write,
        ' so all nine land on a single line between them.
        streamWriter.WriteLine("<PedestrianSummary>")

        Dim strXML As String = Me._DegreeOfSaturation.ToXmlValue()
        ' An empty value gives a self-closing element; otherwise the text is placed between
        ' opening and closing tags, so a value text of 0.85 is written inside a DegreeOfSaturation
        ' element exactly as returned, with nothing added.
        If strXML = "" Then
            streamWriter.Write("<DegreeOfSaturation/>")
        Else
            streamWriter.Write("<DegreeOfSaturation>" & strXML & "</DegreeOfSaturation>")
        End If

        strXML = Me._CalculatedFlowEnteringLTS.ToXmlValue()
        If strXML = "" Then
            streamWriter.Write("<CalculatedFlowEnteringLTS/>")
        Else
            streamWriter.Write("<CalculatedFlowEnteringLTS>" & strXML & "</CalculatedFlowEnteringLTS>")
        End If

        strXML = Me._CalculatedSatFlow.ToXmlValue()
        If strXML = "" Then
            streamWriter.Write("<CalculatedSatFlow/>")
        Else
            streamWriter.Write("<CalculatedSatFlow>" & strXML & "</CalculatedSatFlow>")
        End If

        strXML = Me._ActualGreen.ToXmlValue()
        If strXML = "" Then
            streamWriter.Write("<ActualGreen/>")
        Else
            streamWriter.Write("<ActualGreen>" & strXML & "</ActualGreen>")
        End If

        strXML = Me._MeanDelayPerPCU.ToXmlValue()
        If strXML = "" Then
            streamWriter.Write("<MeanDelayPerPCU/>")
        Else
            streamWriter.Write("<MeanDelayPerPCU>" & strXML & "</MeanDelayPerPCU>")
        End If

        strXML = Me._MeanMaxQueue.ToXmlValue()
        If strXML = "" Then
            streamWriter.Write("<MeanMaxQueue/>")
        Else
            streamWriter.Write("<MeanMaxQueue>" & strXML & "</MeanMaxQueue>")
        End If

        strXML = Me._FlowDuringGapAccepting.ToXmlValue()
        If strXML = "" Then
            streamWriter.Write("<FlowDuringGapAccepting/>")
        Else
            streamWriter.Write("<FlowDuringGapAccepting>" & strXML & "</FlowDuringGapAccepting>")
        End If

        strXML = Me._WeightedCostOfDelay.ToXmlValue()
        If strXML = "" Then
            streamWriter.Write("<WeightedCostOfDelay/>")
        Else
            streamWriter.Write("<WeightedCostOfDelay>" & strXML & "</WeightedCostOfDelay>")
        End If

        strXML = Me._PerformanceIndex.ToXmlValue()
        If strXML = "" Then
            streamWriter.Write("<PerformanceIndex/>")
        Else
            streamWriter.Write("<PerformanceIndex>" & strXML & "</PerformanceIndex>")
        End If

        streamWriter.WriteLine("</PedestrianSummary>")

    End Sub

    ''' <summary>
    ''' Raised for a change in any of the nine children.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' One handler serves all nine children; the sender tells which one changed.
    ''' </summary>
    Private Sub DataChangeHandler(ByVal sender As Core.IHierarchyNode, ByVal ea As Core.IDataChangeArgs) Handles _
        _DegreeOfSaturation.DataChangedEvent, _
        _CalculatedFlowEnteringLTS.DataChangedEvent, _
        _CalculatedSatFlow.DataChangedEvent, _
        _ActualGreen.DataChangedEvent, _
        _MeanDelayPerPCU.DataChangedEvent, _
        _MeanMaxQueue.DataChangedEvent, _
        _FlowDuringGapAccepting.DataChangedEvent, _
        _WeightedCostOfDelay.DataChangedEvent, _
        _PerformanceIndex.DataChangedEvent

        ' Passes the original child as sender and the args unchanged rather than substituting Me,
        ' so listeners see the child that changed.
        RaiseEvent DataChangedEvent(sender, ea)

    End Sub

#End Region

End Class
End Namespace
