Imports System.Xml
Imports Framework.DataModel.Types

Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' Results for one link in one time segment. It is written and read as a "Flows" element:
''' TimeSegment is an attribute and every other value is a child element.
''' </summary>
Public Class FlowsGroup
    Implements IDisposable, IModelObject, IMembershipItem, ITimeSegmentItem
    Implements IFlowInput

    'Private event for when data of this Collection instance is changed
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private mParent As SourceItem
    Public ReadOnly Property Parent() As SourceItem
        Get
            Return mParent
        End Get
    End Property
    ''' <summary>
    ''' Private, so the interface member can return IModelObject while the public Parent stays typed
    ''' as SourceItem.
    ''' </summary>
    Private ReadOnly Property ParentModel() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return mParent
        End Get
    End Property

    'Private schema object used to control the contents of this node
    Private ReadOnly mySchema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return mySchema
        End Get
    End Property


    '3.3.34.224 -----------------------------------------------
    Dim m_IsInCollection As Boolean = False
    ''' <summary>
    ''' Only a stored flag; nothing in this class reads it.
    ''' </summary>
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return m_IsInCollection
        End Get
        Set(ByVal Value As Boolean)
            m_IsInCollection = Value
        End Set
    End Property

    '(Const) Power of Child Collection or Object -------------------------------
    Public Sub New(ByVal parentIn As SourceItem)
        MyClass.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As SourceItem, ByVal SetDefaults As Boolean)
        mParent = parentIn
        ' The schema is taken from the parent's child named "Flows", the same tag WriteText emits.
        ' parentIn must not be Nothing.
        mySchema = mParent.Schema.Children("Flows")

        _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
        _TotalFlow = New PcuFlowItem(Me, "TotalFlow")
        _TotalFlowPCU = New FlowPcuNode(Me, "TotalFlowPCU")
        _TotalFlowVeh = New FlowNode(Me, "TotalFlowVeh")
        _PCUFactor = New DoubleField(Me, "PCUFactor")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

        ' Defaults go only to the five scalar fields, and the demand set group is built without
        ' them. Pass False when values will be loaded or copied straight after.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowVeh)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
        End If
    End Sub

    '(Const) Clone or Copy1 Collection or Object ------------------------------
    Public Sub New(ByVal parentIn As SourceItem, ByVal itemToClone As FlowsGroup)
        mParent = parentIn
        ' Shares the source's schema objects but copies no values. The fields start as fresh
        ' instances, and Merge fills them afterwards through AddChild.
        mySchema = itemToClone.Schema

        _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
        _TotalFlow = New PcuFlowItem(Me, itemToClone._TotalFlow.Schema)
        _TotalFlowPCU = New FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)
        _TotalFlowVeh = New FlowNode(Me, itemToClone._TotalFlowVeh.Schema)
        _PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

    'Dispose Members
    ' (Implements IDisposable.Dispose).
    ' Do not make this method Overridable (virtual) because a derived 
    '  class should not be able to override this method.
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return bDisposed
        End Get
    End Property
    Private bDisposed As Boolean = False
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me.bDisposed Then
            ' If disposing equals True, dispose all managed
            ' and unmanaged resources.
            If disposing Then
                ' Dispose managed resources.
                _AttTimeSegment.Dispose()
                ' Assigning Nothing to a WithEvents field also detaches OnChildDataChanged from
                ' the disposed child. After Dispose, the property getters return Nothing.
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

                mParent = Nothing
                '------------------------------------------------------------
            End If

            ' Release unmanaged resources.
            ' If disposing is false,
            ' only the following code is executed.
            ' Release unmanaged resources here.

        End If
        ' Set even when disposing is False, so any later call skips all clean-up.
        Me.bDisposed = True
    End Sub

    '(Const) Dispose this Collection or Object ---------------------------------
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' (Implements IModelObject.Merge.)
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' parentIn must be a SourceItem, or this implicit conversion fails.
        Dim newParent As SourceItem = parentIn
        ' Build the copy with the new parent first, then copy the values in, so its fields are
        ' owned by the copy and not by the source.
        Dim newModelObject As New FlowsGroup(newParent, Me)
        newModelObject.AddChild(Me)
        Return newModelObject
    End Function
    'Overwrite with source object data
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' source must be a FlowsGroup. Scalar fields are overwritten by CopyFrom, while the demand
        ' set group is passed to its own AddChild.
        Dim itemToClone As FlowsGroup = source  ' get source ptr
        _AttTimeSegment.CopyFrom(itemToClone._AttTimeSegment)
        _TotalFlow.CopyFrom(itemToClone._TotalFlow)
        _TotalFlowPCU.CopyFrom(itemToClone._TotalFlowPCU)
        _TotalFlowVeh.CopyFrom(itemToClone._TotalFlowVeh)
        _PCUFactor.CopyFrom(itemToClone._PCUFactor)
        _DemandSetDataGroup.AddChild(itemToClone._DemandSetDataGroup)
    End Sub

    '(Const) Create a Reader ---------------------------------------------------
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
        Dim attributeNode, subNode As System.Xml.XmlNode

        ' This method reads values into the fields rather than writing them out. TimeSegment is
        ' read as an attribute and the rest as child elements, all looked up by name, so their
        ' order in the file is not relied on. A missing attribute or element leaves the current
        ' value as it was.
        attributeNode = xmlNode.SelectSingleNode("@TimeSegment")
        If Not attributeNode Is Nothing Then _
            _AttTimeSegment.LoadFromXml(attributeNode)
        subNode = xmlNode.SelectSingleNode("TotalFlow")
        If Not subNode Is Nothing Then _
            _TotalFlow.LoadFromXml(subNode)
        subNode = xmlNode.SelectSingleNode("TotalFlowPCU")
        If Not subNode Is Nothing Then _
            _TotalFlowPCU.LoadFromXml(subNode)
        subNode = xmlNode.SelectSingleNode("TotalFlowVeh")
        If Not subNode Is Nothing Then _
            _TotalFlowVeh.LoadFromXml(subNode)
        subNode = xmlNode.SelectSingleNode("PCUFactor")
        If Not subNode Is Nothing Then _
            _PCUFactor.LoadFromXml(subNode)
        subNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
        If Not subNode Is Nothing Then _
            _DemandSetDataGroup.ReadXml(subNode)
    End Sub

    '(Const) Create an XML Node in the xmlDoc using the Writer -----------------
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        Dim localString As String

        ' When the schema is not permitted, nothing is written, not even an empty Flows element.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, mySchema) Then Exit Sub

        'Write starter element
        streamWriter.Write("<Flows")

        'Write out attribute
        streamWriter.Write(" TimeSegment=""" & _AttTimeSegment.ToXmlValue() & """")


        streamWriter.WriteLine(">")         ' close starter element

        'Write out all "Is-A" relationships
        localString = _TotalFlow.ToXmlValue()
        ' An empty value still produces a self-closing element, so every child tag is always
        ' present in the output.
        If localString = "" Then
            streamWriter.Write("<TotalFlow/>")
        Else
            streamWriter.Write("<TotalFlow>" & localString & "</TotalFlow>")
        End If
        localString = _TotalFlowPCU.ToXmlValue()
        If localString = "" Then
            streamWriter.Write("<TotalFlowPCU/>")
        Else
            streamWriter.Write("<TotalFlowPCU>" & localString & "</TotalFlowPCU>")
        End If
        localString = _TotalFlowVeh.ToXmlValue()
        If localString = "" Then
            streamWriter.Write("<TotalFlowVeh/>")
        Else
            streamWriter.Write("<TotalFlowVeh>" & localString & "</TotalFlowVeh>")
        End If
        localString = _PCUFactor.ToXmlValue()
        If localString = "" Then
            streamWriter.Write("<PCUFactor/>")
        Else
            streamWriter.Write("<PCUFactor>" & localString & "</PCUFactor>")
        End If
        localString = _DemandSetDataGroup.GetXmlText()
        If localString = "" Then
            streamWriter.Write("<DemandSetDataGroup/>")
        Else
            streamWriter.Write("<DemandSetDataGroup>" & localString & "</DemandSetDataGroup>")
        End If


        'Write ending element tag
        streamWriter.WriteLine("</Flows>")
    End Sub

    '(Generated) The current TimeSegment  ----------------------------
    Private WithEvents _AttTimeSegment As ReportedIntField
    <CollectionItem(True, False)> _
    Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ITimeSegmentItem.AttTimesegment
        Get
            Return Me._AttTimeSegment
        End Get
    End Property
    '(Generated) Total flow within this time segment for all element types and compositions  in Cars per Hour. (0 or NULL if element has no defined flow for this time segment.   ----------------------------
    Private WithEvents _TotalFlow As PcuFlowItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property TotalFlow() As PcuFlowItem Implements IFlowInput.TotalFlow
        Get
            Return Me._TotalFlow
        End Get
    End Property
    '(Generated) Total flow within this time segment for all element types and compositions  in PCU per Hour (0 or NULL if element has no defined flow for this time segment.   ----------------------------
    Private WithEvents _TotalFlowPCU As FlowPcuNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property TotalFlowPCU() As FlowPcuNode Implements IFlowInput.TotalFlowPCU
        Get
            Return Me._TotalFlowPCU
        End Get
    End Property
    '(Generated) Total flow within this time segment for all element types and compositions  in Veh per Hour (0 or NULL if element has no defined flow for this time segment.   ----------------------------
    Private WithEvents _TotalFlowVeh As FlowNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property TotalFlowVeh() As FlowNode Implements IFlowInput.TotalFlowVeh
        Get
            Return Me._TotalFlowVeh
        End Get
    End Property
    '(Generated) Conversion factor from Cars to PCUs   ----------------------------
    Private WithEvents _PCUFactor As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property PCUFactor() As DoubleField Implements IFlowInput.PCUFactor
        Get
            Return Me._PCUFactor
        End Get
    End Property
    '(Generated) Demand Set Group   ----------------------------
    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
        Get
            Return Me._DemandSetDataGroup
        End Get
    End Property

    Private Sub OnChildDataChanged(ByVal node As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _TotalFlow.DataChangedEvent, _TotalFlowPCU.DataChangedEvent, _TotalFlowVeh.DataChangedEvent, _PCUFactor.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
        ' The changed child node is passed on as it came, so listeners see the field that changed
        ' rather than this group.
        RaiseEvent DataChangedEvent(node, args)
    End Sub

End Class
End Namespace
