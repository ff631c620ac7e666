' Holds a link's flow results: a profile-type setting, a list of per-time-segment LinkFlow
' entries, advanced settings and a demand-set group. It exposes them through typed properties and
' through IFlowOwner. WriteXml rebuilds the flow list from each "Flows" child node, and WriteText
' writes the entries nested inside its own <Flows> element. Merge and AddChild make deep copies by
' merging each LinkFlow against the new set. Child change events bubble up as this set's
' DataChangedEvent. The default indexer sums flows from the parent link's uniform sources rather
' than from this set's own entries.
Option Strict Off
Option Explicit On

Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class LinkFlowSet
	Implements System.IDisposable, Core.IModelObject, IFlowOwner

  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

  Private ReadOnly m_Schema As SchemaModel.SchemaElement

  Private WithEvents _ProfileType As ProfileTypeSetting
  ''' <summary>
  ''' Holds LinkFlow entries whose Parent is this set. AddChild and WriteXml replace its contents
  ''' wholesale.
  ''' </summary>
  Private WithEvents _Flowss As Core.TimeSegmentCollection(Of LinkFlow)
  Private WithEvents _Advanced As LinkFlowsAdvanced
  Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

  Private m_bIsDisposed As Boolean

  <Core.CollectionItem(True, False)> Public ReadOnly Property ProfileType() As ProfileTypeSetting Implements IFlowOwner.ProfileType
    Get
      Return _ProfileType
    End Get
  End Property

  ''' <summary>
  ''' Returns the same collection as the typed Flowss property, seen through IFlowOwner as a
  ''' sequence of IFlowInput, which LinkFlow implements.
  ''' </summary>
  Private ReadOnly Property IFlowOwner_Flows() As Core.ISchemaEnumerable(Of IFlowInput) Implements IFlowOwner.Flows
    Get
      Return _Flowss
    End Get
  End Property

  <Core.CollectionItem(True, True)> Public ReadOnly Property Flowss() As Core.ITimeSegmentList(Of LinkFlow)
    Get
      Return _Flowss
    End Get
  End Property

  Private ReadOnly Property IFlowOwner_Advanced() As IAdvancedSettings Implements IFlowOwner.Advanced
    Get
      Return _Advanced
    End Get
  End Property

  <Core.CollectionItem(True, False)> Public ReadOnly Property Advanced() As LinkFlowsAdvanced
    Get
      Return _Advanced
    End Get
  End Property

  <Core.CollectionItem(True, False)> Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
    Get
      Return _DemandSetDataGroup
    End Get
  End Property

  Public Sub New(ByVal parentIn As Link)
    Me.New(parentIn, True)

  End Sub

  ''' <summary>
  ''' SetDefaults is also passed to LinkFlowsAdvanced. When it is True, the list starts with one
  ''' default LinkFlow and ProfileType is initialized; when it is False, the list starts empty, to
  ''' be filled by WriteXml or AddChild.
  ''' </summary>
  Public Sub New(ByVal parentIn As Link, ByVal SetDefaults As Boolean)

    MyBase.New()
    m_Parent = parentIn
    ' The parent Link's schema must have a "Flows" child. Each LinkFlow then looks up its own
    ' "Flows" child under this schema.
    m_Schema = m_Parent.Schema.Children("Flows")

    _ProfileType = New ProfileTypeSetting(Me, "ProfileType")
    _Flowss = New Core.TimeSegmentCollection(Of LinkFlow)(Me, "Flows")
    _Advanced = New LinkFlowsAdvanced(Me, SetDefaults)
    _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
    If SetDefaults Then
      _Flowss.Add(New LinkFlow(Me, SetDefaults))

      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProfileType)

    End If

  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="parentIn">The parent object to which this child will be attached</param>
  ''' <param name="itemToClone">The object that this will be copied from</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal parentIn As Link, ByVal itemToClone As LinkFlowSet)

    MyBase.New()
    m_Parent = parentIn
    m_Schema = itemToClone.Schema

    _ProfileType = New ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)
    ' The collection starts empty here; AddChild adds the entries when Merge calls it.
    _Flowss = New Core.TimeSegmentCollection(Of LinkFlow)(Me, itemToClone._Flowss.Schema)
    ' Advanced goes through its own copy constructor, whereas the other members are rebuilt from
    ' their schemas only.
    _Advanced = New LinkFlowsAdvanced(Me, itemToClone._Advanced)
    _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)

  End Sub

  Public ReadOnly Property Parent() As Link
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

