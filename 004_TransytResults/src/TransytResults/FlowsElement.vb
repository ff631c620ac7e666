' Holds one flows record under a link-sources source: a time segment, a total flow in combined,
' PCU and vehicle forms, a PCU factor and a demand-set group, each kept as its own field object.
' WriteXml reads values into the fields from an XML node, and AddChild copies them from another
' element. Merge pairs the clone constructor with AddChild to copy this element under a new
' parent. WriteText serialises the fields back to XML text, every field's change event is
' re-raised from this element, and Dispose releases the fields and drops the parent.
Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults

''' <summary>
''' Flows
''' </summary>
Public Class FlowsElement
    Implements IDisposable
    Implements Core.IModelObject
    Implements Core.IMembershipItem
    Implements Core.ITimeSegmentItem
    Implements IFlowInput
''' <summary>
''' Creates a new instance of the Flows class
''' </summary>
Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkSourcesSource)
    ' Delegates with SetDefaults True, so each value field is given its initial value.
    Me.New(parentIn, True)
End Sub

''' <summary>
''' Creates a new instance of the Flows class
''' </summary>
Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkSourcesSource, ByVal SetDefaults As Boolean)
    MyBase.New()
    Me.m_parent = parentIn
    ' The schema is the child named "Flows" of the parent's schema, so parentIn must not be
    ' Nothing and its schema must have that child.
    Me.m_Schema = Me.m_parent.Schema.Children("Flows")
    Me._AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
    Me._TotalFlow = New PcuFlowItem(Me, "TotalFlow")
    Me._TotalFlowPCU = New FlowPcuNode(Me, "TotalFlowPCU")
    Me._TotalFlowVeh = New FlowNode(Me, "TotalFlowVeh")
    Me._PCUFactor = New DoubleField(Me, "PCUFactor")
    ' The demand-set group is created here, but unlike the five value fields it is never passed to
    ' InitializeFieldValue, even when SetDefaults is True.
    Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
    ' With SetDefaults False the fields keep whatever state their constructors give them until
    ' values are loaded or copied in.
    If SetDefaults Then
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttTimeSegment)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlow)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlowPCU)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlowVeh)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PCUFactor)
    End If
End Sub

''' <summary>
''' Clone constructor: it reuses the schemas of itemToClone and of its fields but copies no values
''' and sets no defaults; Merge follows it with AddChild to fill the values. IsInCollection is not
''' carried over and starts False.
''' </summary>
Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkSourcesSource, ByVal itemToClone As FlowsElement)
    MyBase.New()
    Me.m_parent = parentIn
    Me.m_Schema = itemToClone.Schema
    Me._AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
    Me._TotalFlow = New PcuFlowItem(Me, itemToClone._TotalFlow.Schema)
    Me._TotalFlowPCU = New FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)
    Me._TotalFlowVeh = New FlowNode(Me, itemToClone._TotalFlowVeh.Schema)
    Me._PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
    Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
End Sub

' Implementation of Core.IHierarchyNode
Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
''' <summary>
''' Held as the concrete source type for the public Parent and returned as Core.IModelObject through
''' ModelParent; Dispose sets it to Nothing.
''' </summary>
Private m_parent As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
    Get
        Return Me.m_parent
    End Get
End Property
''' <summary>
''' Private, so Core.IHierarchyNode.Parent is reached only through the interface, while callers of
''' the class get the typed Parent.
''' </summary>
Private ReadOnly Property ModelParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
        Return Me.m_parent
    End Get
End Property
Private ReadOnly m_Schema As SchemaElement
Public ReadOnly Property Schema() As SchemaElement Implements Core.IHierarchyNode.Schema
    Get
        Return Me.m_Schema
    End Get
End Property

' Implementation of Core.IMembershipItem
Private m_IsInCollection As Boolean = False
''' <summary>
''' Only stored here; no code in this class reads or sets it, so its value is whatever the owning
''' collection assigns.
''' </summary>
Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
    Get
        Return Me.m_IsInCollection
    End Get
    Set(ByVal Value As Boolean)
        Me.m_IsInCollection = Value
    End Set
End Property

' Fields
Private WithEvents _AttTimeSegment As ReportedIntField

