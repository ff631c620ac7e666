' Holds one source entry of a result set: a fixed group of typed fields, a time-segmented list of
' flow groups and a link-geometry group, all owned by a parent SourceSet and exposed through
' ILinkSource. The constructors build every child field against this item, and can optionally seed
' defaults. Merge pairs the schema-copying constructor with AddChild, which copies the values.
' WriteXml loads the fields from an XmlNode, and WriteText writes them back out as XML text in a
' fixed element order. Change events raised by any child are re-raised from this item, so
' listeners on the parent chain see edits made deep inside it.
Imports System.Xml
Imports Framework.DataModel
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
Public Class SourceItem
    Implements System.IDisposable
    Implements IModelObject
    Implements IMembershipItem
    Implements Framework.DataModel.IHasIndex
    Implements TRANSYTDataModel.TRANSYTData.ILinkSource
    ''' <summary>
    ''' Raised only from HandleDataChanged, passing on the sender and arguments of whichever child
    ''' field changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set once in each constructor and cleared in Dispose. Parent, IHierarchyNode.Parent and the
    ''' schema lookup in the first constructor all read it.
    ''' </summary>
    Dim myparent As SourceSet

#Region "Contents"

    Public ReadOnly Property Parent As SourceSet
        Get
            Return myparent
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface member, so code holding only an IHierarchyNode still reaches the owning
    ''' SourceSet without seeing the typed Parent property.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return myparent
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property
    Private ReadOnly m_Schema As SchemaElement

    ''' <summary>
    ''' Plain flag with no side effects. This class never sets it itself; the membership owner sets
    ''' and reads it through IMembershipItem.
    ''' </summary>
    Private _IsInCollection As Boolean = False
    Public Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return _IsInCollection
        End Get
        Set(value As Boolean)
            _IsInCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Every child field is declared WithEvents so that HandleDataChanged's Handles clause
    ''' subscribes to it. Assigning a new object or Nothing to such a field moves or drops that
    ''' subscription automatically.
    ''' </summary>
    Private WithEvents _AttIndex As ResultIntField
    <CollectionItem(True, False)>
    Public ReadOnly Property Index As ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    Private WithEvents _SourceType As SourceTypeProperty
    <CollectionItem(True, False)>
    Public ReadOnly Property SourceType As SourceTypeProperty Implements TRANSYTDataModel.TRANSYTData.ILinkSource.SourceType
        Get
            Return _SourceType
        End Get
    End Property

    Private WithEvents _SourceLink As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property SourceLink As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.ILinkSource.SourceLink
        Get
            Return _SourceLink
        End Get
    End Property
    Private WithEvents _SourceTrafficStream As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property SourceTrafficStream As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.ILinkSource.SourceTrafficStream
        Get
            Return _SourceTrafficStream
        End Get
    End Property
    Private WithEvents _SourceUniformFlowName As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property SourceUniformFlowName As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.ILinkSource.SourceUniformFlowName
        Get
            Return _SourceUniformFlowName
        End Get
    End Property
    Private WithEvents _SourceTrafficType As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType
    <CollectionItem(True, False)>
    Public ReadOnly Property SourceTrafficType As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType Implements TRANSYTDataModel.TRANSYTData.ILinkSource.SourceTrafficType
        Get
            Return _SourceTrafficType
        End Get
    End Property
    Private WithEvents _DestinationLink As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property DestinationLink As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.ILinkSource.DestinationLink
        Get
            Return _DestinationLink
        End Get
    End Property
    Private WithEvents _CruiseTime As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property CruiseTime As DoubleField Implements TRANSYTDataModel.TRANSYTData.ILinkSource.CruiseTime
        Get
            Return _CruiseTime
        End Get
    End Property
    Private WithEvents _CruiseSpeed As SpeedNode
    <CollectionItem(True, False)>
    Public ReadOnly Property CruiseSpeed As SpeedNode Implements TRANSYTDataModel.TRANSYTData.ILinkSource.CruiseSpeed
        Get
            Return _CruiseSpeed
        End Get
    End Property
    Private WithEvents _FreeRunningSpeed As SpeedNode
    <CollectionItem(True, False)>
    Public ReadOnly Property FreeRunningSpeed As SpeedNode Implements TRANSYTDataModel.TRANSYTData.ILinkSource.FreeRunningSpeed
        Get
            Return _FreeRunningSpeed
        End Get
    End Property
    Private WithEvents _StationaryTime As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property StationaryTime As DoubleField Implements TRANSYTDataModel.TRANSYTData.ILinkSource.StationaryTime
        Get
            Return _StationaryTime
        End Get
    End Property
    Private WithEvents _ProfileType As ProfileTypeSetting
    <CollectionItem(True, False)>
    Public ReadOnly Property ProfileType As ProfileTypeSetting Implements TRANSYTDataModel.TRANSYTData.ILinkSource.ProfileType
        Get
            Return _ProfileType
        End Get
    End Property
    ''' <summary>
    ''' Backing list for both the ILinkSource.Flows view and the public Flowss view. Both hand out
    ''' the same collection object, so changes made through either are seen by the other.
    ''' </summary>
    Private WithEvents _Flowss As TimeSegmentCollection(Of FlowsGroup)
    Private ReadOnly Property ILinkSource_Flows As ISchemaEnumerable(Of IFlowInput) Implements TRANSYTDataModel.TRANSYTData.ILinkSource.Flows
        Get
            Return _Flowss
        End Get
    End Property
    ''' <summary>
    ''' Marked differently from the other members (second CollectionItem argument True), matching
    ''' that this member is a list of groups rather than a single field.
    ''' </summary>
    <CollectionItem(True, True)>
    Public ReadOnly Property Flowss As ITimeSegmentList(Of FlowsGroup)
        Get
            Return _Flowss
        End Get
    End Property
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem Implements TRANSYTDataModel.TRANSYTData.ILinkSource.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode Implements TRANSYTDataModel.TRANSYTData.ILinkSource.DemandSetDataGroup
        Get
            Return _DemandSetDataGroup
        End Get
    End Property
    Private WithEvents _Netcon As NetconGroup
    Private ReadOnly Property ILinkSource_Netcon As ILinkGeometry Implements TRANSYTDataModel.TRANSYTData.ILinkSource.Netcon
        Get
            Return _Netcon
        End Get
    End Property
    <CollectionItem(True, False)>
    Public ReadOnly Property Netcon As NetconGroup
        Get
            Return _Netcon
        End Get
    End Property
#End Region 'Contents


    ''' <summary>
    ''' Shortcut that always seeds defaults; use the two-argument form with False when the values
    ''' will be loaded straight afterwards, as WriteXml does for its flow groups.
    ''' </summary>
    Public Sub New(ByVal parentIn As SourceSet)
        Me.New(parentIn, True)
    End Sub
#Disable Warning BC42111 ' A return value is required on all code paths where a function has a Return statement - but this is done using a template
    Public Sub New(ByVal parentIn As SourceSet, ByVal SetDefaults As Boolean)
#Enable Warning BC42111 ' A return value is required on all code paths where a function has a Return statement
        myparent = parentIn
        ' The parent's schema must have a child named "Source"; every field below is then created
        ' by name under this item.
        m_Schema = myparent.Schema.Children("Source")

        _AttIndex = New ResultIntField(Me, "Index")
        _SourceType = New SourceTypeProperty(Me, "SourceType")
        _SourceLink = New Framework.DataModel.Types.MetaString(Me, "SourceLink")
        _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, "SourceTrafficStream")
        _SourceUniformFlowName = New Framework.DataModel.Types.MetaString(Me, "SourceUniformFlowName")
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
        _DestinationLink = New Framework.DataModel.Types.MetaString(Me, "DestinationLink")
        _CruiseTime = New DoubleField(Me, "CruiseTime")
        _CruiseSpeed = New SpeedNode(Me, "CruiseSpeed")
        _FreeRunningSpeed = New SpeedNode(Me, "FreeRunningSpeed")
        _StationaryTime = New DoubleField(Me, "StationaryTime")
        _ProfileType = New ProfileTypeSetting(Me, "ProfileType")
        ' The collection starts empty. It gets one FlowsGroup only when SetDefaults is True, so an
        ' item built with False has no flows until loaded or merged.
        _Flowss = New TimeSegmentCollection(Of FlowsGroup)(Me, "Flows")
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        ' Netcon is given SetDefaults itself rather than having InitializeFieldValue called on it below,
        ' so it decides its own defaults.
        _Netcon = New NetconGroup(Me, SetDefaults)

        ' Only the fields listed here get initial values. AnalysisSetDataGroup and
        ' DemandSetDataGroup are created but not initialized here, and Netcon handles its own
        ' defaults through the flag passed to it.
        If SetDefaults Then
            ' Index is initialized first, before the mandatory flow group is added and before the
            ' generic fields.
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            '-----------------------------------------------------
            '   CREATE CHILD CONTAINERS WITH MANDATORY CONTENT
            '-----------------------------------------------------
            _Flowss.Add(New FlowsGroup(Me, SetDefaults))
            '-----------------------------------------------------
            '   SET GENERIC ITEMS
            '-----------------------------------------------------
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceType)
            ' Each field is initialized through the same utility, so a field's default comes from
            ' that utility working on the field itself, not from code in this class.
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceLink)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficStream)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceUniformFlowName)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficType)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_DestinationLink)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseTime)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseSpeed)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_FreeRunningSpeed)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProfileType)
            '-----------------------------------------------------
        End If

    End Sub

#Disable Warning BC42111 ' A return value is required on all code paths where a function has a Return statement - but this is done using a template
    ''' <summary>
    ''' Schema-copying constructor: each child is built against the same schema element as the
    ''' matching child of itemToClone, but field values are not copied here. Merge calls AddChild
    ''' afterwards to copy them.
    ''' </summary>
    Public Sub New(ByVal parentIn As SourceSet, ByVal itemToClone As SourceItem)
