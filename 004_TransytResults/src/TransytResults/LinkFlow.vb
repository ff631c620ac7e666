' Holds one time segment's flow results for a link: a time-segment number, the total flow in three
' forms, a PCU factor and a demand-set group, each one a data-type node owned by this object. The
' parent LinkFlowSet creates it, and it takes its schema from the parent's "Flows" child schema.
' The copy constructor builds empty fields on the source's schemas, and Merge then fills them
' through AddChild. WriteXml loads the fields from an XML node and WriteText writes them back as a
' <Flows> element. Every field's change event is raised again as this object's DataChangedEvent,
' so listeners higher in the hierarchy hear of edits.
Option Strict Off
Option Explicit On
Namespace TransytResults
Public Class LinkFlow
  Implements System.IDisposable, Core.IModelObject, Core.IMembershipItem, Core.ITimeSegmentItem, IFlowInput

  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

  ''' <summary>
  ''' Owning set. Dispose clears it, so Parent returns Nothing after disposal.
  ''' </summary>
  Private m_Parent As LinkFlowSet
  Private ReadOnly m_Schema As SchemaModel.SchemaElement
  Public ReadOnly Property Parent() As LinkFlowSet
    Get
      Return m_Parent
    End Get
  End Property

  Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Return m_Parent
    End Get
  End Property

  Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
    Get
      Return m_Schema
    End Get
  End Property

#Region " Constructors "

  Public Sub New(ByVal parentIn As LinkFlowSet)
    Me.New(parentIn, True)


  End Sub

  ''' <summary>
  ''' LinkFlowSet.WriteXml passes False here because it loads the values from XML right after
  ''' construction. True runs InitializeFieldValue on every field except the demand-set group, which
  ''' is never initialized here.
  ''' </summary>
  Public Sub New(ByVal parentIn As LinkFlowSet, ByVal SetDefaults As Boolean)

    MyBase.New()
    m_Parent = parentIn
    ' parentIn must not be Nothing, and its schema must have a "Flows" child, or construction
    ' fails at this lookup.
    m_Schema = m_Parent.Schema.Children("Flows")
    _AttTimeSegment = New DataTypes.ReportedIntField(Me, "TimeSegment")
    _TotalFlow = New DataTypes.PcuFlowItem(Me, "TotalFlow")
    _TotalFlowPCU = New DataTypes.FlowPcuNode(Me, "TotalFlowPCU")
    _TotalFlowVeh = New DataTypes.FlowNode(Me, "TotalFlowVeh")
    _PCUFactor = New DataTypes.DoubleField(Me, "PCUFactor")
    _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
    If SetDefaults Then

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlow)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowPCU)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowVeh)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)


    End If

  End Sub


  ''' <summary>
  ''' Copies only the schema of each field, not its value, so the new object starts with unset
  ''' fields. Merge calls AddChild straight after this to copy the values across.
  ''' </summary>
  Public Sub New(ByVal parentIn As LinkFlowSet, ByVal itemToClone As LinkFlow)

    MyBase.New()
    m_Parent = parentIn
    m_Schema = itemToClone.Schema

    _AttTimeSegment = New DataTypes.ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
    _TotalFlow = New DataTypes.PcuFlowItem(Me, itemToClone._TotalFlow.Schema)
    _TotalFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)
    _TotalFlowVeh = New DataTypes.FlowNode(Me, itemToClone._TotalFlowVeh.Schema)
    _PCUFactor = New DataTypes.DoubleField(Me, itemToClone._PCUFactor.Schema)
    _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
  End Sub