''' <summary>
''' This property is what Core.ITimeSegmentItem exposes, so code handling time-segment items reads
''' the segment through it.
''' </summary>
<CollectionItem(True, False)> _
Public ReadOnly Property AttTimesegment() As ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment
    Get
        Return Me._AttTimeSegment
    End Get
End Property


Private WithEvents _TotalFlow As PcuFlowItem

''' <summary>
''' TotalFlow, TotalFlowPCU, TotalFlowVeh and PCUFactor together implement IFlowInput. Each returns
''' the field object itself, so callers change values through it and Child_DataChanged re-raises the
''' change.
''' </summary>
<CollectionItem(True, False)> _
Public ReadOnly Property TotalFlow() As PcuFlowItem Implements IFlowInput.TotalFlow
    Get
        Return Me._TotalFlow
    End Get
End Property


Private WithEvents _TotalFlowPCU As FlowPcuNode

<CollectionItem(True, False)> _
Public ReadOnly Property TotalFlowPCU() As FlowPcuNode Implements IFlowInput.TotalFlowPCU
    Get
        Return Me._TotalFlowPCU
    End Get
End Property


Private WithEvents _TotalFlowVeh As FlowNode

<CollectionItem(True, False)> _
Public ReadOnly Property TotalFlowVeh() As FlowNode Implements IFlowInput.TotalFlowVeh
    Get
        Return Me._TotalFlowVeh
    End Get
End Property


Private WithEvents _PCUFactor As DoubleField

<CollectionItem(True, False)> _
Public ReadOnly Property PCUFactor() As DoubleField Implements IFlowInput.PCUFactor
    Get
        Return Me._PCUFactor
    End Get
End Property


''' <summary>
''' Not part of IFlowInput. Unlike the other fields it is merged with AddChild, and it is read and
''' written as a group through ReadXml and GetXmlText.
''' </summary>
Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

<CollectionItem(True, False)> _
Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
    Get
        Return Me._DemandSetDataGroup
    End Get
End Property


#Region "IDisposable Support"
''' <summary>
''' Implementation of Dispose Pattern
''' </summary>
Private m_IsDisposed As Boolean = False
Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
        Return Me.m_IsDisposed
    End Get