#Enable Warning BC42111 ' A return value is required on all code paths where a function has a Return statement
        myparent = parentIn
        m_Schema = itemToClone.Schema

        ' Reuses the source field's Schema object instead of looking it up by name, so the copy
        ' stays tied to exactly the same schema elements even under a different parent.
        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
        _SourceType = New SourceTypeProperty(Me, itemToClone._SourceType.Schema)
        _SourceLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceLink.Schema)
        _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceTrafficStream.Schema)
        _SourceUniformFlowName = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceUniformFlowName.Schema)
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
        _DestinationLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._DestinationLink.Schema)
        _CruiseTime = New DoubleField(Me, itemToClone._CruiseTime.Schema)
        _CruiseSpeed = New SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
        _FreeRunningSpeed = New SpeedNode(Me, itemToClone._FreeRunningSpeed.Schema)
        _StationaryTime = New DoubleField(Me, itemToClone._StationaryTime.Schema)
        _ProfileType = New ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)
        ' The flow collection is created empty; AddChild fills it with merged copies of the
        ' source's flow groups.
        _Flowss = New TimeSegmentCollection(Of FlowsGroup)(Me, itemToClone._Flowss.Schema)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        ' Netcon is the only child built from the other item's child itself rather than from its
        ' schema alone.
        _Netcon = New NetconGroup(Me, itemToClone._Netcon)

    End Sub

