Namespace TransytResults
''' <summary>
''' The flow of one traffic stream in one time segment.
''' </summary>
Public Class FlowSummary
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.ITimeSegmentItem

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDataModel.TRANSYTData.TrafficStream
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.TrafficStream
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AttTimesegment As DataTypes.ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalFlow As DataTypes.PcuFlowItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalFlowPCU As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalFlowVeh As DataTypes.FlowNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalFlowPCU As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalFlowVeh As DataTypes.FlowNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusFlowPCU As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusFlowVeh As DataTypes.FlowNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramFlowPCU As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramFlowVeh As DataTypes.FlowNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PCUFactor As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Flows" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Flows")
        _AttTimesegment = New DataTypes.ReportedIntField(Me, "TimeSegment")
        _TotalFlow = New DataTypes.PcuFlowItem(Me, "TotalFlow")
        _TotalFlowPCU = New DataTypes.FlowPcuNode(Me, "TotalFlowPCU")
        _TotalFlowVeh = New DataTypes.FlowNode(Me, "TotalFlowVeh")
        _NormalFlowPCU = New DataTypes.FlowPcuNode(Me, "NormalFlowPCU")
        _NormalFlowVeh = New DataTypes.FlowNode(Me, "NormalFlowVeh")
        _BusFlowPCU = New DataTypes.FlowPcuNode(Me, "BusFlowPCU")
        _BusFlowVeh = New DataTypes.FlowNode(Me, "BusFlowVeh")
        _TramFlowPCU = New DataTypes.FlowPcuNode(Me, "TramFlowPCU")
        _TramFlowVeh = New DataTypes.FlowNode(Me, "TramFlowVeh")
        _PCUFactor = New DataTypes.DoubleField(Me, "PCUFactor")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimesegment)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowPCU)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalFlowVeh)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowPCU)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalFlowVeh)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowPCU)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFlowVeh)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowPCU)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFlowVeh)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' A row of the report's Flows table for one time segment: its cells are found by its path, which
    ''' names the stream and this segment.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal timeSegment As Integer)
        Me.New(parentIn, True)
        _AttTimesegment.Value = timeSegment
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal itemToClone As FlowSummary)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _AttTimesegment = New DataTypes.ReportedIntField(Me, itemToClone._AttTimesegment.Schema)
        _TotalFlow = New DataTypes.PcuFlowItem(Me, itemToClone._TotalFlow.Schema)
        _TotalFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)
        _TotalFlowVeh = New DataTypes.FlowNode(Me, itemToClone._TotalFlowVeh.Schema)
        _NormalFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._NormalFlowPCU.Schema)
        _NormalFlowVeh = New DataTypes.FlowNode(Me, itemToClone._NormalFlowVeh.Schema)
        _BusFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._BusFlowPCU.Schema)
        _BusFlowVeh = New DataTypes.FlowNode(Me, itemToClone._BusFlowVeh.Schema)
        _TramFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._TramFlowPCU.Schema)
        _TramFlowVeh = New DataTypes.FlowNode(Me, itemToClone._TramFlowVeh.Schema)
        _PCUFactor = New DataTypes.DoubleField(Me, itemToClone._PCUFactor.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_AttTimesegment, _TotalFlow, _TotalFlowPCU, _TotalFlowVeh, _NormalFlowPCU, _NormalFlowVeh, _BusFlowPCU, _BusFlowVeh, _TramFlowPCU, _TramFlowVeh, _PCUFactor, _DemandSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@TimeSegment", "TotalFlow", "TotalFlowPCU", "TotalFlowVeh", "NormalFlowPCU", "NormalFlowVeh", "BusFlowPCU", "BusFlowVeh", "TramFlowPCU", "TramFlowVeh", "PCUFactor", "DemandSetDataGroup"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneObject As New FlowSummary(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.TrafficStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a FlowSummary, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As FlowSummary = DirectCast(dataNode, FlowSummary)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Flows element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<Flows")
        writer.Write(" TimeSegment=""" & DirectCast(_AttTimesegment, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Flows>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    ''' <summary>
    ''' Writes one traffic type's flow, in PCU and vehicles: normal, bus or tram. Pedestrians have
    ''' no flow of their own on a traffic stream, so they change nothing.
    ''' </summary>
    Public Sub SetFlow(ByVal vehicleType As TRANSYTDataModel.Utilities.VehicleType, ByVal flow As Cpdm.Units.FlowRate)
        Select Case vehicleType
            Case TRANSYTDataModel.Utilities.VehicleType.Kind0
                NormalFlowPCU.Value = flow.pcu
                NormalFlowVeh.Value = flow.veh
            Case TRANSYTDataModel.Utilities.VehicleType.Kind1
                BusFlowPCU.Value = flow.pcu
                BusFlowVeh.Value = flow.veh
            Case TRANSYTDataModel.Utilities.VehicleType.Kind2
                TramFlowPCU.Value = flow.pcu
                TramFlowVeh.Value = flow.veh
        End Select
    End Sub

    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
