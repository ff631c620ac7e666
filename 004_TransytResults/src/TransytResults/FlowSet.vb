' Holds one time segment's flow results and moves them between the model tree, XML input and XML
' text output. Every constructor builds six child nodes that know this record as their owner, so a
' FlowSet never has missing children until it is disposed. Values arrive in one of two ways:
' WriteXml reads a Flows element, or AddChild copies them from another FlowSet after the clone
' constructor has built a value-free structure with the same schemas, which is the order Merge
' follows. WriteText emits a Flows element using the same attribute and element names that
' WriteXml looks for. After Dispose every child property returns Nothing.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Namespace TransytResults
    ''' <summary>
    ''' Data record for one time segment's flows under a ExitLinkSourcesSource parent. It holds the segment
    ''' number, three flow totals, a PCU factor and a demand-set group, and passes every child
    ''' change up through DataChangedEvent.
    ''' </summary>
    Public Class FlowSet
        Implements IDisposable
        Implements IModelObject
        Implements IMembershipItem
        Implements ITimeSegmentItem
        Implements IFlowInput
#Region " Member Variables"
        ''' <summary>
        ''' Raised only from Child_DataChanged with the child's own sender and arguments, so
        ''' listeners can tell which field changed.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Cleared by Dispose; Parent and the IHierarchyNode view both return this same reference.
        ''' </summary>
        Private m_Parent As ExitLinkSourcesSource
        ''' <summary>
        ''' Set once in a constructor, either looked up as the parent's "Flows" child or taken from
        ''' the record being cloned.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaElement
        ''' <summary>
        ''' Changed only through the IsInCollection setter, so new records, including clones made by
        ''' Merge, start with False.
        ''' </summary>
        Private m_IsInCollection As Boolean = False
#End Region
#Region " Constructors/Destructors"
        ''' <summary>
        ''' Same as passing SetDefaults True, so the five scalar fields receive their initial
        ''' values.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkSourcesSource)
            Me.New(parentIn, True)
        End Sub
        Public Sub New(ByVal parentIn As ExitLinkSourcesSource, ByVal SetDefaults As Boolean)
            Me.m_Parent = parentIn
            ' The parent's schema is read first, so a Nothing parent fails here; "Flows" is also
            ' the element name WriteText emits.
            Me.m_Schema = Me.m_Parent.Schema.Children("Flows")
            ' Each child gets Me as its owner plus its schema name; because the fields are
            ' declared WithEvents, these assignments also attach Child_DataChanged to each child's
            ' DataChangedEvent.
            Me._AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
            Me._TotalFlow = New PcuFlowItem(Me, "TotalFlow")
            Me._TotalFlowPCU = New FlowPcuNode(Me, "TotalFlowPCU")
            Me._TotalFlowVeh = New FlowNode(Me, "TotalFlowVeh")
            Me._PCUFactor = New DoubleField(Me, "PCUFactor")
            Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
            ' Only the five scalar fields are initialised; DemandSetDataGroup keeps whatever state
            ' its constructor gives it, whether or not SetDefaults is True.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttTimeSegment)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlowPCU)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlowVeh)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PCUFactor)
            End If
        End Sub
        ''' <summary>
        ''' Builds children from the source's schemas without copying any values and without
        ''' applying defaults; the parent's schema is never read, so it need not have a Flows child.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkSourcesSource, ByVal itemToClone As FlowSet)
            Me.m_Parent = parentIn
            Me.m_Schema = itemToClone.Schema
            Me._AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
            Me._TotalFlow = New PcuFlowItem(Me, itemToClone._TotalFlow.Schema)
            Me._TotalFlowPCU = New FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)
            Me._TotalFlowVeh = New FlowNode(Me, itemToClone._TotalFlowVeh.Schema)
            Me._PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
            Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        End Sub
