' Holds one flows record under a path segment source: a time segment attribute, a total flow in
' three forms (plain, PCU and vehicle), a PCU factor and a nested demand set group. The
' constructors build each child field against this object's schema element. The default
' constructor can also initialise field defaults, while the clone constructor only reuses another
' instance's schemas. Merge and AddChild use the clone constructor first and then copy the values
' across. WriteXml loads values from an XML node, and WriteText streams them out as a Flows
' element. Change events from every child are re-raised as this object's own DataChangedEvent.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Xml
Imports System.IO
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class PathSegmentFlows
  Implements IDisposable
  Implements IModelObject
  Implements IMembershipItem
  Implements ITimeSegmentItem
  Implements IFlowInput

  Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
  ''' <summary>
  ''' Set once by a constructor and cleared only on dispose, after which both parent properties
  ''' return Nothing.
  ''' </summary>
  Private parentSource As PathSegmentsPathSegmentSourcesSource
  Public ReadOnly Property Parent As PathSegmentsPathSegmentSourcesSource
    Get
      Parent = parentSource
    End Get
  End Property
  ''' <summary>
  ''' Explicit interface member that exposes the same parent as an IModelObject for generic
  ''' hierarchy walks.
  ''' </summary>
  Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
    Get
      IHierarchyNode_Parent = parentSource
    End Get
  End Property
  Private ReadOnly schemaElement As SchemaElement
  Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
    Get
      Schema = schemaElement
    End Get
  End Property
  ''' <summary>
  ''' Starts as False and is changed only through the property setter; nothing in this class sets
  ''' it.
  ''' </summary>
  Private inCollection As Boolean = False
  Public Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
    Get
      Return inCollection
    End Get
    Set(ByVal value As Boolean)
      inCollection = value
    End Set
  End Property

  ' Properties
  Private WithEvents _AttTimeSegment As ReportedIntField
  <CollectionItem(True, False)>
  Public ReadOnly Property AttTimesegment As ReportedIntField Implements ITimeSegmentItem.AttTimesegment
    Get
      Return _AttTimeSegment
    End Get
  End Property
  Private WithEvents _TotalFlow As PcuFlowItem
  <CollectionItem(True, False)>
  Public ReadOnly Property TotalFlow As PcuFlowItem Implements IFlowInput.TotalFlow
    Get
      Return _TotalFlow
    End Get
  End Property
  Private WithEvents _TotalFlowPCU As FlowPcuNode
  <CollectionItem(True, False)>
  Public ReadOnly Property TotalFlowPCU As FlowPcuNode Implements IFlowInput.TotalFlowPCU
    Get
      Return _TotalFlowPCU
    End Get
  End Property
  Private WithEvents _TotalFlowVeh As FlowNode
  <CollectionItem(True, False)>
  Public ReadOnly Property TotalFlowVeh As FlowNode Implements IFlowInput.TotalFlowVeh
    Get
      Return _TotalFlowVeh
    End Get
  End Property
  Private WithEvents _PCUFactor As DoubleField
  <CollectionItem(True, False)>
  Public ReadOnly Property PCUFactor As DoubleField Implements IFlowInput.PCUFactor
    Get
      Return _PCUFactor
    End Get
  End Property
  ''' <summary>
  ''' Unlike the other children, this group is not part of IFlowInput and is handled as a nested
  ''' node. It is merged with AddChild rather than CopyFrom, read with ReadXml, written with
  ''' GetXmlText, and never default-initialised.
  ''' </summary>
  Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
  <CollectionItem(True, False)>
  Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
    Get
      Return _DemandSetDataGroup
    End Get
  End Property
  Public Sub New(ByVal parentIn As PathSegmentsPathSegmentSourcesSource)
    ' Shortcut that always applies field defaults.
    Me.New(parentIn, True)
  End Sub
  Public Sub New(ByVal parentIn As PathSegmentsPathSegmentSourcesSource, ByVal SetDefaults As Boolean)
    parentSource = parentIn
    ' The parent must be non-null and already carry its schema, because the Flows element is
    ' looked up among that schema's children by name.
    schemaElement = parentSource.Schema.Children.Item("Flows")
    _AttTimeSegment = new ReportedIntField(Me, "TimeSegment")
    _TotalFlow = new PcuFlowItem(Me, "TotalFlow")
    _TotalFlowPCU = new FlowPcuNode(Me, "TotalFlowPCU")
    _TotalFlowVeh = new FlowNode(Me, "TotalFlowVeh")
    _PCUFactor = new DoubleField(Me, "PCUFactor")
    _DemandSetDataGroup = new DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
    ' Passing False leaves the fields as constructed, for callers that will fill them from XML or
    ' another instance.
    If SetDefaults Then
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlow)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowPCU)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowVeh)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
    End If
  End Sub
  ''' <summary>
  ''' Copies only schema references, not values, so the new instance is empty until AddChild or
  ''' another load fills it.
  ''' </summary>
  Public Sub New(ByVal parentIn As PathSegmentsPathSegmentSourcesSource, ByVal itemToClone As PathSegmentFlows)
    parentSource = parentIn
    schemaElement = itemToClone.Schema
    _AttTimeSegment = new ReportedIntField(Me,itemToClone._AttTimeSegment.Schema)
    _TotalFlow = new PcuFlowItem(Me,itemToClone._TotalFlow.Schema)
    _TotalFlowPCU = new FlowPcuNode(Me,itemToClone._TotalFlowPCU.Schema)
    _TotalFlowVeh = new FlowNode(Me,itemToClone._TotalFlowVeh.Schema)
    _PCUFactor = new DoubleField(Me,itemToClone._PCUFactor.Schema)
    _DemandSetDataGroup = new DataTypes.DemandSetNode(Me,itemToClone._DemandSetDataGroup.Schema)
  End Sub
  Private disposedValue As Boolean
  Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
    Get
      Return disposedValue
    End Get
  End Property
  Protected Overridable Sub Dispose(ByVal DisposingIn As Boolean)
    ' disposedValue is set even when DisposingIn is False, so a repeated call does nothing. Once
    ' disposed, the fields are Nothing and the object must not be used.
    If Not disposedValue Then
      If DisposingIn Then
        _AttTimeSegment.Dispose()
        _AttTimeSegment = Nothing
        _TotalFlow.Dispose()
        _TotalFlow = Nothing
        _TotalFlowPCU.Dispose()
        _TotalFlowPCU = Nothing
        _TotalFlowVeh.Dispose()
        _TotalFlowVeh = Nothing
        _PCUFactor.Dispose()
        _PCUFactor = Nothing
        _DemandSetDataGroup.Dispose()
        _DemandSetDataGroup = Nothing
        parentSource = Nothing
      End If
    End If
    disposedValue = True
  End Sub
  Public Sub Dispose() Implements IDisposable.Dispose
    Me.Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
  Public Function Merge(ByVal Parent As IModelObject) As IModelObject Implements IModelObject.Merge
    ' Parent must be a PathSegmentsPathSegmentSourcesSource or CType throws. The result is a new
    ' instance under that parent holding this object's values, and this object is left unchanged.
    Dim newParent As PathSegmentsPathSegmentSourcesSource = CType(Parent,PathSegmentsPathSegmentSourcesSource)
    Dim newItem = New PathSegmentFlows(newParent,Me)
    newItem.AddChild(Me)
    Merge = newItem
  End Function
  Public Sub AddChild(ByVal ItemToCloneIn As IHierarchyNode) Implements IHierarchyNode.AddChild
    ' The argument must be a PathSegmentFlows. The five simple fields are overwritten through
    ' CopyFrom, while the demand set is combined through its own AddChild.
    Dim source = CType(ItemToCloneIn,PathSegmentFlows)
    _AttTimeSegment.CopyFrom(source._AttTimeSegment)
    _TotalFlow.CopyFrom(source._TotalFlow)
    _TotalFlowPCU.CopyFrom(source._TotalFlowPCU)
    _TotalFlowVeh.CopyFrom(source._TotalFlowVeh)
    _PCUFactor.CopyFrom(source._PCUFactor)
    _DemandSetDataGroup.AddChild(source._DemandSetDataGroup)
  End Sub

  Public Sub WriteXml(ByVal XmlNodeIn As XmlNode) Implements IModelObject.WriteXml
    ' Each value is optional: a missing node leaves the current value in place. TimeSegment is
    ' read as an attribute, and the rest are read as child elements.
    Dim xmlNode = XmlNodeIn.SelectSingleNode("@TimeSegment")
    If Not xmlNode Is Nothing Then
      _AttTimeSegment.LoadFromXml(xmlNode)
    End If
    Dim xmlNode0 = XmlNodeIn.SelectSingleNode("TotalFlow")
    If Not xmlNode0 Is Nothing Then
      _TotalFlow.LoadFromXml(xmlNode0)
    End If
    Dim xmlNode1 = XmlNodeIn.SelectSingleNode("TotalFlowPCU")
    If Not xmlNode1 Is Nothing Then
      _TotalFlowPCU.LoadFromXml(xmlNode1)
    End If
    Dim xmlNode2 = XmlNodeIn.SelectSingleNode("TotalFlowVeh")
    If Not xmlNode2 Is Nothing Then
      _TotalFlowVeh.LoadFromXml(xmlNode2)
    End If
    Dim xmlNode3 = XmlNodeIn.SelectSingleNode("PCUFactor")
    If Not xmlNode3 Is Nothing Then
      _PCUFactor.LoadFromXml(xmlNode3)
    End If
    Dim xmlNode4 = XmlNodeIn.SelectSingleNode("DemandSetDataGroup")
    If Not xmlNode4 Is Nothing Then
      _DemandSetDataGroup.ReadXml(xmlNode4)
    End If
  End Sub
  Public Sub WriteText(ByVal streamWriterIn As StreamWriter) Implements IModelObject.WriteText
    ' When the schema is not permitted, nothing is written at all, not even an empty Flows
    ' element.
    If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
      streamWriterIn.Write("<Flows")
      ' The value is placed between double quotes (Chr(34)) exactly as ToXmlValue returns it.
      streamWriterIn.Write(" TimeSegment=" & Chr(34) & _AttTimeSegment.ToXmlValue() & Chr(34))
      streamWriterIn.WriteLine(">")
      Dim s As String
      s = _TotalFlow.ToXmlValue()
      ' An empty value becomes a self-closing tag, so every child element is always present. For
      ' example, if PCUFactor yields "2" the writer emits <PCUFactor>2</PCUFactor>, and if it
      ' yields "" it emits <PCUFactor/>.
      if s = "" Then
        streamWriterIn.Write("<TotalFlow/>")
      else
        streamWriterIn.Write("<TotalFlow>" & s & "</TotalFlow>")
      end if
      s = _TotalFlowPCU.ToXmlValue()
      if s = "" Then
        streamWriterIn.Write("<TotalFlowPCU/>")
      else
        streamWriterIn.Write("<TotalFlowPCU>" & s & "</TotalFlowPCU>")
      end if
      s = _TotalFlowVeh.ToXmlValue()
      if s = "" Then
        streamWriterIn.Write("<TotalFlowVeh/>")
      else
        streamWriterIn.Write("<TotalFlowVeh>" & s & "</TotalFlowVeh>")
      end if
      s = _PCUFactor.ToXmlValue()
      if s = "" Then
        streamWriterIn.Write("<PCUFactor/>")
      else
        streamWriterIn.Write("<PCUFactor>" & s & "</PCUFactor>")
      end if
      ' GetXmlText supplies the group's inner markup, which is wrapped in a DemandSetDataGroup
      ' element here.
      s = _DemandSetDataGroup.GetXmlText()
      if s = "" Then
        streamWriterIn.Write("<DemandSetDataGroup/>")
      else
        streamWriterIn.Write("<DemandSetDataGroup>" & s & "</DemandSetDataGroup>")
      end if
      ' Only the opening tag and this closing tag end with a newline, so the child elements share
      ' a single line.
      streamWriterIn.WriteLine("</Flows>")
    End If
  End Sub
  Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _TotalFlow.DataChangedEvent, _TotalFlowPCU.DataChangedEvent, _TotalFlowVeh.DataChangedEvent, _PCUFactor.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
    ' Forwards the original sender, so listeners on this object can tell which child changed.
    RaiseEvent DataChangedEvent(sender, e)
  End Sub
End Class

End Namespace