#End Region
#Region " IClonable "

  ''' <summary>
  ''' parentIn must be a LinkFlowSet, or the CType throws. The result shares the source's schemas
  ''' but has its own field objects, filled through AddChild(Me). LinkFlowSet.AddChild calls this
  ''' for each flow so that every copy gets the new set as its parent.
  ''' </summary>
  Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

    Dim parentSet As LinkFlowSet = CType(parentIn, LinkFlowSet)

    Dim tmp As New LinkFlow(parentSet, Me)
    tmp.AddChild(Me)
    Return tmp

  End Function


  ''' <summary>
  ''' Overwrites this object's values rather than adding a child; itemIn must be a LinkFlow. Scalar
  ''' fields use CopyFrom, but the demand-set group is passed through its own AddChild.
  ''' </summary>
  Public Sub AddChild(ByVal itemIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

    Dim objectToCopy As LinkFlow = CType(itemIn, LinkFlow)

    _AttTimeSegment.CopyFrom(objectToCopy._AttTimeSegment)

    _TotalFlow.CopyFrom(objectToCopy._TotalFlow)
    _TotalFlowPCU.CopyFrom(objectToCopy._TotalFlowPCU)
    _TotalFlowVeh.CopyFrom(objectToCopy._TotalFlowVeh)
    _PCUFactor.CopyFrom(objectToCopy._PCUFactor)
    _DemandSetDataGroup.AddChild(objectToCopy._DemandSetDataGroup)

  End Sub

#End Region
#Region " IDisposable members "

  Private m_bIsDisposed As Boolean

  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return m_bIsDisposed
    End Get
  End Property

  ''' <summary>
  ''' Guarded by m_bIsDisposed, so a second call does nothing. Each field is disposed and then set
  ''' to Nothing, so the property getters return Nothing afterwards. The flag is set even when
  ''' disposing is False.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)

    If Not Me.m_bIsDisposed Then

      If disposing Then
        ' get rid of managed resources 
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

        m_Parent = Nothing
      End If

    End If
    ' get rid of unmanaged resources
    m_bIsDisposed = True

  End Sub

  Public Sub Dispose() Implements Core.IModelObject.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

  ''' <summary>
  ''' Writes nothing unless PermittedTrafficChecker allows this schema for this object. An empty
  ''' value gives a self-closing element; for example, a PCUFactor whose ToXmlValue is "" is written
  ''' as &lt;PCUFactor/&gt;.
  ''' </summary>
  Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

    If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
      Dim Value As String

      streamWriter.Write("<Flows")
      'Write attributes while we can...
      'TimeSegment
      streamWriter.Write(" TimeSegment=""")
      ' Written as an attribute, to match the "@TimeSegment" lookup in WriteXml.
      streamWriter.Write(_AttTimeSegment.ToXmlValue())
      streamWriter.Write("""")
      streamWriter.WriteLine(">")

      'Write all of the child elements
      Value = _TotalFlow.ToXmlValue()
      If Value = "" Then
        streamWriter.Write("<TotalFlow/>")
      Else
        streamWriter.Write("<TotalFlow>" & Value & "</TotalFlow>")
      End If
      Value = _TotalFlowPCU.ToXmlValue()
      If Value = "" Then
        streamWriter.Write("<TotalFlowPCU/>")
      Else
        streamWriter.Write("<TotalFlowPCU>" & Value & "</TotalFlowPCU>")
      End If

      Value = _TotalFlowVeh.ToXmlValue()
      If Value = "" Then
        streamWriter.Write("<TotalFlowVeh/>")
      Else
        streamWriter.Write("<TotalFlowVeh>" & Value & "</TotalFlowVeh>")
      End If

      Value = _PCUFactor.ToXmlValue()
      If Value = "" Then
        streamWriter.Write("<PCUFactor/>")
      Else
        streamWriter.Write("<PCUFactor>" & Value & "</PCUFactor>")
      End If

      Value = _DemandSetDataGroup.GetXmlText()
      If Value = "" Then
        streamWriter.Write("<DemandSetDataGroup/>")
      Else
        streamWriter.Write("<DemandSetDataGroup>" & Value & "</DemandSetDataGroup>")
      End If
      streamWriter.WriteLine("</Flows>")
    End If

  End Sub

  ''' <summary>
  ''' Despite its name, this reads from xmlNode into the fields. An absent element or attribute
  ''' leaves its field unchanged, so it keeps its defaults or stays unset, depending on how this
  ''' object was constructed.
  ''' </summary>
  Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

    Dim valueNode As System.Xml.XmlNode

    valueNode = xmlNode.SelectSingleNode("@TimeSegment")
    If valueNode IsNot Nothing Then
      _AttTimeSegment.LoadFromXml(valueNode)
    End If

    valueNode = xmlNode.SelectSingleNode("TotalFlow")
    If valueNode IsNot Nothing Then
      _TotalFlow.LoadFromXml(valueNode)
    End If
    valueNode = xmlNode.SelectSingleNode("TotalFlowPCU")
    If valueNode IsNot Nothing Then
      _TotalFlowPCU.LoadFromXml(valueNode)
    End If

    valueNode = xmlNode.SelectSingleNode("TotalFlowVeh")
    If valueNode IsNot Nothing Then
      _TotalFlowVeh.LoadFromXml(valueNode)
    End If

    valueNode = xmlNode.SelectSingleNode("PCUFactor")
    If valueNode IsNot Nothing Then
      _PCUFactor.LoadFromXml(valueNode)
    End If

    ' The demand-set group is read through ReadXml and written through GetXmlText, not through the
    ' LoadFromXml/ToXmlValue pair that the other fields use.
    valueNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
    If valueNode IsNot Nothing Then
      _DemandSetDataGroup.ReadXml(valueNode)
    End If
  End Sub

  ''' <summary>
  ''' Forwards each field's change unchanged, so Sender is the field that changed, not this
  ''' LinkFlow.
  ''' </summary>
  Private Sub m_DataChanged(ByVal Sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _TotalFlow.DataChangedEvent, _TotalFlowPCU.DataChangedEvent, _TotalFlowVeh.DataChangedEvent, _PCUFactor.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent

    RaiseEvent DataChangedEvent(Sender, e)

  End Sub
  ''' <summary>
  ''' Implements _IsInCollection so we can tell when we need to WriteText
  ''' </summary>
  ''' <value>Boolean</value>
  ''' <returns>Boolean</returns>
  ''' <remarks>Specific to being inside a collection</remarks>
  Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
    Get
      Return m_IsInCollection
    End Get
    Set(ByVal value As Boolean)
      m_IsInCollection = value
    End Set
  End Property
  Private m_IsInCollection As Boolean = False



  ''' <summary>
  ''' The fields are declared WithEvents so that the Handles clause on m_DataChanged subscribes to
  ''' them. Setting them to Nothing in Dispose detaches that handler.
  ''' </summary>
  Private WithEvents _AttTimeSegment As DataTypes.ReportedIntField
  Private WithEvents _TotalFlow As DataTypes.PcuFlowItem
  Private WithEvents _TotalFlowPCU As DataTypes.FlowPcuNode
  Private WithEvents _TotalFlowVeh As DataTypes.FlowNode
  Private WithEvents _PCUFactor As DataTypes.DoubleField
  Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

  ''' <summary>
  ''' Returns the field object itself, not a copy of its value, so callers edit it in place and the
  ''' change bubbles up through DataChangedEvent.
  ''' </summary>
  <Core.CollectionItem(True, False)> Public ReadOnly Property AttTimesegment() As DataTypes.ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment
    Get
      Return _AttTimeSegment
    End Get
  End Property

  <Core.CollectionItem(True, False)> Public ReadOnly Property TotalFlow() As DataTypes.PcuFlowItem Implements IFlowInput.TotalFlow
    Get
      Return _TotalFlow
    End Get
  End Property

  <Core.CollectionItem(True, False)> Public ReadOnly Property TotalFlowPCU() As DataTypes.FlowPcuNode Implements IFlowInput.TotalFlowPCU
    Get
      Return _TotalFlowPCU
    End Get
  End Property

  <Core.CollectionItem(True, False)> Public ReadOnly Property TotalFlowVeh() As DataTypes.FlowNode Implements IFlowInput.TotalFlowVeh
    Get
      Return _TotalFlowVeh
    End Get
  End Property

  <Core.CollectionItem(True, False)> Public ReadOnly Property PCUFactor() As DataTypes.DoubleField Implements IFlowInput.PCUFactor
    Get
      Return _PCUFactor
    End Get
  End Property

  <Core.CollectionItem(True, False)> Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
    Get
      Return _DemandSetDataGroup
    End Get
  End Property
End Class
End Namespace