#Region " IDisposable members "

  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return m_bIsDisposed
    End Get
  End Property

  ''' <summary>
  ''' Each LinkFlow is disposed before the list is cleared and released, and then the remaining
  ''' children are disposed. A repeat call does nothing because of the flag.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)

    If Not Me.m_bIsDisposed Then

      If disposing Then
        ' get rid of managed resources 
        _ProfileType.Dispose()
        _ProfileType = Nothing
        For Each child As LinkFlow In _Flowss
          child.Dispose()
        Next
        _Flowss.Clear()
        _Flowss = Nothing
        _Advanced.Dispose()
        _Advanced = Nothing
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

#Region " IClonable "


  ''' <summary>
  ''' parentIn must be a Link, or the CType throws. The new set gets this set's schemas and then its
  ''' content through AddChild.
  ''' </summary>
  Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

    Dim parentLink As Link = CType(parentIn, Link)
    Dim tmp As New LinkFlowSet(parentLink, Me)
    tmp.AddChild(Me)
    Return tmp

  End Function

  ''' <summary>
  ''' itemIn must be a LinkFlowSet. The flow list is cleared and refilled with a merged copy of each
  ''' source flow. The copies have this set as parent and do not share field objects with the
  ''' source.
  ''' </summary>
  Public Sub AddChild(ByVal itemIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

    Dim objectToCopy As LinkFlowSet = CType(itemIn, LinkFlowSet)

    _ProfileType.CopyFrom(objectToCopy._ProfileType)

    _Flowss.Clear()

    For Each flow As LinkFlow In objectToCopy._Flowss
      _Flowss.Add(CType(flow.Merge(Me), LinkFlow))
    Next

    _Advanced.AddChild(objectToCopy._Advanced)
    _DemandSetDataGroup.AddChild(objectToCopy._DemandSetDataGroup)

  End Sub

#End Region

#Region "ITRANSYTXMLSerialisation Members"

  ''' <summary>
  ''' Reads from xmlNode into this set. The flow list is always cleared, so a node with no "Flows"
  ''' children leaves the list empty. Each entry is built with SetDefaults False and then loaded
  ''' from its own node.
  ''' </summary>
  Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

    Dim typeNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("ProfileType")
    If (typeNode IsNot Nothing) Then
      _ProfileType.LoadFromXml(typeNode)
    End If

    _Flowss.Clear()
    ' SelectNodes("Flows") picks the direct child elements named Flows. These are the per-segment
    ' elements that LinkFlow.WriteText writes inside this set's <Flows> element.
    For Each flowNode As System.Xml.XmlNode In xmlNode.SelectNodes("Flows")
      Dim newFlows As New LinkFlow(Me, False)
      newFlows.WriteXml(flowNode)
      _Flowss.Add(newFlows)
    Next flowNode
    Dim advancedNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("Advanced")
    If advancedNode IsNot Nothing Then
      _Advanced.WriteXml(advancedNode)
    End If
    Dim dataGroupNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
    If dataGroupNode IsNot Nothing Then
      _DemandSetDataGroup.ReadXml(dataGroupNode)
    End If
  End Sub

  ''' <summary>
  ''' Writes nothing unless PermittedTrafficChecker allows this schema. The order is ProfileType,
  ''' then each flow in list order, then Advanced, then DemandSetDataGroup. ProfileType is
  ''' serialised through SaveToXml, not ToXmlValue.
  ''' </summary>
  Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

    Dim OutString As String
    If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
      streamWriter.WriteLine("<Flows>")
      OutString = _ProfileType.SaveToXml()
      If OutString = "" Then
        streamWriter.Write("<ProfileType/>")
      Else
        streamWriter.Write("<ProfileType>" & OutString & "</ProfileType>")
      End If

      For Each flow As LinkFlow In _Flowss
        flow.WriteText(streamWriter)
      Next flow
      _Advanced.WriteText(streamWriter)
      OutString = _DemandSetDataGroup.GetXmlText()
      If OutString = "" Then
        streamWriter.Write("<DemandSetDataGroup/>")
      Else
        streamWriter.Write("<DemandSetDataGroup>" & OutString & "</DemandSetDataGroup>")
      End If
      streamWriter.WriteLine("</Flows>")
    End If

  End Sub

#End Region

  ''' <summary>
  ''' Relays changes from any child, including the flow collection, with the original Sender kept.
  ''' </summary>
  Private Sub m_DataChanged(ByVal Sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ProfileType.DataChangedEvent, _Flowss.DataChangedEvent, _Advanced.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent

    RaiseEvent DataChangedEvent(Sender, e)

  End Sub

  ''' <summary>
  ''' Ignores this set's own flows. It walks Parent.Sources.Sources and, for each source whose
  ''' SourceType is Uniform, adds a FlowRate built from that source's PCU and vehicle totals at
  ''' index. With no uniform sources the result stays FlowRate.Zero. index must be valid for every
  ''' uniform source.
  ''' </summary>
  Default ReadOnly Property getUniformFlow(ByVal index As Integer) As Cpdm.Units.FlowRate
    Get
      Dim Result As Cpdm.Units.FlowRate = Cpdm.Units.FlowRate.Zero
      For Each source As LinkSourcesSource In Me.Parent.Sources.Sources
        If source.SourceType.Value = SourceTypeProperty.SourceTypeKind.Uniform Then
          Result = Result + New Cpdm.Units.FlowRate(source(index).TotalFlowPCU.Value, source(index).TotalFlowVeh.Value)
        End If
      Next
      Return Result
    End Get
  End Property


  ''' <summary>
  ''' Returns the entry at position index through the Flowss indexer; an out-of-range index fails as
  ''' the collection decides.
  ''' </summary>
  Public ReadOnly Property getFlowsObj(ByVal index As Integer) As LinkFlow
    Get
      Return Flowss(index)
    End Get
  End Property

  ''' <summary>
  ''' Owning Link. The default indexer reads its Sources, and Dispose clears it.
  ''' </summary>
  Private m_Parent As Link

End Class
End Namespace