#Region " IDisposable Support "

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    Private _IsDisposed As Boolean = False
    ''' <summary>
    ''' Standard dispose pattern. Child objects are released only when disposing is True, but the
    ''' item is marked disposed either way, and the guard makes a second call do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._IsDisposed Then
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
                ' Each flow group is disposed individually before the list is cleared, because
                ' clearing the collection alone would leave the groups undisposed.
                For Each ChildEntry As FlowsGroup In _Flowss
                    ChildEntry.Dispose()
                Next ChildEntry
                _Flowss.Clear()
                _Flowss = Nothing
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing
                _DemandSetDataGroup.Dispose()
                _DemandSetDataGroup = Nothing
                _Netcon.Dispose()
                _Netcon = Nothing
                ' Dropping the parent reference last means the item no longer points back up the
                ' hierarchy once disposed.
                myparent = Nothing
            End If
        End If
        ' Set outside the disposing check, so IsDisposed reports True after any Dispose call,
        ' including one with disposing False.
        Me._IsDisposed = True
    End Sub
    ''' <summary>
    ''' Calls the Boolean overload with True and then stops the garbage collector from running a
    ''' finalizer on this object.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub
#End Region ' IDisposable Support

#Region " Cloneable "

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Produces a copy under a new parent in two steps: the constructor copies the structure and
    ''' schemas from this item, then AddChild copies this item's values into the new one. parentIn
    ''' must be a SourceSet or DirectCast throws.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim clnParent As SourceSet = DirectCast(parentIn, SourceSet)

        Dim clnOut As New SourceItem(clnParent, Me)
        ' Without this step the copy would hold only fresh fields with no values taken from this
        ' item.
        clnOut.AddChild(Me)
        Return clnOut

    End Function
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Copies every value from another SourceItem into this one. Despite its name, it overwrites
    ''' this item's fields instead of adding a child, and the argument must actually be a
    ''' SourceItem.
    ''' </summary>
    Public Sub AddChild(clnThing As IHierarchyNode) Implements IHierarchyNode.AddChild
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim clnIn As SourceItem = DirectCast(clnThing, SourceItem)
        ' Scalar fields copy their values across with CopyFrom; this item keeps its own field
        ' objects and so its event subscriptions.
        _AttIndex.CopyFrom(clnIn._AttIndex)
        _SourceType.CopyFrom(clnIn._SourceType)
        _SourceLink.CopyFrom(clnIn._SourceLink)
        _SourceTrafficStream.CopyFrom(clnIn._SourceTrafficStream)
        _SourceUniformFlowName.CopyFrom(clnIn._SourceUniformFlowName)
        _SourceTrafficType.CopyFrom(clnIn._SourceTrafficType)
        _DestinationLink.CopyFrom(clnIn._DestinationLink)
        _CruiseTime.CopyFrom(clnIn._CruiseTime)
        _CruiseSpeed.CopyFrom(clnIn._CruiseSpeed)
        _FreeRunningSpeed.CopyFrom(clnIn._FreeRunningSpeed)
        _StationaryTime.CopyFrom(clnIn._StationaryTime)
        _ProfileType.CopyFrom(clnIn._ProfileType)
        ' The existing flow groups are removed, not disposed, before the copy. After this loop the
        ' list has as many groups as clnIn, each a Merge copy parented to this item, so no group
        ' is shared between the two items.
        _Flowss.Clear()
        For Each ChildEntry As FlowsGroup In clnIn._Flowss
            _Flowss.Add(ChildEntry.Merge(Me))
        Next ChildEntry
        ' The composite groups merge their contents through their own AddChild rather than
        ' CopyFrom.
        _AnalysisSetDataGroup.AddChild(clnIn._AnalysisSetDataGroup)
        _DemandSetDataGroup.AddChild(clnIn._DemandSetDataGroup)
        _Netcon.AddChild(clnIn._Netcon)

    End Sub
#End Region ' Cloneable 

#Region " Xml Streaming "

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Loads this item from an XmlNode, despite the name. Each field is filled only when its node
    ''' exists, so a field missing from the XML keeps the value it already had, except the flow
    ''' list, which is always replaced.
    ''' </summary>
    Public Sub WriteXml(xmlIn As System.Xml.XmlNode) Implements IModelObject.WriteXml
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        ' Index is read from an attribute ("@Index"); the other fields are read from child
        ' elements with the same names that WriteText writes.
        Dim AttIndex As XmlNode = xmlIn.SelectSingleNode("@Index")
        If Not (AttIndex Is Nothing) Then _AttIndex.LoadFromXml(AttIndex)

        Dim ItemSourceType As XmlNode = xmlIn.SelectSingleNode("SourceType")
        If Not (ItemSourceType Is Nothing) Then _SourceType.LoadFromXml(ItemSourceType)

        Dim ItemSourceLink As XmlNode = xmlIn.SelectSingleNode("SourceLink")
        ' String-typed and group fields load through ReadXml, while numeric, enumeration and
        ' setting fields use LoadFromXml; each call matches that field type's reader.
        If Not (ItemSourceLink Is Nothing) Then _SourceLink.ReadXml(ItemSourceLink)

        Dim ItemSourceTrafficStream As XmlNode = xmlIn.SelectSingleNode("SourceTrafficStream")
        If Not (ItemSourceTrafficStream Is Nothing) Then _SourceTrafficStream.ReadXml(ItemSourceTrafficStream)

        Dim ItemSourceUniformFlowName As XmlNode = xmlIn.SelectSingleNode("SourceUniformFlowName")
        If Not (ItemSourceUniformFlowName Is Nothing) Then _SourceUniformFlowName.ReadXml(ItemSourceUniformFlowName)

        Dim ItemSourceTrafficType As XmlNode = xmlIn.SelectSingleNode("SourceTrafficType")
        If Not (ItemSourceTrafficType Is Nothing) Then _SourceTrafficType.LoadFromXml(ItemSourceTrafficType)

        Dim ItemDestinationLink As XmlNode = xmlIn.SelectSingleNode("DestinationLink")
        If Not (ItemDestinationLink Is Nothing) Then _DestinationLink.ReadXml(ItemDestinationLink)

        Dim ItemCruiseTime As XmlNode = xmlIn.SelectSingleNode("CruiseTime")
        If Not (ItemCruiseTime Is Nothing) Then _CruiseTime.LoadFromXml(ItemCruiseTime)

        Dim ItemCruiseSpeed As XmlNode = xmlIn.SelectSingleNode("CruiseSpeed")
        If Not (ItemCruiseSpeed Is Nothing) Then _CruiseSpeed.LoadFromXml(ItemCruiseSpeed)

        Dim ItemFreeRunningSpeed As XmlNode = xmlIn.SelectSingleNode("FreeRunningSpeed")
        If Not (ItemFreeRunningSpeed Is Nothing) Then _FreeRunningSpeed.LoadFromXml(ItemFreeRunningSpeed)

        Dim ItemStationaryTime As XmlNode = xmlIn.SelectSingleNode("StationaryTime")
        If Not (ItemStationaryTime Is Nothing) Then _StationaryTime.LoadFromXml(ItemStationaryTime)

        Dim ItemProfileType As XmlNode = xmlIn.SelectSingleNode("ProfileType")
        If Not (ItemProfileType Is Nothing) Then _ProfileType.LoadFromXml(ItemProfileType)

        ' Unlike the single fields, the flows are cleared unconditionally. XML with no Flows
        ' elements leaves the item with an empty flow list even if it had groups before.
        _Flowss.Clear()
        For Each ChildNode As XmlNode In xmlIn.SelectNodes("Flows")
            ' Built with SetDefaults False so no default values are created only to be overwritten
            ' by the node's contents straight away.
            Dim Item As New FlowsGroup(Me, False)
            Item.WriteXml(ChildNode)
            _Flowss.Add(Item)
        Next ChildNode

        Dim ItemAnalysisSetDataGroup As XmlNode = xmlIn.SelectSingleNode("AnalysisSetDataGroup")
        If Not (ItemAnalysisSetDataGroup Is Nothing) Then _AnalysisSetDataGroup.ReadXml(ItemAnalysisSetDataGroup)

        Dim ItemDemandSetDataGroup As XmlNode = xmlIn.SelectSingleNode("DemandSetDataGroup")
        If Not (ItemDemandSetDataGroup Is Nothing) Then _DemandSetDataGroup.ReadXml(ItemDemandSetDataGroup)

        Dim ItemNetcon As XmlNode = xmlIn.SelectSingleNode("Netcon")
        ' NetconGroup loads through its own WriteXml, following the same reading convention as
        ' this method.
        If Not (ItemNetcon Is Nothing) Then _Netcon.WriteXml(ItemNetcon)

    End Sub
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Writes this item as a Source element directly to the stream. It writes nothing at all when
    ''' the permission check fails, so a caller can pass any item and the skipped ones simply drop
    ''' out of the output.
    ''' </summary>
    Public Sub WriteText(streamWriter As IO.StreamWriter) Implements IModelObject.WriteText
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim content As String
        ' The check uses both this item and its schema, so whether the item is written out can
        ' depend on its data, not only on its type.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then

            ' Index is written as an attribute, matching the "@Index" lookup in WriteXml. The line
            ' break after the opening tag is layout only.
            streamWriter.Write("<Source")
            streamWriter.Write(" Index=""")
            streamWriter.Write(_AttIndex.ToXmlValue())
            streamWriter.Write("""")
            streamWriter.WriteLine(">")

            content = _SourceType.SaveToXml()
            ' An empty value becomes a self-closing element rather than being left out. For
            ' example, a CruiseTime whose ToXmlValue returns "" is written as <CruiseTime/>, so
            ' the element is still present when the text is read back.
            If content = "" Then
                streamWriter.Write("<SourceType/>")
            Else
                streamWriter.Write("<SourceType>" & content & "</SourceType>")
            End If

            content = _SourceLink.GetXmlText()
            If content = "" Then
                streamWriter.Write("<SourceLink/>")
            Else
                streamWriter.Write("<SourceLink>" & content & "</SourceLink>")
            End If

            content = _SourceTrafficStream.GetXmlText()
            If content = "" Then
                streamWriter.Write("<SourceTrafficStream/>")
            Else
                streamWriter.Write("<SourceTrafficStream>" & content & "</SourceTrafficStream>")
            End If

            content = _SourceUniformFlowName.GetXmlText()
            If content = "" Then
                streamWriter.Write("<SourceUniformFlowName/>")
            Else
                streamWriter.Write("<SourceUniformFlowName>" & content & "</SourceUniformFlowName>")
            End If

            content = _SourceTrafficType.SaveToXml()
            If content = "" Then
                streamWriter.Write("<SourceTrafficType/>")
            Else
                streamWriter.Write("<SourceTrafficType>" & content & "</SourceTrafficType>")
            End If

            content = _DestinationLink.GetXmlText()
            If content = "" Then
                streamWriter.Write("<DestinationLink/>")
            Else
                streamWriter.Write("<DestinationLink>" & content & "</DestinationLink>")
            End If

            content = _CruiseTime.ToXmlValue()
            If content = "" Then
                streamWriter.Write("<CruiseTime/>")
            Else
                streamWriter.Write("<CruiseTime>" & content & "</CruiseTime>")
            End If

            content = _CruiseSpeed.ToXmlValue()
            If content = "" Then
                streamWriter.Write("<CruiseSpeed/>")
            Else
                streamWriter.Write("<CruiseSpeed>" & content & "</CruiseSpeed>")
            End If

            content = _FreeRunningSpeed.ToXmlValue()
            If content = "" Then
                streamWriter.Write("<FreeRunningSpeed/>")
            Else
                streamWriter.Write("<FreeRunningSpeed>" & content & "</FreeRunningSpeed>")
            End If

            content = _StationaryTime.ToXmlValue()
            If content = "" Then
                streamWriter.Write("<StationaryTime/>")
            Else
                streamWriter.Write("<StationaryTime>" & content & "</StationaryTime>")
            End If

            content = _ProfileType.SaveToXml()
            If content = "" Then
                streamWriter.Write("<ProfileType/>")
            Else
                streamWriter.Write("<ProfileType>" & content & "</ProfileType>")
            End If

            ' Each flow group writes its own element or elements, placed after ProfileType and
            ' before AnalysisSetDataGroup. The element order here matches the order the fields are
            ' declared in.
            For Each ChildEntry As FlowsGroup In _Flowss
                ChildEntry.WriteText(streamWriter)
            Next ChildEntry

            content = _AnalysisSetDataGroup.GetXmlText()
            If content = "" Then
                streamWriter.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter.Write("<AnalysisSetDataGroup>" & content & "</AnalysisSetDataGroup>")
            End If

            content = _DemandSetDataGroup.GetXmlText()
            If content = "" Then
                streamWriter.Write("<DemandSetDataGroup/>")
            Else
                streamWriter.Write("<DemandSetDataGroup>" & content & "</DemandSetDataGroup>")
            End If

            ' Netcon writes its own markup, as the last child before the closing tag.
            _Netcon.WriteText(streamWriter)

            ' WriteLine ends each Source element on its own line, so consecutive items in the
            ' parent's output are separated by line breaks.
            streamWriter.WriteLine("</Source>")
        End If
    End Sub
#End Region ' Xml Streaming

#Region " Daughter Handlers "

    ''' <summary>
    ''' The single handler for every child field's change event. It forwards the original sender and
    ''' arguments unchanged, so a listener can tell which field changed and not only that this item
    ''' changed.
    ''' </summary>
    Private Sub HandleDataChanged(sender As IHierarchyNode, data As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _SourceType.DataChangedEvent, _SourceLink.DataChangedEvent, _SourceTrafficStream.DataChangedEvent, _SourceUniformFlowName.DataChangedEvent, _SourceTrafficType.DataChangedEvent, _DestinationLink.DataChangedEvent, _CruiseTime.DataChangedEvent, _CruiseSpeed.DataChangedEvent, _FreeRunningSpeed.DataChangedEvent, _StationaryTime.DataChangedEvent, _ProfileType.DataChangedEvent, _Flowss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent, _Netcon.DataChangedEvent

        RaiseEvent DataChangedEvent(sender, data)

    End Sub

#End Region ' Daughter Handlers

    ''' <summary>
    ''' Default property, so code can write item(i) as shorthand for item.Flowss(i); any bounds or
    ''' index base are whatever the flow list itself enforces.
    ''' </summary>
    Default Public ReadOnly Property getFlowsObj(index As Integer) As FlowsGroup
        Get
            Return Flowss(index)
        End Get
    End Property

End Class
End Namespace