End Property
''' <summary>
''' Cleanup runs once: a later call finds m_IsDisposed True and does nothing. Setting each
''' WithEvents field to Nothing also removes this object's handlers from that field. With disposing
''' False nothing is released, but the object is still marked disposed.
''' </summary>
Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If (Not Me.m_IsDisposed) Then
        If disposing Then
            Me._AttTimeSegment.Dispose()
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
            ' Remove reference to parent
            Me.m_parent = Nothing
        End If
    End If
    Me.m_IsDisposed = True
End Sub

''' <summary>
''' Public Implementation of Dispose pattern. Do not put cleanup code in here. 
''' Put it in the protected Dispose(disposing as Boolean) procedure
''' </summary>
Public Sub Dispose() Implements IDisposable.Dispose
    Me.Dispose(True)
    System.GC.SuppressFinalize(Me)
End Sub

#End Region

' Implementation of Core.IModelObject
Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    ' CType throws InvalidCastException when parentIn is not a LinkSourcesSource.
    Dim parentInCorrectType As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = CType(parentIn, TRANSYTDataModel.TRANSYTData.LinkSourcesSource)
    ' The clone takes this element's schemas, then AddChild copies this element's values into it,
    ' giving a new element owned by parentIn.
    Dim newMe As FlowsElement = New FlowsElement(parentInCorrectType, Me)
    newMe.AddChild(Me)
    Return newMe
End Function

Public Sub AddChild(ByVal data As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    ' CType throws when data is not a FlowsElement. The five value fields are overwritten through
    ' CopyFrom, but the demand-set group goes through its own AddChild, so DemandSetNode decides
    ' how the incoming contents combine with existing ones.
    Dim dataCorrectType As FlowsElement = CType(data, FlowsElement)
    Me._AttTimeSegment.CopyFrom(dataCorrectType._AttTimeSegment)
    Me._TotalFlow.CopyFrom(dataCorrectType._TotalFlow)
    Me._TotalFlowPCU.CopyFrom(dataCorrectType._TotalFlowPCU)
    Me._TotalFlowVeh.CopyFrom(dataCorrectType._TotalFlowVeh)
    Me._PCUFactor.CopyFrom(dataCorrectType._PCUFactor)
    Me._DemandSetDataGroup.AddChild(dataCorrectType._DemandSetDataGroup)
End Sub

Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
Dim selectedNode As XmlNode

    ' Reads into the fields from an existing node: TimeSegment comes from an attribute and the
    ' rest from child elements of the same names. When the attribute or an element is missing it
    ' is skipped, and that field keeps its current value.
    selectedNode = node.SelectSingleNode("@TimeSegment")
    If Not (selectedNode Is Nothing) Then
        Me._AttTimeSegment.LoadFromXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("TotalFlow")
    If Not (selectedNode Is Nothing) Then
        Me._TotalFlow.LoadFromXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("TotalFlowPCU")
    If Not (selectedNode Is Nothing) Then
        Me._TotalFlowPCU.LoadFromXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("TotalFlowVeh")
    If Not (selectedNode Is Nothing) Then
        Me._TotalFlowVeh.LoadFromXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("PCUFactor")
    If Not (selectedNode Is Nothing) Then
        Me._PCUFactor.LoadFromXml(selectedNode)
    End If

    selectedNode = node.SelectSingleNode("DemandSetDataGroup")
    If Not (selectedNode Is Nothing) Then
        ' The group reads its whole subtree through ReadXml rather than LoadFromXml.
        Me._DemandSetDataGroup.ReadXml(selectedNode)
    End If

End Sub

Public Sub WriteText(ByVal xmlWriter As StreamWriter) Implements Core.IModelObject.WriteText
    ' When the schema is not permitted for this element nothing is written, not even an empty
    ' Flows tag.
    If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
        Dim valueAsXmlString As String
        xmlWriter.Write("<Flows")

        ' The time segment is always written as an attribute, even when ToXmlValue returns an
        ' empty string, which gives TimeSegment="".
        xmlWriter.Write(" TimeSegment=""")
        xmlWriter.Write(Me._AttTimeSegment.ToXmlValue())
        xmlWriter.Write("""")

        xmlWriter.WriteLine(">")


        ' For each child an empty value gives a self-closing tag; otherwise the value is wrapped,
        ' so a PCUFactor value of 2 becomes <PCUFactor>2</PCUFactor>. Children go out with Write,
        ' so they share one line before the closing tag.
        valueAsXmlString = Me._TotalFlow.ToXmlValue()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<TotalFlow/>")
        Else
            xmlWriter.Write("<TotalFlow>" _
             & valueAsXmlString _
             & "</TotalFlow>")
        End If

        valueAsXmlString = Me._TotalFlowPCU.ToXmlValue()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<TotalFlowPCU/>")
        Else
            xmlWriter.Write("<TotalFlowPCU>" _
             & valueAsXmlString _
             & "</TotalFlowPCU>")
        End If

        valueAsXmlString = Me._TotalFlowVeh.ToXmlValue()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<TotalFlowVeh/>")
        Else
            xmlWriter.Write("<TotalFlowVeh>" _
             & valueAsXmlString _
             & "</TotalFlowVeh>")
        End If

        valueAsXmlString = Me._PCUFactor.ToXmlValue()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<PCUFactor/>")
        Else
            xmlWriter.Write("<PCUFactor>" _
             & valueAsXmlString _
             & "</PCUFactor>")
        End If

        ' The group supplies its inner XML through GetXmlText, and that text is placed between the
        ' DemandSetDataGroup tags as it is.
        valueAsXmlString = Me._DemandSetDataGroup.GetXmlText()
        If (valueAsXmlString = "") Then
            xmlWriter.Write("<DemandSetDataGroup/>")
        Else
            xmlWriter.Write("<DemandSetDataGroup>" _
             & valueAsXmlString _
             & "</DemandSetDataGroup>")
        End If

        xmlWriter.WriteLine("</Flows>")
    End If
End Sub

''' <summary>
''' One handler serves all six fields. It passes the original sender on, so listeners learn which
''' field changed and not only that this element did.
''' </summary>
Private Sub Child_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _TotalFlow.DataChangedEvent, _TotalFlowPCU.DataChangedEvent, _TotalFlowVeh.DataChangedEvent, _PCUFactor.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
End Sub
End Class
End Namespace