#End Region
#Region " Properties not used in serialisation"
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me.m_IsDisposed
            End Get
        End Property
        Public ReadOnly Property Parent() As ExitLinkSourcesSource
            Get
                Return Me.m_Parent
            End Get
        End Property
        ''' <summary>
        ''' Explicit interface member: IHierarchyNode callers get the same parent typed as
        ''' IModelObject, while Parent keeps the concrete type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return Me.m_Parent
            End Get
        End Property
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return Me.m_Schema
            End Get
        End Property
        ''' <summary>
        ''' A plain flag with no side effects here; nothing in this class sets it, so it changes
        ''' only when a caller assigns it.
        ''' </summary>
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return Me.m_IsInCollection
            End Get
            Set(ByVal value As Boolean)
                Me.m_IsInCollection = value
            End Set
        End Property
#End Region
#Region " Properties used in serialisation"
#Region "member variable ReportedIntField AttTimeSegment"
        ''' <summary>
        ''' WithEvents lets the Handles clause on Child_DataChanged follow this field: reassigning
        ''' it, including to Nothing in Dispose, moves or drops the subscription.
        ''' </summary>
        Private WithEvents _AttTimeSegment As ReportedIntField
        <CollectionItem(True, False)> _
        Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ITimeSegmentItem.AttTimesegment
            Get
                Return Me._AttTimeSegment
            End Get
        End Property
#End Region
#Region "member variable PcuFlowItem TotalFlow"
        Private WithEvents _TotalFlow As PcuFlowItem
        <CollectionItem(True, False)> _
        Public ReadOnly Property TotalFlow() As PcuFlowItem Implements IFlowInput.TotalFlow
            Get
                Return Me._TotalFlow
            End Get
        End Property
#End Region
#Region "member variable FlowPcuNode TotalFlowPCU"
        Private WithEvents _TotalFlowPCU As FlowPcuNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property TotalFlowPCU() As FlowPcuNode Implements IFlowInput.TotalFlowPCU
            Get
                Return Me._TotalFlowPCU
            End Get
        End Property
#End Region
#Region "member variable FlowNode TotalFlowVeh"
        Private WithEvents _TotalFlowVeh As FlowNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property TotalFlowVeh() As FlowNode Implements IFlowInput.TotalFlowVeh
            Get
                Return Me._TotalFlowVeh
            End Get
        End Property
#End Region
#Region "member variable DoubleField PCUFactor"
        Private WithEvents _PCUFactor As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property PCUFactor() As DoubleField Implements IFlowInput.PCUFactor
            Get
                Return Me._PCUFactor
            End Get
        End Property
#End Region
#Region "member variable DemandSetNode DemandSetDataGroup"
        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
            Get
                Return Me._DemandSetDataGroup
            End Get
        End Property
#End Region
#End Region
#Region " IDisposable"
        Private m_IsDisposed As Boolean
        ''' <summary>
        ''' The m_IsDisposed guard makes a second call do nothing. Children are released only when
        ''' disposing is True, but the flag is set in both cases.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_IsDisposed Then
                If disposing Then
                    Me._AttTimeSegment.Dispose()
                    ' Setting a WithEvents field to Nothing also unhooks Child_DataChanged, so the
                    ' disposed child no longer reports through this record.
                    Me._AttTimeSegment = Nothing
                    Me._TotalFlow.Dispose()
                    Me._TotalFlow = Nothing
                    Me._TotalFlowPCU.Dispose()
                    Me._TotalFlowPCU = Nothing
                    Me._TotalFlowVeh.Dispose()
                    Me._TotalFlowVeh = Nothing
                    Me._PCUFactor.Dispose()
                    Me._PCUFactor = Nothing
                    Me._DemandSetDataGroup.Dispose()
                    Me._DemandSetDataGroup = Nothing
                    ' Dropping the parent reference means Parent and the IHierarchyNode view both
                    ' return Nothing after disposal.
                    Me.m_Parent = Nothing
                End If
            End If
            Me.m_IsDisposed = True
        End Sub
        Public Sub Dispose() Implements System.IDisposable.Dispose
            Me.Dispose(True)
            ' Cleanup has already run, so the runtime is told not to finalize this object.
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#Region " Create copy"
        ''' <summary>
        ''' parentIn is converted implicitly to ExitLinkSourcesSource, so any other parent type throws
        ''' InvalidCastException. The copy takes two steps: the clone constructor creates the
        ''' structure, then AddChild copies the values.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentCast As ExitLinkSourcesSource = parentIn
            Dim newClone As New FlowSet(parentCast, Me)
            newClone.AddChild(Me)
            ' Nothing here adds the clone to parentCast's collections, and the clone's
            ' IsInCollection is still False.
            Return newClone
        End Function
        Public Sub AddChild(ByVal itemToCopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Implicit conversion: an IHierarchyNode that is not a FlowSet throws
            ' InvalidCastException before any field is touched.
            Dim itemCast As FlowSet = itemToCopyFrom
            ' Scalar fields are overwritten through CopyFrom, while the demand-set group is merged
            ' through its own AddChild. This fails on a disposed record, whose fields are Nothing.
            Me._AttTimeSegment.CopyFrom(itemCast._AttTimeSegment)
            Me._TotalFlow.CopyFrom(itemCast._TotalFlow)
            Me._TotalFlowPCU.CopyFrom(itemCast._TotalFlowPCU)
            Me._TotalFlowVeh.CopyFrom(itemCast._TotalFlowVeh)
            Me._PCUFactor.CopyFrom(itemCast._PCUFactor)
            Me._DemandSetDataGroup.AddChild(itemCast._DemandSetDataGroup)
        End Sub
#End Region 'Methods used to create Copy
#Region " Serialisation"
        ''' <summary>loads the contents of FlowSet from XML</summary>
        ''' <param name="xmlNode">The XmlNode to read the data from</param>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
            ' Reads rather than writes. Each value is looked up relative to xmlNode and loaded
            ' into its child; a missing attribute or element leaves that field's current value,
            ' such as a constructor default, in place.
            Dim node As XmlNode
            ' TimeSegment is an attribute ("@" in the XPath), matching the attribute WriteText
            ' puts on the Flows start tag; every other value is a child element.
            node = xmlNode.SelectSingleNode("@TimeSegment")
            If node IsNot Nothing Then
                Me._AttTimeSegment.LoadFromXml(node)
            End If
            node = xmlNode.SelectSingleNode("TotalFlow")
            If node IsNot Nothing Then
                Me._TotalFlow.LoadFromXml(node)
            End If
            node = xmlNode.SelectSingleNode("TotalFlowPCU")
            If node IsNot Nothing Then
                Me._TotalFlowPCU.LoadFromXml(node)
            End If
            node = xmlNode.SelectSingleNode("TotalFlowVeh")
            If node IsNot Nothing Then
                Me._TotalFlowVeh.LoadFromXml(node)
            End If
            node = xmlNode.SelectSingleNode("PCUFactor")
            If node IsNot Nothing Then
                Me._PCUFactor.LoadFromXml(node)
            End If
            node = xmlNode.SelectSingleNode("DemandSetDataGroup")
            If node IsNot Nothing Then
                ' The group is loaded with ReadXml and written with GetXmlText, while the scalar
                ' fields use LoadFromXml and ToXmlValue.
                Me._DemandSetDataGroup.ReadXml(node)
            End If
        End Sub
        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
            ' If the schema check fails, nothing is written, not even an empty Flows element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
                ' Example: with a time segment of "2" and a TotalFlow text of "450", the output
                ' starts with <Flows TimeSegment="2"> on its own line, followed by
                ' <TotalFlow>450</TotalFlow>.
                streamWriter.Write("<Flows")
                streamWriter.Write(" TimeSegment=""")
                streamWriter.Write(Me._AttTimeSegment.ToXmlValue())
                streamWriter.Write("""")
                streamWriter.WriteLine(">")
                ' Each field's text is placed between tags by string concatenation; an empty
                ' string becomes a self-closing tag, so the element is still present.
                Dim valueAsText As String
                valueAsText = Me._TotalFlow.ToXmlValue()
                If valueAsText = "" Then
                    streamWriter.Write("<TotalFlow/>")
                Else
                    streamWriter.Write("<TotalFlow>" & valueAsText & "</TotalFlow>")
                End If
                valueAsText = Me._TotalFlowPCU.ToXmlValue()
                If valueAsText = "" Then
                    streamWriter.Write("<TotalFlowPCU/>")
                Else
                    streamWriter.Write("<TotalFlowPCU>" & valueAsText & "</TotalFlowPCU>")
                End If
                valueAsText = Me._TotalFlowVeh.ToXmlValue()
                If valueAsText = "" Then
                    streamWriter.Write("<TotalFlowVeh/>")
                Else
                    streamWriter.Write("<TotalFlowVeh>" & valueAsText & "</TotalFlowVeh>")
                End If
                valueAsText = Me._PCUFactor.ToXmlValue()
                If valueAsText = "" Then
                    streamWriter.Write("<PCUFactor/>")
                Else
                    streamWriter.Write("<PCUFactor>" & valueAsText & "</PCUFactor>")
                End If
                ' GetXmlText is the group's counterpart to ToXmlValue; an empty result gives
                ' <DemandSetDataGroup/>.
                valueAsText = Me._DemandSetDataGroup.GetXmlText()
                If valueAsText = "" Then
                    streamWriter.Write("<DemandSetDataGroup/>")
                Else
                    streamWriter.Write("<DemandSetDataGroup>" & valueAsText & "</DemandSetDataGroup>")
                End If
                ' The child elements are written without line breaks, so they share one line
                ' between the start-tag line and this closing line.
                streamWriter.WriteLine("</Flows>")
            End If
        End Sub
#End Region
#Region " Delegates"
        ''' <summary>
        ''' One handler serves all six children. Sender is passed on unchanged, so a listener sees,
        ''' for example, the TotalFlow node as the source rather than this FlowSet.
        ''' </summary>
        Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal change As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _TotalFlow.DataChangedEvent, _TotalFlowPCU.DataChangedEvent, _TotalFlowVeh.DataChangedEvent, _PCUFactor.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, change)
        End Sub
#End Region
    End Class
End Namespace
