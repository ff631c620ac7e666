' Represents the flow of one time segment inside an EntryLinkFlowSet: a reported time-segment
' number, total flow held as a PCU flow item, a PCU node and a vehicle node, a PCU factor, and a
' demand-set node. Its schema is the "Flows" child of the parent set's schema, so the set must
' already have its schema when an item is built. Values come from defaults, from WriteXml (which
' reads an XML node), or from Merge, which builds an empty clone and fills it through AddChild.
' WriteText writes the same fields back as a Flows element with a TimeSegment attribute, and
' changes in any child are raised again as DataChangedEvent.
Option Strict Off

Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
Public Class EntryLinkTimeSegmentFlow
    Implements IDisposable, IModelObject, IMembershipItem, ITimeSegmentItem, IFlowInput

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _parent As EntryLinkFlowSet
    Public ReadOnly Property Parent() As EntryLinkFlowSet
       Get 
         Return _parent
       End Get 
    End Property
    Private ReadOnly Property Parent2() As IModelObject Implements IHierarchyNode.Parent
      Get 
        Return _parent
      End Get 
    End Property

    Private ReadOnly _schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
       Get 
          Return _schema
       End Get 
    End Property

    ''' <summary>
    ''' Membership flag for IMembershipItem; this class only stores it and never reads or sets it
    ''' elsewhere.
    ''' </summary>
    Private _isInCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return Me._isInCollection
        End Get
        Set(ByVal value As Boolean)
            Me._isInCollection = value
        End Set
    End Property

    ''' <summary>
    ''' The time-segment number is an XML attribute, not a child element, both when reading and when
    ''' writing.
    ''' </summary>
    Private WithEvents _AttTimeSegment As ReportedIntField
    <CollectionItem(True, False)>  _
    Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ITimeSegmentItem.AttTimesegment
    Get
         Return _AttTimeSegment
    End Get
    End Property

    ''' <summary>
    ''' Total flow is kept in three forms, alongside the PCU factor; this class copies and
    ''' serialises each one separately and does no conversion between them.
    ''' </summary>
    Private WithEvents _TotalFlow As PcuFlowItem
    <CollectionItem(True, False)> Public ReadOnly Property TotalFlow() As PcuFlowItem Implements IFlowInput.TotalFlow
      Get 
        Return _TotalFlow
      End Get 
    End Property

    Private WithEvents _TotalFlowPCU As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property TotalFlowPCU() As FlowPcuNode Implements IFlowInput.TotalFlowPCU
      Get 
        Return _TotalFlowPCU
      End Get 
    End Property

    Private WithEvents _TotalFlowVeh As FlowNode
    <CollectionItem(True, False)> Public ReadOnly Property TotalFlowVeh() As FlowNode Implements IFlowInput.TotalFlowVeh
      Get 
        Return _TotalFlowVeh
      End Get 
    End Property

    Private WithEvents _PCUFactor As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property PCUFactor() As DoubleField Implements IFlowInput.PCUFactor
      Get 
        Return _PCUFactor
      End Get 
    End Property

    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <CollectionItem(True, False)> Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
      Get 
        Return _DemandSetDataGroup
      End Get 
    End Property

    Public Sub New(ByVal parentIn As EntryLinkFlowSet)
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Example: if the set's schema is the Flows element under an EntryLink, this item's schema is
    ''' that element's own Flows child. SetDefaults initialises the five value fields;
    ''' DemandSetDataGroup is created but never initialised here.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkFlowSet, ByVal SetDefaults As Boolean)
      _parent = parentIn
      _schema = Me._parent.Schema.Children("Flows")

      _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
      _TotalFlow = New PcuFlowItem(Me, "TotalFlow")
      _TotalFlowPCU = New FlowPcuNode(Me, "TotalFlowPCU")
      _TotalFlowVeh = New FlowNode(Me, "TotalFlowVeh")
      _PCUFactor = New DoubleField(Me, "PCUFactor")
      _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
      If SetDefaults Then

        DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlow)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowPCU)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowVeh)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
      End If
    End Sub

    ''' <summary>
    ''' Builds empty fields that reuse the source's schema elements and copies no values; Merge
    ''' relies on AddChild for that.
    ''' </summary>
    Public Sub New(ByVal parentIn As EntryLinkFlowSet, ByVal itemToClone As EntryLinkTimeSegmentFlow)
         _parent = parentIn
         _schema = itemToClone.Schema

         _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
         _TotalFlow = New PcuFlowItem(Me, itemToClone._TotalFlow.Schema)
         _TotalFlowPCU = New FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)
         _TotalFlowVeh = New FlowNode(Me, itemToClone._TotalFlowVeh.Schema)
         _PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
         _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
      Get 
        Return _IsDisposed
      End Get 
    End Property

    ''' <summary>
    ''' Only the first call does any work, and only when disposing is True. The flag is set either
    ''' way, so calling Dispose() after Dispose(False) releases nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
      If _IsDisposed = False Then
        If disposing = True Then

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

          _parent = Nothing
        End If 

      End If
      Me._IsDisposed = True
    End Sub

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

     ''' <summary>
     ''' parentIn must be a EntryLinkFlowSet, or CType throws. The copy is attached to that set, not to
     ''' this item's parent.
     ''' </summary>
     Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim o As EntryLinkFlowSet = CType(parentIn, EntryLinkFlowSet)
 
      ' The clone constructor must run first because AddChild dereferences every field it creates;
      ' AddChild then fills in the values.
      Dim _NewObject As New EntryLinkTimeSegmentFlow(o, Me)
      _NewObject.AddChild(Me)
 
      Return _NewObject
     End Function

     ''' <summary>
     ''' SourceObject must be an EntryLinkTimeSegmentFlow or CType throws. The five value fields are
     ''' copied with CopyFrom, while the demand-set node is copied through its own AddChild.
     ''' </summary>
     Public Sub AddChild(ByVal SourceObject As IHierarchyNode) Implements IHierarchyNode.AddChild
      Dim itemBeingCopied As EntryLinkTimeSegmentFlow = CType(SourceObject, EntryLinkTimeSegmentFlow)

      _AttTimeSegment.CopyFrom(itemBeingCopied._AttTimeSegment)

      _TotalFlow.CopyFrom(itemBeingCopied._TotalFlow)

      _TotalFlowPCU.CopyFrom(itemBeingCopied._TotalFlowPCU)

      _TotalFlowVeh.CopyFrom(itemBeingCopied._TotalFlowVeh)

      _PCUFactor.CopyFrom(itemBeingCopied._PCUFactor)

      _DemandSetDataGroup.AddChild(itemBeingCopied._DemandSetDataGroup)

     End Sub

     Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

    Dim _AttTimeSegmentXmlNode As XmlNode = xmlNode.SelectSingleNode("@TimeSegment")
    If Not _AttTimeSegmentXmlNode Is Nothing Then
      _AttTimeSegment.LoadFromXml(_AttTimeSegmentXmlNode)
    End If

    Dim _TotalFlowXmlNode As XmlNode = xmlNode.SelectSingleNode("TotalFlow")
    If Not _TotalFlowXmlNode Is Nothing Then
      _TotalFlow.LoadFromXml(_TotalFlowXmlNode)
    End If

    Dim _TotalFlowPCUXmlNode As XmlNode = xmlNode.SelectSingleNode("TotalFlowPCU")
    If Not _TotalFlowPCUXmlNode Is Nothing Then
      _TotalFlowPCU.LoadFromXml(_TotalFlowPCUXmlNode)
    End If

    Dim _TotalFlowVehXmlNode As XmlNode = xmlNode.SelectSingleNode("TotalFlowVeh")
    If Not _TotalFlowVehXmlNode Is Nothing Then
      _TotalFlowVeh.LoadFromXml(_TotalFlowVehXmlNode)
    End If

    Dim _PCUFactorXmlNode As XmlNode = xmlNode.SelectSingleNode("PCUFactor")
    If Not _PCUFactorXmlNode Is Nothing Then
      _PCUFactor.LoadFromXml(_PCUFactorXmlNode)
    End If

    Dim _DemandSetDataGroupXmlNode As XmlNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
    If Not _DemandSetDataGroupXmlNode Is Nothing Then
      _DemandSetDataGroup.ReadXml(_DemandSetDataGroupXmlNode)
    End If

   End Sub

    ''' <summary>
    ''' Writes one Flows element for this segment, and nothing at all when PermittedTrafficChecker
    ''' rejects this schema. The TimeSegment attribute is always written, so an empty value gives
    ''' TimeSegment="".
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

    If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._schema) = False Then
         Return
    End If
      streamWriter.Write("<Flows")
      ' Chr(34) supplies the double quotes around the attribute value.
      streamWriter.Write(" TimeSegment=" + Chr(34) + _AttTimeSegment.ToXmlValue() + Chr(34))
      streamWriter.WriteLine(">")

      ' Example: a TotalFlow text of "120" gives <TotalFlow>120</TotalFlow>, while empty text
      ' gives <TotalFlow/>. The next three value fields follow the same rule.
      Dim _TotalFlowContent As String = _TotalFlow.ToXmlValue()
      If _TotalFlowContent = "" Then
        streamWriter.Write("<TotalFlow/>")
      Else
        streamWriter.Write("<TotalFlow>" + _TotalFlowContent + "</TotalFlow>")
      End If

      Dim _TotalFlowPCUContent As String = _TotalFlowPCU.ToXmlValue()
      If _TotalFlowPCUContent = "" Then
        streamWriter.Write("<TotalFlowPCU/>")
      Else
        streamWriter.Write("<TotalFlowPCU>" + _TotalFlowPCUContent + "</TotalFlowPCU>")
      End If

      Dim _TotalFlowVehContent As String = _TotalFlowVeh.ToXmlValue()
      If _TotalFlowVehContent = "" Then
        streamWriter.Write("<TotalFlowVeh/>")
      Else
        streamWriter.Write("<TotalFlowVeh>" + _TotalFlowVehContent + "</TotalFlowVeh>")
      End If

      Dim _PCUFactorContent As String = _PCUFactor.ToXmlValue()
      If _PCUFactorContent = "" Then
        streamWriter.Write("<PCUFactor/>")
      Else
        streamWriter.Write("<PCUFactor>" + _PCUFactorContent + "</PCUFactor>")
      End If

      ' DemandSetDataGroup takes its text from GetXmlText, unlike the value fields above, which
      ' use ToXmlValue.
      Dim _DemandSetDataGroupContent As String = _DemandSetDataGroup.GetXmlText()
      If _DemandSetDataGroupContent = "" Then
        streamWriter.Write("<DemandSetDataGroup/>")
      Else
        streamWriter.Write("<DemandSetDataGroup>" + _DemandSetDataGroupContent + "</DemandSetDataGroup>")
      End If

      streamWriter.WriteLine("</Flows>")
      
    End Sub

    ''' <summary>
    ''' Passes each child's change up with its original sender and arguments, so a listener on this
    ''' item can tell which field changed.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal SenderItem As IHierarchyNode, ByVal PropertyName As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _
               _TotalFlow.DataChangedEvent, _
               _TotalFlowPCU.DataChangedEvent, _
               _TotalFlowVeh.DataChangedEvent, _
               _PCUFactor.DataChangedEvent, _
               _DemandSetDataGroup.DataChangedEvent
    RaiseEvent DataChangedEvent(SenderItem, PropertyName)
    End Sub


End Class
End Namespace
