' Models one source feeding a link: a node that owns typed value fields, a time-segmented list of
' flow elements, two data groups and a geometry element, each created against a child of its
' parent's "Source" schema. Constructors build a fresh node, with or without defaults, or a copy
' that shares another node's schemas. Merge pairs that copy constructor with AddChild to give a
' filled clone under a new parent. WriteXml loads values from an XML node and WriteText emits them
' as XML text. Child change events are relayed through this node's own event, and upstream and
' downstream lookups go through a cache several parent levels up.
Imports System.IO
Imports System.Xml

Namespace TRANSYTDataModel.TRANSYTData

    ''' <summary>
    ''' Implements ILinkSource by exposing its child fields directly. Flows and Netcon are
    ''' implemented through private members, so the public Flowss and Netcon properties can return
    ''' their concrete element types.
    ''' </summary>
    Public Class LinkSourcesSource
        Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, Core.IConnectable, ILinkSource

        ''' <summary>
        ''' Raised only from OnItemDataChanged, which relays events from the child fields with the
        ''' original sender and arguments.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set by every constructor and cleared in Dispose. Downstream, Upstream, UpstreamObj and
        ''' DownstreamObj all walk up from it, so they fail with a null reference once the object is
        ''' disposed.
        ''' </summary>
        Private m_Parent As LinkSources
        ''' <summary>
        ''' Comes either from the parent schema's "Source" child or from the item being cloned. It
        ''' is never replaced after construction.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement
        ''' <summary>
        ''' A plain flag: setting it has no other effect inside this class.
        ''' </summary>
        Private m_IsInCollection As Boolean = False
        ''' <summary>
        ''' The children are declared WithEvents so the Handles clause on OnItemDataChanged
        ''' subscribes to each one when the field is assigned. Assigning Nothing to the field in
        ''' Dispose removes that subscription again.
        ''' </summary>
        Private WithEvents _AttIndex As DataTypes.ResultIntField
        Private WithEvents _SourceType As TransytResults.SourceTypeProperty
        Private WithEvents _SourceLink As Framework.DataModel.Types.MetaString
        Private WithEvents _SourceTrafficStream As Framework.DataModel.Types.MetaString
        Private WithEvents _SourceUniformFlowName As Framework.DataModel.Types.MetaString
        Private WithEvents _SourceTrafficType As MetaEnumerationSourceTrafficType
        Private WithEvents _DestinationLink As Framework.DataModel.Types.MetaString
        Private WithEvents _CruiseTime As DataTypes.DoubleField
        Private WithEvents _CruiseSpeed As DataTypes.SpeedNode
        Private WithEvents _FreeRunningSpeed As DataTypes.SpeedNode
        Private WithEvents _StationaryTime As DataTypes.DoubleField
        Private WithEvents _ProfileType As TransytResults.ProfileTypeSetting
        ''' <summary>
        ''' Holds zero or more flow elements. It has one element after default construction and
        ''' exactly as many as there are "Flows" elements after WriteXml.
        ''' </summary>
        Private WithEvents _Flowss As Core.TimeSegmentCollection(Of TransytResults.FlowsElement)
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
        Private WithEvents _Netcon As TransytResults.NetconElement
        ''' <summary>
        ''' Guards Dispose so the children are released once; IsDisposed reports it.
        ''' </summary>
        Private disposedValue As Boolean

        Public ReadOnly Property Parent As LinkSources
            Get
                Return m_Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
            Get
                Return m_Schema
            End Get
        End Property

        Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return m_IsInCollection
            End Get
            Set(value As Boolean)
                m_IsInCollection = value
            End Set
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property SourceType As TransytResults.SourceTypeProperty Implements ILinkSource.SourceType
            Get
                Return _SourceType
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property SourceLink As Framework.DataModel.Types.MetaString Implements ILinkSource.SourceLink
            Get
                Return _SourceLink
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property SourceTrafficStream As Framework.DataModel.Types.MetaString Implements ILinkSource.SourceTrafficStream
            Get
                Return _SourceTrafficStream
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property SourceUniformFlowName As Framework.DataModel.Types.MetaString Implements ILinkSource.SourceUniformFlowName
            Get
                Return _SourceUniformFlowName
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property SourceTrafficType As MetaEnumerationSourceTrafficType Implements ILinkSource.SourceTrafficType
            Get
                Return _SourceTrafficType
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DestinationLink As Framework.DataModel.Types.MetaString Implements ILinkSource.DestinationLink
            Get
                Return _DestinationLink
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CruiseTime As DataTypes.DoubleField Implements ILinkSource.CruiseTime
            Get
                Return _CruiseTime
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CruiseSpeed As DataTypes.SpeedNode Implements ILinkSource.CruiseSpeed
            Get
                Return _CruiseSpeed
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FreeRunningSpeed As DataTypes.SpeedNode Implements ILinkSource.FreeRunningSpeed
            Get
                Return _FreeRunningSpeed
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property StationaryTime As DataTypes.DoubleField Implements ILinkSource.StationaryTime
            Get
                Return _StationaryTime
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ProfileType As TransytResults.ProfileTypeSetting Implements ILinkSource.ProfileType
            Get
                Return _ProfileType
            End Get
        End Property

        ''' <summary>
        ''' Returns the same collection as Flowss, viewed through the interface type that
        ''' ILinkSource asks for.
        ''' </summary>
        Private ReadOnly Property ILinkSource_Flows As Core.ISchemaEnumerable(Of TransytResults.IFlowInput) Implements ILinkSource.Flows
            Get
                Return _Flowss
            End Get
        End Property

        ''' <summary>
        ''' This is the only property here whose CollectionItem attribute passes True as its second
        ''' argument; it is also the only collection-valued member.
        ''' </summary>
        <Core.CollectionItem(True, True)>
        Public ReadOnly Property Flowss As Core.ITimeSegmentList(Of TransytResults.FlowsElement)
            Get
                Return _Flowss
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements ILinkSource.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode Implements ILinkSource.DemandSetDataGroup
            Get
                Return _DemandSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Returns the same element as the public Netcon property, typed as the geometry interface.
        ''' </summary>
        Private ReadOnly Property ILinkSource_Netcon As TransytResults.ILinkGeometry Implements ILinkSource.Netcon
            Get
                Return _Netcon
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Netcon As TransytResults.NetconElement
            Get
                Return _Netcon
            End Get
        End Property

        ''' <summary>
        ''' Builds a node with default values, including one default flow element.
        ''' </summary>
        Public Sub New(parentIn As LinkSources)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Pass False when the values will be loaded afterwards. In that case no field is
        ''' initialized and the flows collection starts empty.
        ''' </summary>
        Public Sub New(parentIn As LinkSources, SetDefaults As Boolean)
            m_Parent = parentIn
            ' The parent must not be Nothing, and its schema must have a "Source" child, because
            ' every field below is created against names under this schema.
            m_Schema = m_Parent.Schema.Children("Source")
            _AttIndex = New DataTypes.ResultIntField(Me, "Index")
            _SourceType = New TransytResults.SourceTypeProperty(Me, "SourceType")
            _SourceLink = New Framework.DataModel.Types.MetaString(Me, "SourceLink")
            _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, "SourceTrafficStream")
            _SourceUniformFlowName = New Framework.DataModel.Types.MetaString(Me, "SourceUniformFlowName")
            _SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
            _DestinationLink = New Framework.DataModel.Types.MetaString(Me, "DestinationLink")
            _CruiseTime = New DataTypes.DoubleField(Me, "CruiseTime")
            _CruiseSpeed = New DataTypes.SpeedNode(Me, "CruiseSpeed")
            _FreeRunningSpeed = New DataTypes.SpeedNode(Me, "FreeRunningSpeed")
            _StationaryTime = New DataTypes.DoubleField(Me, "StationaryTime")
            _ProfileType = New TransytResults.ProfileTypeSetting(Me, "ProfileType")
            ' The schema name is "Flows", which matches the XML element name that WriteXml
            ' selects, not the property name Flowss.
            _Flowss = New Core.TimeSegmentCollection(Of TransytResults.FlowsElement)(Me, "Flows")
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
            ' SetDefaults is passed on, so the geometry element applies or skips its own defaults
            ' together with this node.
            _Netcon = New TransytResults.NetconElement(Me, SetDefaults)
            If SetDefaults Then
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
                ' A default node starts with exactly one flow element built with the same
                ' SetDefaults value.
                _Flowss.Add(New TransytResults.FlowsElement(Me, SetDefaults))
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceType)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceLink)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficStream)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceUniformFlowName)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficType)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DestinationLink)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseTime)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseSpeed)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FreeRunningSpeed)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProfileType)
            End If
        End Sub

        ''' <summary>
        ''' Creates empty children that reuse the schema objects of itemToClone. Apart from whatever
        ''' NetconElement's constructor takes from the element it is given, no values are copied
        ''' here; Merge calls AddChild afterwards to fill them in.
        ''' </summary>
        Public Sub New(parentIn As LinkSources, itemToClone As LinkSourcesSource)
            m_Parent = parentIn
            m_Schema = itemToClone.Schema
            _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
            _SourceType = New TransytResults.SourceTypeProperty(Me, itemToClone._SourceType.Schema)
            _SourceLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceLink.Schema)
            _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceTrafficStream.Schema)
            _SourceUniformFlowName = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceUniformFlowName.Schema)
            _SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
            _DestinationLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._DestinationLink.Schema)
            _CruiseTime = New DataTypes.DoubleField(Me, itemToClone._CruiseTime.Schema)
            _CruiseSpeed = New DataTypes.SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
            _FreeRunningSpeed = New DataTypes.SpeedNode(Me, itemToClone._FreeRunningSpeed.Schema)
            _StationaryTime = New DataTypes.DoubleField(Me, itemToClone._StationaryTime.Schema)
            _ProfileType = New TransytResults.ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)
            _Flowss = New Core.TimeSegmentCollection(Of TransytResults.FlowsElement)(Me, itemToClone._Flowss.Schema)
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
            ' Unlike the other children, the geometry element is built from itemToClone's element
            ' itself rather than from its schema.
            _Netcon = New TransytResults.NetconElement(Me, itemToClone._Netcon)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' With disposing True, each child is disposed and then released. With False, only the
        ''' disposed flag is set.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' A second call skips all the work, so calling Dispose more than once does no harm.
            If Not disposedValue Then
                If disposing Then
                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _SourceType.Dispose()
                    _SourceType = Nothing
                    _SourceLink.Dispose()
                    _SourceLink = Nothing
                    _SourceTrafficStream.Dispose()
                    _SourceTrafficStream = Nothing
                    _SourceUniformFlowName.Dispose()
                    _SourceUniformFlowName = Nothing
                    _SourceTrafficType.Dispose()
                    _SourceTrafficType = Nothing
                    _DestinationLink.Dispose()
                    _DestinationLink = Nothing
                    _CruiseTime.Dispose()
                    _CruiseTime = Nothing
                    _CruiseSpeed.Dispose()
                    _CruiseSpeed = Nothing
                    _FreeRunningSpeed.Dispose()
                    _FreeRunningSpeed = Nothing
                    _StationaryTime.Dispose()
                    _StationaryTime = Nothing
                    _ProfileType.Dispose()
                    _ProfileType = Nothing
                    ' Each flow element is disposed one by one before the collection is cleared
                    ' and dropped.
                    For Each flow As TransytResults.FlowsElement In _Flowss
                        flow.Dispose()
                    Next
                    _Flowss.Clear()
                    _Flowss = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _DemandSetDataGroup.Dispose()
                    _DemandSetDataGroup = Nothing
                    _Netcon.Dispose()
                    _Netcon = Nothing
                    ' Clearing the parent cuts the link to the model tree, so the upstream and
                    ' downstream lookups cannot be used after disposal.
                    m_Parent = Nothing
                End If
            End If
            ' Set outside the disposing branch, so even a call with False marks the object as
            ' disposed.
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' The object has now been cleaned up, so a finalizer run is not needed.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' newParent must be a LinkSources, or DirectCast throws InvalidCastException. The result
        ''' is a new node under newParent holding copies of this node's values; this node itself is
        ''' not changed.
        ''' </summary>
        Public Function Merge(newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim parentSources As LinkSources = DirectCast(newParent, LinkSources)
            Dim clone As New LinkSourcesSource(parentSources, Me)
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Overwrites this node's values with those of source, which must be a LinkSourcesSource.
        ''' Scalar fields use CopyFrom; flows are rebuilt; the data groups and the geometry element
        ''' copy through their own AddChild.
        ''' </summary>
        Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim other As LinkSourcesSource = DirectCast(source, LinkSourcesSource)
            _AttIndex.CopyFrom(other._AttIndex)
            _SourceType.CopyFrom(other._SourceType)
            _SourceLink.CopyFrom(other._SourceLink)
            _SourceTrafficStream.CopyFrom(other._SourceTrafficStream)
            _SourceUniformFlowName.CopyFrom(other._SourceUniformFlowName)
            _SourceTrafficType.CopyFrom(other._SourceTrafficType)
            _DestinationLink.CopyFrom(other._DestinationLink)
            _CruiseTime.CopyFrom(other._CruiseTime)
            _CruiseSpeed.CopyFrom(other._CruiseSpeed)
            _FreeRunningSpeed.CopyFrom(other._FreeRunningSpeed)
            _StationaryTime.CopyFrom(other._StationaryTime)
            _ProfileType.CopyFrom(other._ProfileType)
            ' Existing flows are dropped and replaced with merged copies owned by this node. For
            ' example, if source has three flows, this node ends up with three new elements in the
            ' same order.
            _Flowss.Clear()
            For Each flow As TransytResults.FlowsElement In other._Flowss
                _Flowss.Add(DirectCast(flow.Merge(Me), TransytResults.FlowsElement))
            Next
            _AnalysisSetDataGroup.AddChild(other._AnalysisSetDataGroup)
            _DemandSetDataGroup.AddChild(other._DemandSetDataGroup)
            _Netcon.AddChild(other._Netcon)
        End Sub

        ''' <summary>
        ''' Reads values from node into this object. Each field is updated only when its element is
        ''' present, so missing elements keep their current or default values.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements Core.IModelObject.WriteXml
            ' Index is stored as an XML attribute, so the XPath selects "@Index" rather than a
            ' child element.
            Dim indexNode As XmlNode = node.SelectSingleNode("@Index")
            If indexNode IsNot Nothing Then
                _AttIndex.LoadFromXml(indexNode)
            End If
            Dim sourceTypeNode As XmlNode = node.SelectSingleNode("SourceType")
            If sourceTypeNode IsNot Nothing Then
                _SourceType.LoadFromXml(sourceTypeNode)
            End If
            Dim sourceLinkNode As XmlNode = node.SelectSingleNode("SourceLink")
            If sourceLinkNode IsNot Nothing Then
                _SourceLink.ReadXml(sourceLinkNode)
            End If
            Dim trafficStreamNode As XmlNode = node.SelectSingleNode("SourceTrafficStream")
            If trafficStreamNode IsNot Nothing Then
                _SourceTrafficStream.ReadXml(trafficStreamNode)
            End If
            Dim uniformFlowNameNode As XmlNode = node.SelectSingleNode("SourceUniformFlowName")
            If uniformFlowNameNode IsNot Nothing Then
                _SourceUniformFlowName.ReadXml(uniformFlowNameNode)
            End If
            Dim trafficTypeNode As XmlNode = node.SelectSingleNode("SourceTrafficType")
            If trafficTypeNode IsNot Nothing Then
                _SourceTrafficType.LoadFromXml(trafficTypeNode)
            End If
            Dim destinationLinkNode As XmlNode = node.SelectSingleNode("DestinationLink")
            If destinationLinkNode IsNot Nothing Then
                _DestinationLink.ReadXml(destinationLinkNode)
            End If
            Dim cruiseTimeNode As XmlNode = node.SelectSingleNode("CruiseTime")
            If cruiseTimeNode IsNot Nothing Then
                _CruiseTime.LoadFromXml(cruiseTimeNode)
            End If
            Dim cruiseSpeedNode As XmlNode = node.SelectSingleNode("CruiseSpeed")
            If cruiseSpeedNode IsNot Nothing Then
                _CruiseSpeed.LoadFromXml(cruiseSpeedNode)
            End If
            Dim freeRunningSpeedNode As XmlNode = node.SelectSingleNode("FreeRunningSpeed")
            If freeRunningSpeedNode IsNot Nothing Then
                _FreeRunningSpeed.LoadFromXml(freeRunningSpeedNode)
            End If
            Dim stationaryTimeNode As XmlNode = node.SelectSingleNode("StationaryTime")
            If stationaryTimeNode IsNot Nothing Then
                _StationaryTime.LoadFromXml(stationaryTimeNode)
            End If
            Dim profileTypeNode As XmlNode = node.SelectSingleNode("ProfileType")
            If profileTypeNode IsNot Nothing Then
                _ProfileType.LoadFromXml(profileTypeNode)
            End If
            ' Flows are always cleared before loading. A node with no "Flows" elements therefore
            ' leaves the collection empty, even if the constructor had added a default flow.
            _Flowss.Clear()
            Dim analysisNode, demandNode, netconNode As XmlNode
            For Each flowNode As XmlNode In node.SelectNodes("Flows")
                ' Each flow is built without defaults and then filled from its own element. For
                ' example, two "Flows" elements give two flows in document order.
                Dim flow As New TransytResults.FlowsElement(Me, False)
                flow.WriteXml(flowNode)
                _Flowss.Add(flow)
            Next
            analysisNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If analysisNode IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(analysisNode)
            End If
            demandNode = node.SelectSingleNode("DemandSetDataGroup")
            If demandNode IsNot Nothing Then
                _DemandSetDataGroup.ReadXml(demandNode)
            End If
            netconNode = node.SelectSingleNode("Netcon")
            If netconNode IsNot Nothing Then
                _Netcon.WriteXml(netconNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes this node as a "Source" element with an Index attribute, followed by its child
        ''' elements in a fixed order. If the permission check fails, nothing is written at all.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements Core.IModelObject.WriteText
            Dim value As String
            ' The check uses this node and its schema, so the whole element, flows and geometry
            ' included, is written or skipped as one unit.
            If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
                writer.Write("<Source")
                ' The attribute is always written, even when the value is empty, which gives
                ' Index="".
                writer.Write(" Index=""")
                writer.Write(_AttIndex.ToXmlValue())
                writer.Write("""")
                writer.WriteLine(">")
                value = _SourceType.SaveToXml()
                ' An empty value becomes a self-closing tag. For example, an empty value gives
                ' <SourceType/>, while a value "A" gives <SourceType>A</SourceType>. The same
                ' pattern repeats for each field below.
                If value = "" Then
                    writer.Write("<SourceType/>")
                Else
                    writer.Write("<SourceType>" & value & "</SourceType>")
                End If
                value = _SourceLink.GetXmlText()
                If value = "" Then
                    writer.Write("<SourceLink/>")
                Else
                    writer.Write("<SourceLink>" & value & "</SourceLink>")
                End If
                value = _SourceTrafficStream.GetXmlText()
                If value = "" Then
                    writer.Write("<SourceTrafficStream/>")
                Else
                    writer.Write("<SourceTrafficStream>" & value & "</SourceTrafficStream>")
                End If
                value = _SourceUniformFlowName.GetXmlText()
                If value = "" Then
                    writer.Write("<SourceUniformFlowName/>")
                Else
                    writer.Write("<SourceUniformFlowName>" & value & "</SourceUniformFlowName>")
                End If
                value = _SourceTrafficType.SaveToXml()
                If value = "" Then
                    writer.Write("<SourceTrafficType/>")
                Else
                    writer.Write("<SourceTrafficType>" & value & "</SourceTrafficType>")
                End If
                value = _DestinationLink.GetXmlText()
                If value = "" Then
                    writer.Write("<DestinationLink/>")
                Else
                    writer.Write("<DestinationLink>" & value & "</DestinationLink>")
                End If
                value = _CruiseTime.ToXmlValue()
                If value = "" Then
                    writer.Write("<CruiseTime/>")
                Else
                    writer.Write("<CruiseTime>" & value & "</CruiseTime>")
                End If
                value = _CruiseSpeed.ToXmlValue()
                If value = "" Then
                    writer.Write("<CruiseSpeed/>")
                Else
                    writer.Write("<CruiseSpeed>" & value & "</CruiseSpeed>")
                End If
                value = _FreeRunningSpeed.ToXmlValue()
                If value = "" Then
                    writer.Write("<FreeRunningSpeed/>")
                Else
                    writer.Write("<FreeRunningSpeed>" & value & "</FreeRunningSpeed>")
                End If
                value = _StationaryTime.ToXmlValue()
                If value = "" Then
                    writer.Write("<StationaryTime/>")
                Else
                    writer.Write("<StationaryTime>" & value & "</StationaryTime>")
                End If
                value = _ProfileType.SaveToXml()
                If value = "" Then
                    writer.Write("<ProfileType/>")
                Else
                    writer.Write("<ProfileType>" & value & "</ProfileType>")
                End If
                ' Each flow writes its own element here, between ProfileType and
                ' AnalysisSetDataGroup; with an empty collection, nothing is written at this
                ' point.
                For Each flow As TransytResults.FlowsElement In _Flowss
                    flow.WriteText(writer)
                Next
                value = _AnalysisSetDataGroup.GetXmlText()
                If value = "" Then
                    writer.Write("<AnalysisSetDataGroup/>")
                Else
                    writer.Write("<AnalysisSetDataGroup>" & value & "</AnalysisSetDataGroup>")
                End If
                value = _DemandSetDataGroup.GetXmlText()
                If value = "" Then
                    writer.Write("<DemandSetDataGroup/>")
                Else
                    writer.Write("<DemandSetDataGroup>" & value & "</DemandSetDataGroup>")
                End If
                ' The geometry element writes itself last, just before the closing tag. Only the
                ' opening tag and the closing tag end with a line break.
                _Netcon.WriteText(writer)
                writer.WriteLine("</Source>")
            End If
        End Sub

        ''' <summary>
        ''' Relays every child's change through this node's DataChangedEvent with the sender
        ''' unchanged, so listeners can tell which child changed.
        ''' </summary>
        Private Sub OnItemDataChanged(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _SourceType.DataChangedEvent, _SourceLink.DataChangedEvent, _SourceTrafficStream.DataChangedEvent, _SourceUniformFlowName.DataChangedEvent, _SourceTrafficType.DataChangedEvent, _DestinationLink.DataChangedEvent, _CruiseTime.DataChangedEvent, _CruiseSpeed.DataChangedEvent, _FreeRunningSpeed.DataChangedEvent, _StationaryTime.DataChangedEvent, _ProfileType.DataChangedEvent, _Flowss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent, _Netcon.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

        ''' <summary>
        ''' Looks this node up in the downstream map of a cache held five parent levels up, and
        ''' returns Nothing when the node has no entry.
        ''' </summary>
        Public ReadOnly Property Downstream As Framework.DataModel.IisConnectableObject Implements Core.IConnectable.Downstream
            Get
                Dim result As Framework.DataModel.IisConnectableObject
                ' ContainsKey is checked before indexing, so a missing entry gives Nothing instead
                ' of a lookup exception.
                If Not Parent.Parent.Parent.Parent.Parent.cache.DownstreamItem.ContainsKey(Me) Then
                    result = Nothing
                Else
                    result = Parent.Parent.Parent.Parent.Parent.cache.DownstreamItem(Me)
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Works like Downstream but reads the upstream map of the same cache. A node with no entry
        ''' gives Nothing.
        ''' </summary>
        Public ReadOnly Property Upstream As Framework.DataModel.IisConnectableObject Implements Core.IConnectable.Upstream
            Get
                Dim result As Framework.DataModel.IisConnectableObject
                If Not Parent.Parent.Parent.Parent.Parent.cache.UpstreamItem.ContainsKey(Me) Then
                    result = Nothing
                Else
                    result = Parent.Parent.Parent.Parent.Parent.cache.UpstreamItem(Me)
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' The default property, so source(i) returns Flowss(i).
        ''' </summary>
        Default Public ReadOnly Property getFlowsObj(index As Integer) As TransytResults.FlowsElement
            Get
                Return Flowss(index)
            End Get
        End Property

        ''' <summary>
        ''' Chooses how to resolve the upstream object from SourceType. For TrafficStream it uses
        ''' SourceTrafficStream; for Link it uses SourceLink. Any other kind throws.
        ''' </summary>
        Public ReadOnly Property UpstreamObj As Core.IModelObject
            Get
                Select Case SourceType.Value
                    Case TransytResults.SourceTypeProperty.SourceTypeKind.TrafficStream
                        ' The stored traffic stream text is wrapped in an ArmTrafficStreamId
                        ' before the search. The search starts from the owning link's Sources and
                        ' climbs three levels.
                        Return Parent.Parent.Sources.Parent.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(SourceTrafficStream.Value))
                    Case TransytResults.SourceTypeProperty.SourceTypeKind.Link
                        ' Finds the link whose name is held in SourceLink, using the same object
                        ' that serves the traffic stream search.
                        Return Parent.Parent.Sources.Parent.Parent.Parent.FindLink(SourceLink.Value)
                    Case Else
                        ' Any SourceType value other than the two handled above throws
                        ' NotImplementedException.
                        Throw New NotImplementedException("Unknown Source Type")
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Returns the parent's parent, typed as a Link.
        ''' </summary>
        Public ReadOnly Property DownstreamObj As Link
            Get
                Return Parent.Parent
            End Get
        End Property

    End Class

End Namespace
