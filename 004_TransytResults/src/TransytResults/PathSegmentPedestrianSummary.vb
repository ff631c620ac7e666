' Holds the pedestrian summary results of one path segment as nine child value nodes, each tied to
' a same-named schema child and XML element. The constructors build the nodes in one of two ways:
' by name under the parent's PedestrianSummary schema, or by reusing another instance's child
' schemas. Merge pairs the cloning constructor with AddChild so that a new instance carries copied
' values. WriteXml reads the nodes from child elements, and WriteText emits them as one
' PedestrianSummary element. Any child change event is passed up through DataChangedEvent, and
' Dispose releases the children and drops the parent link.
Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults


  ''' <summary>
  ''' Pedestrian summary results under a PathSegmentResults. There is one child field per result, and
  ''' each is created, defaulted, copied, loaded, written and disposed in the same fixed order.
  ''' </summary>
  Public Class PathSegmentPedestrianSummary
    Implements IModelObject, IResultsPedestrianSummary

    ''' <summary>
    ''' Raised by OnItemDataChanged whenever any child node reports a change, so listeners on this
    ''' summary see edits to its results without subscribing to each child.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set once in a constructor and never reassigned; WriteText checks it to decide whether
    ''' anything is written at all.
    ''' </summary>
    Private ReadOnly _schema As SchemaElement
    ''' <summary>
    ''' Cleared by Dispose, so both Parent and the interface Parent return Nothing after disposal.
    ''' </summary>
    Private _parent As PathSegmentResults
    Public ReadOnly Property Parent As PathSegmentResults
      Get
        Return _parent
      End Get
    End Property
    ''' <summary>
    ''' Private so that the interface member exposes the parent as IModelObject, while the public
    ''' Parent keeps the concrete PathSegmentResults type.
    ''' </summary>
    Private ReadOnly Property ParentNode As IModelObject Implements IHierarchyNode.Parent
      Get
        Return _parent
      End Get
    End Property
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
      Get
        Return _schema
      End Get
    End Property

    Public Sub New(parentIn As PathSegmentResults)
      ' Defaults are applied here, so a summary built with only a parent starts with initialized
      ' values.
      Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' Passing False skips InitializeFieldValue, so the fields keep whatever their constructors set.
    ''' </summary>
    Public Sub New(parentIn As PathSegmentResults, SetDefaults As Boolean)
      MyBase.New()

      _parent = parentIn

      ' parentIn must not be Nothing, since its schema is read here. This key is also the element
      ' name that WriteText emits around the fields.
      _schema = _parent.Schema.Children("PedestrianSummary")

      ' Each string is both the child's schema name and the XML element name that WriteXml looks
      ' up and WriteText writes, so renaming a result means changing all three places together.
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
    Public Sub New(parentIn As PathSegmentResults, itemToClone As PathSegmentPedestrianSummary)
      MyBase.New()

      _parent = parentIn

      ' Schemas come from itemToClone rather than from parentIn, so the copy keeps the source's
      ' schemas even under a different parent.
      _schema = itemToClone.Schema

      ' Children are created without defaults or values; Merge fills them afterwards through
      ' AddChild.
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
    ''' WithEvents lets OnItemDataChanged handle this node's DataChangedEvent, and the same holds
    ''' for every private child field below.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property DegreeOfSaturation As DoubleField Implements IResultsPedestrianSummary.DegreeOfSaturation
      Get
        Return _DegreeOfSaturation
      End Get
    End Property
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedFlowEnteringLTS
      Get
        Return _CalculatedFlowEnteringLTS
      End Get
    End Property
    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedSatFlow
      Get
        Return _CalculatedSatFlow
      End Get
    End Property
    Private WithEvents _ActualGreen As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property ActualGreen As DoubleField Implements IResultsPedestrianSummary.ActualGreen
      Get
        Return _ActualGreen
      End Get
    End Property
    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements IResultsPedestrianSummary.MeanDelayPerPCU
      Get
        Return _MeanDelayPerPCU
      End Get
    End Property
    Private WithEvents _MeanMaxQueue As ScalarNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property MeanMaxQueue As ScalarNode Implements IResultsPedestrianSummary.MeanMaxQueue
      Get
        Return _MeanMaxQueue
      End Get
    End Property
    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements IResultsPedestrianSummary.FlowDuringGapAccepting
      Get
        Return _FlowDuringGapAccepting
      End Get
    End Property
    Private WithEvents _WeightedCostOfDelay As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements IResultsPedestrianSummary.WeightedCostOfDelay
      Get
        Return _WeightedCostOfDelay
      End Get
    End Property
    Private WithEvents _PerformanceIndex As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property PerformanceIndex As DoubleField Implements IResultsPedestrianSummary.PerformanceIndex
      Get
        Return _PerformanceIndex
      End Get
    End Property

#Region "IDisposable"

    ''' <summary>
    ''' Becomes True after the first Dispose call, whether or not disposing was True.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
      Get
        Return disposedValue
      End Get
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
      ' A second call skips the release, so the children are not disposed twice.
      If Not Me.disposedValue Then
        If disposing Then
          _DegreeOfSaturation.Dispose()
          ' Setting a WithEvents field to Nothing also detaches OnItemDataChanged from that child.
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
          ' After this, Parent returns Nothing and the summary no longer references its owner.
          _parent = Nothing
        End If
      End If
      ' Set outside the disposing check, so Dispose(False) marks the object disposed without
      ' releasing any children.
      Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
      Dispose(True)
      ' Dispose(True) has already released everything, so the runtime is told not to run
      ' finalization for this object.
      GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Parent must be a PathSegmentResults, or the conversion fails with an InvalidCastException. The
    ''' returned item holds copies of this item's values, and this item is left unchanged.
    ''' </summary>
    Public Function Merge(Parent As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim newParent As PathSegmentResults = Parent
      ' The cloning constructor copies only the schemas; the values arrive in the next step.
      Dim newItem As PathSegmentPedestrianSummary = New PathSegmentPedestrianSummary(newParent, Me)
      ' Copies each of this item's child values into the new item through the children's CopyFrom.
      newItem.AddChild(Me)
      Return newItem
    End Function
    Public Sub AddChild(itemToCopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
      ' itemToCopyFrom must be a PathSegmentPedestrianSummary, or the conversion fails before anything is
      ' copied.
      Dim otherItem As PathSegmentPedestrianSummary = itemToCopyFrom
      ' Copying goes field by field in declaration order. If one CopyFrom call throws, the fields
      ' before it have already been overwritten.
      _DegreeOfSaturation.CopyFrom(otherItem._DegreeOfSaturation)
      _CalculatedFlowEnteringLTS.CopyFrom(otherItem._CalculatedFlowEnteringLTS)
      _CalculatedSatFlow.CopyFrom(otherItem._CalculatedSatFlow)
      _ActualGreen.CopyFrom(otherItem._ActualGreen)
      _MeanDelayPerPCU.CopyFrom(otherItem._MeanDelayPerPCU)
      _MeanMaxQueue.CopyFrom(otherItem._MeanMaxQueue)
      _FlowDuringGapAccepting.CopyFrom(otherItem._FlowDuringGapAccepting)
      _WeightedCostOfDelay.CopyFrom(otherItem._WeightedCostOfDelay)
      _PerformanceIndex.CopyFrom(otherItem._PerformanceIndex)
    End Sub

    ''' <summary>
    ''' Reads values into the children: each direct child element of xmlNode whose name matches a
    ''' field is handed to that field's LoadFromXml.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
      Dim oXmlNode As XmlNode
      ' SelectSingleNode with a bare name matches only direct child elements, so a value nested
      ' deeper is not found.
      oXmlNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
      ' A missing element leaves that field's current value untouched. For example, XML holding
      ' only ActualGreen updates ActualGreen and keeps the other eight as they were.
      If oXmlNode IsNot Nothing Then
        _DegreeOfSaturation.LoadFromXml(oXmlNode)
      End If
      oXmlNode = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
      If oXmlNode IsNot Nothing Then
        _CalculatedFlowEnteringLTS.LoadFromXml(oXmlNode)
      End If
      oXmlNode = xmlNode.SelectSingleNode("CalculatedSatFlow")
      If oXmlNode IsNot Nothing Then
        _CalculatedSatFlow.LoadFromXml(oXmlNode)
      End If
      oXmlNode = xmlNode.SelectSingleNode("ActualGreen")
      If oXmlNode IsNot Nothing Then
        _ActualGreen.LoadFromXml(oXmlNode)
      End If
      oXmlNode = xmlNode.SelectSingleNode("MeanDelayPerPCU")
      If oXmlNode IsNot Nothing Then
        _MeanDelayPerPCU.LoadFromXml(oXmlNode)
      End If
      oXmlNode = xmlNode.SelectSingleNode("MeanMaxQueue")
      If oXmlNode IsNot Nothing Then
        _MeanMaxQueue.LoadFromXml(oXmlNode)
      End If
      oXmlNode = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
      If oXmlNode IsNot Nothing Then
        _FlowDuringGapAccepting.LoadFromXml(oXmlNode)
      End If
      oXmlNode = xmlNode.SelectSingleNode("WeightedCostOfDelay")
      If oXmlNode IsNot Nothing Then
        _WeightedCostOfDelay.LoadFromXml(oXmlNode)
      End If
      oXmlNode = xmlNode.SelectSingleNode("PerformanceIndex")
      If oXmlNode IsNot Nothing Then
        _PerformanceIndex.LoadFromXml(oXmlNode)
      End If
    End Sub

    Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
      Dim sValue As String
      ' When the checker rejects this schema, nothing is written, not even the enclosing tags.
      If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
        ' Only the opening and closing tags end with a line break; the nine field elements are
        ' written back to back on one line between them.
        writer.WriteLine("<PedestrianSummary>")
        sValue = _DegreeOfSaturation.ToXmlValue()
        ' An empty value is written as a self-closing tag. For example, an empty ActualGreen gives
        ' <ActualGreen/>, while a value of "30" gives <ActualGreen>30</ActualGreen>.
        If (sValue = "") Then
          writer.Write("<DegreeOfSaturation/>")
        Else
          writer.Write("<DegreeOfSaturation>" & sValue & "</DegreeOfSaturation>")
        End If
        ' Each remaining field follows the same pattern as DegreeOfSaturation, in the same order
        ' that WriteXml reads them.
        sValue = _CalculatedFlowEnteringLTS.ToXmlValue()
        If (sValue = "") Then
          writer.Write("<CalculatedFlowEnteringLTS/>")
        Else
          writer.Write("<CalculatedFlowEnteringLTS>" & sValue & "</CalculatedFlowEnteringLTS>")
        End If
        sValue = _CalculatedSatFlow.ToXmlValue()
        If (sValue = "") Then
          writer.Write("<CalculatedSatFlow/>")
        Else
          writer.Write("<CalculatedSatFlow>" & sValue & "</CalculatedSatFlow>")
        End If
        sValue = _ActualGreen.ToXmlValue()
        If (sValue = "") Then
          writer.Write("<ActualGreen/>")
        Else
          writer.Write("<ActualGreen>" & sValue & "</ActualGreen>")
        End If
        sValue = _MeanDelayPerPCU.ToXmlValue()
        If (sValue = "") Then
          writer.Write("<MeanDelayPerPCU/>")
        Else
          writer.Write("<MeanDelayPerPCU>" & sValue & "</MeanDelayPerPCU>")
        End If
        sValue = _MeanMaxQueue.ToXmlValue()
        If (sValue = "") Then
          writer.Write("<MeanMaxQueue/>")
        Else
          writer.Write("<MeanMaxQueue>" & sValue & "</MeanMaxQueue>")
        End If
        sValue = _FlowDuringGapAccepting.ToXmlValue()
        If (sValue = "") Then
          writer.Write("<FlowDuringGapAccepting/>")
        Else
          writer.Write("<FlowDuringGapAccepting>" & sValue & "</FlowDuringGapAccepting>")
        End If
        sValue = _WeightedCostOfDelay.ToXmlValue()
        If (sValue = "") Then
          writer.Write("<WeightedCostOfDelay/>")
        Else
          writer.Write("<WeightedCostOfDelay>" & sValue & "</WeightedCostOfDelay>")
        End If
        sValue = _PerformanceIndex.ToXmlValue()
        If (sValue = "") Then
          writer.Write("<PerformanceIndex/>")
        Else
          writer.Write("<PerformanceIndex>" & sValue & "</PerformanceIndex>")
        End If
        ' Closes the element opened above; it is reached only on the permitted branch, so the tags
        ' always come as a pair.
        writer.WriteLine("</PedestrianSummary>")
      End If
    End Sub
    ''' <summary>
    ''' A single handler serves all nine children. The child's own Container and change arguments
    ''' are forwarded unchanged, so listeners learn which child changed rather than seeing this
    ''' summary as the source.
    ''' </summary>
    Private Sub OnItemDataChanged(Container As IHierarchyNode, PropName As IDataChangeArgs) Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _PerformanceIndex.DataChangedEvent
      RaiseEvent DataChangedEvent(Container, PropName)
    End Sub

  End Class

End Namespace
