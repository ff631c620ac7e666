' Holds one source of a traffic stream as a set of value items, one child section (Netcon) and a
' list of per-time-segment flow records. The parallel arrays Leaves/LeafNames and Nodes/NodeNames
' drive every bulk operation: hooking change events, copying values in AddChild, loading in
' WriteXml and writing in WriteText, so each position pairs one item with its element name. Every
' constructor builds all children before HookChildren, after which any child change is re-raised
' as this object's DataChangedEvent. Merge is a two-step copy: the cloning constructor builds an
' empty twin under a new parent, then AddChild copies the values across. Upstream and Downstream
' read a connection index reached by walking up from the owning traffic stream, while UpstreamObj
' resolves the named link or stream directly in the network.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One source of a traffic stream: the link or traffic stream it comes from, its cruise settings,
''' flows per time segment and drawing.
''' </summary>
Public Class TrafficStreamSourcesSource
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IConnectable, Framework.DataModel.IHasIndex

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by every constructor and cleared by Dispose, so DownstreamObj and the connection lookups
    ''' fail with a NullReferenceException on a disposed source.
    ''' </summary>
    Private _Parent As TrafficStreamSources
    Public ReadOnly Property Parent As TrafficStreamSources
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

    ''' <summary>
    ''' Loaded from and written to the Index attribute of the Source element rather than to a child
    ''' element; see LeafNames and WriteText.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceType As TransytResults.SourceTypeNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceLink As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceTrafficType As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DestinationTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalCruiseTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalCruiseSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusFreeRunningSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramFreeRunningSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficTurnStyle As TransytResults.TrafficTurnStyleType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AutoTurningRadius As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TurningRadius As DataTypes.DistanceNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IncludeInTxC As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StationaryTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProfileType As TransytResults.ProfileTypeSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Netcon As TransytResults.SourceNetcon
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on OnChildDataChanged relays changes of the list
    ''' itself; HookChildren does not touch it.
    ''' </summary>
    Private WithEvents _Flowss As Core.TimeSegmentCollection(Of TransytResults.FlowTotalsDetail)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Flowss As Core.ITimeSegmentList(Of TransytResults.FlowTotalsDetail)
        Get
            Return _Flowss
        End Get
    End Property

    ''' <summary>
    ''' Convenience constructor that always fills in default values.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStreamSources)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Source" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStreamSources, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' The schema is looked up by name, so a parent schema without a "Source" child cannot
        ' produce a usable source.
        _Schema = parentIn.Schema.Children("Source")
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _SourceType = New TransytResults.SourceTypeNode(Me, "SourceType")
        _SourceLink = New Framework.DataModel.Types.MetaString(Me, "SourceLink")
        _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, "SourceTrafficStream")
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
        _DestinationTrafficStream = New Framework.DataModel.Types.MetaString(Me, "DestinationTrafficStream")
        _NormalCruiseTime = New DataTypes.DoubleField(Me, "NormalCruiseTime")
        _NormalCruiseSpeed = New DataTypes.SpeedNode(Me, "NormalCruiseSpeed")
        _BusFreeRunningSpeed = New DataTypes.SpeedNode(Me, "BusFreeRunningSpeed")
        _TramFreeRunningSpeed = New DataTypes.SpeedNode(Me, "TramFreeRunningSpeed")
        _TrafficTurnStyle = New TransytResults.TrafficTurnStyleType(Me, "TrafficTurnStyle")
        _AutoTurningRadius = New DataTypes.BoolDataItem(Me, "AutoTurningRadius")
        _TurningRadius = New DataTypes.DistanceNode(Me, "TurningRadius")
        _IncludeInTxC = New DataTypes.BoolDataItem(Me, "IncludeInTxC")
        _StationaryTime = New DataTypes.DoubleField(Me, "StationaryTime")
        _ProfileType = New TransytResults.ProfileTypeSetting(Me, "ProfileType")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        ' Netcon receives SetDefaults and does its own initialisation, unlike the plain value
        ' items below.
        _Netcon = New TransytResults.SourceNetcon(Me, SetDefaults)
        ' "Flows" is both the schema name and the XML element name that WriteXml selects and each
        ' record writes.
        _Flowss = New Core.TimeSegmentCollection(Of TransytResults.FlowTotalsDetail)(Me, "Flows")
        ' AnalysisSetDataGroup, DemandSetDataGroup and Netcon are not passed to
        ' InitializeFieldValue here.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceLink)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficStream)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DestinationTrafficStream)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalCruiseTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalCruiseSpeed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFreeRunningSpeed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFreeRunningSpeed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficTurnStyle)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoTurningRadius)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TurningRadius)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IncludeInTxC)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProfileType)
            ' A new source starts with one flow record; with SetDefaults False the list stays
            ' empty until WriteXml fills it.
            _Flowss.Add(New TransytResults.FlowTotalsDetail(Me, SetDefaults))
        End If
        ' Called last so handlers attach to children that are fully built.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStreamSources, ByVal itemToClone As TrafficStreamSourcesSource)
        _Parent = parentIn
        ' The clone reuses itemToClone's schemas instead of looking them up under parentIn, so it
        ' keeps the same structure even if parentIn's schema differs.
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _SourceType = New TransytResults.SourceTypeNode(Me, itemToClone._SourceType.Schema)
        _SourceLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceLink.Schema)
        _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceTrafficStream.Schema)
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
        _DestinationTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._DestinationTrafficStream.Schema)
        _NormalCruiseTime = New DataTypes.DoubleField(Me, itemToClone._NormalCruiseTime.Schema)
        _NormalCruiseSpeed = New DataTypes.SpeedNode(Me, itemToClone._NormalCruiseSpeed.Schema)
        _BusFreeRunningSpeed = New DataTypes.SpeedNode(Me, itemToClone._BusFreeRunningSpeed.Schema)
        _TramFreeRunningSpeed = New DataTypes.SpeedNode(Me, itemToClone._TramFreeRunningSpeed.Schema)
        _TrafficTurnStyle = New TransytResults.TrafficTurnStyleType(Me, itemToClone._TrafficTurnStyle.Schema)
        _AutoTurningRadius = New DataTypes.BoolDataItem(Me, itemToClone._AutoTurningRadius.Schema)
        _TurningRadius = New DataTypes.DistanceNode(Me, itemToClone._TurningRadius.Schema)
        _IncludeInTxC = New DataTypes.BoolDataItem(Me, itemToClone._IncludeInTxC.Schema)
        _StationaryTime = New DataTypes.DoubleField(Me, itemToClone._StationaryTime.Schema)
        _ProfileType = New TransytResults.ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        ' Netcon is copied through its own cloning constructor, which keeps its inner structure;
        ' its values arrive later through AddChild.
        _Netcon = New TransytResults.SourceNetcon(Me, itemToClone._Netcon)
        ' Created empty; AddChild rebuilds the flow records from the source being cloned.
        _Flowss = New Core.TimeSegmentCollection(Of TransytResults.FlowTotalsDetail)(Me, itemToClone._Flowss.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Must stay in the same order as LeafNames, and a new field has to be added to both arrays
        ' at the same position, because loading, writing and AddChild pair items purely by index,
        ' including across two instances.
        Return New Core.IXmlTextSerializable() {_Index, _SourceType, _SourceLink, _SourceTrafficStream, _SourceTrafficType, _DestinationTrafficStream, _NormalCruiseTime, _NormalCruiseSpeed, _BusFreeRunningSpeed, _TramFreeRunningSpeed, _TrafficTurnStyle, _AutoTurningRadius, _TurningRadius, _IncludeInTxC, _StationaryTime, _ProfileType, _AnalysisSetDataGroup, _DemandSetDataGroup}
    End Function
    ''' <summary>
    ''' The leading "@" makes SelectSingleNode in WriteXml read an attribute, and WriteText skips
    ''' any name starting with "@" after writing Index itself as an attribute.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"@Index", "SourceType", "SourceLink", "SourceTrafficStream", "SourceTrafficType", "DestinationTrafficStream", "NormalCruiseTime", "NormalCruiseSpeed", "BusFreeRunningSpeed", "TramFreeRunningSpeed", "TrafficTurnStyle", "AutoTurningRadius", "TurningRadius", "IncludeInTxC", "StationaryTime", "ProfileType", "AnalysisSetDataGroup", "DemandSetDataGroup"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_Netcon}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"Netcon"}
    ''' <summary>
    ''' Leaves and Nodes are hooked here; the Flowss list is covered by the Handles clause instead.
    ''' </summary>
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The guard makes a repeat call, or a call with disposing False, release nothing.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                child.Dispose()
            Next
            ' Records are disposed before the list is cleared and dropped, so after Dispose the
            ' Flowss property returns Nothing.
            For Each childItem As TransytResults.FlowTotalsDetail In _Flowss
                childItem.Dispose()
            Next
            Flowss.Clear()
            _Flowss = Nothing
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
        ' parentNode must be a TrafficStreamSources; any other type makes DirectCast throw an
        ' InvalidCastException.
        Dim cloneObject As New TrafficStreamSourcesSource(DirectCast(parentNode, TrafficStreamSources), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a TrafficStreamSourcesSource, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' A node of any other type makes DirectCast throw an InvalidCastException.
        Dim dataToClone As TrafficStreamSourcesSource = DirectCast(dataNode, TrafficStreamSourcesSource)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Works only because both instances return Leaves in the same order; item k copies from
        ' their item k.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
        Next
        ' Clearing first makes this a replacement, not an append: a source with three flow records
        ' leaves exactly three new records here, each merged with this object as parent.
        Flowss.Clear()
        For Each childItem As TransytResults.FlowTotalsDetail In dataToClone._Flowss
            _Flowss.Add(DirectCast(childItem.Merge(Me), TransytResults.FlowTotalsDetail))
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
            ' Paths are relative to sourceNode, so "@Index" reads its Index attribute and other
            ' names read direct child elements; a missing one keeps the current value.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
        ' Unlike the values, the flows are always rebuilt: each Flows element becomes a record
        ' created without defaults and then loaded, so zero Flows elements leave the list empty.
        Flowss.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Flows")
            Dim childItem As New TransytResults.FlowTotalsDetail(Me, False)
            childItem.WriteXml(childNode)
            _Flowss.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Source element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' Checked before anything is written, so a source that is not permitted leaves no trace in
        ' the output.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<Source")
        ' An index of 3 gives an opening tag of <Source Index="3">.
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Index has already been written as an attribute, so skipping it here avoids writing
            ' it twice.
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' For example, an empty SourceLink is written as <SourceLink/>.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                ' Leaf elements are written with Write, not WriteLine, so they run together on one
                ' line after the opening tag.
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' Output order is the values, then Netcon, then each flow record, then the closing tag.
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        For Each childItem As TransytResults.FlowTotalsDetail In _Flowss
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Source>")
    End Sub

    ''' <summary>
    ''' The flows of time segment i, as TrafficStream.GetFlowAt gives the stream's own.
    ''' </summary>
    Public Function GetFlowAt(ByVal i As Integer) As TransytResults.FlowTotalsDetail
        ' i is a position in Flowss, in the order the records were added or loaded.
        Return Flowss(i)
    End Function

    ''' <summary>
    ''' The ends of this connection come from the network's connection index, which holds this
    ''' source only while it sits in the full model and the index has been built.
    ''' </summary>
    Public ReadOnly Property Downstream As Framework.DataModel.IisConnectableObject Implements Core.IConnectable.Downstream
        Get
            ' Five Parent steps up from the owning traffic stream reach the object that holds the
            ' connection index; a detached or disposed source fails here with a
            ' NullReferenceException.
            Dim connections As TransytResults.ConnectionIndex = DownstreamObj.Parent.Parent.Parent.Parent.Parent.cache
            ' Returning Nothing when this source is missing from the index avoids the exception a
            ' direct dictionary lookup would raise.
            If Not connections.DownstreamItem.ContainsKey(Me) Then Return Nothing
            Return connections.DownstreamItem(Me)
        End Get
    End Property

    Public ReadOnly Property Upstream As Framework.DataModel.IisConnectableObject Implements Core.IConnectable.Upstream
        Get
            Dim connections As TransytResults.ConnectionIndex = DownstreamObj.Parent.Parent.Parent.Parent.Parent.cache
            ' Same rule as Downstream: a source absent from the index has no upstream.
            If Not connections.UpstreamItem.ContainsKey(Me) Then Return Nothing
            Return connections.UpstreamItem(Me)
        End Get
    End Property

    ''' <summary>
    ''' The traffic stream or link this source names, looked up in the network by its source type.
    ''' </summary>
    Public ReadOnly Property UpstreamObj As Core.IModelObject
        Get
            ' The network is found by walking up the ancestors, so this works only while the
            ' source sits inside a Network.
            Dim owningNetwork As Network = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of Network)(Me)
            Select Case SourceType.Value
                Case TransytResults.SourceTypeNode.SourceKind.TrafficStream
                    ' The stored stream name is wrapped in an ArmTrafficStreamId for the lookup.
                    Return owningNetwork.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(SourceTrafficStream.Value))
                Case TransytResults.SourceTypeNode.SourceKind.Link
                    Return owningNetwork.FindLink(SourceLink.Value)
                Case Else
                    ' Any source type other than a traffic stream or a link is rejected instead of
                    ' returning Nothing.
                    Throw New NotImplementedException("Unknown Source Type")
            End Select
        End Get
    End Property

    ''' <summary>The traffic stream that owns this source.</summary>
    Public ReadOnly Property DownstreamObj As TrafficStream
        Get
            ' Parent is the TrafficStreamSources collection and its Parent is the stream this
            ' source feeds.
            Return Parent.Parent
        End Get
    End Property

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Flowss.DataChangedEvent
        ' Covers both the children hooked in HookChildren and the Flowss list through Handles; the
        ' original child stays the sender so listeners can tell which item changed.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
