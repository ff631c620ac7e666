' Models one traffic source feeding an entry link as a node in a schema-driven data tree: it holds
' a fixed set of typed attribute fields, a time-segmented list of flow collections, two data-group
' nodes and one geometry child, all created with this object as owner. A constructor either seeds
' fields from schema defaults or, for cloning, builds empty fields that reuse another item's
' schema elements; Merge pairs that clone constructor with AddChild to copy the values across.
' WriteXml loads state from an XML node and WriteText emits the matching element text, so the two
' must agree on element names. Change notifications from every field and child are funnelled into
' this object's own DataChangedEvent, and Upstream and Downstream look this object up in a
' connection cache held seven levels up the parent chain.
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports System.IO
Imports System.Xml

Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults


''' <summary>
''' Satisfies the link-source contract by exposing its fields both through public typed properties
''' and through privately named interface members, so callers going through ILinkSource see the same
''' field objects as callers using this class directly.
''' </summary>
Public Class EntryLinkSourcesSource
    Implements IDisposable
    Implements Core.IModelObject
    Implements Framework.DataModel.IHasIndex
    Implements Core.IMembershipItem
    Implements Core.IConnectable
    Implements ILinkSource

#Region "Construction and deletion"

    ''' <summary>
    ''' Owning collection, set only by the constructors and cleared by Dispose; Upstream and
    ''' Downstream start their parent walk from here, so they cannot be used once it is Nothing.
    ''' </summary>
    Private _Parent As EntryLinkSources

    Public ReadOnly Property Parent() As EntryLinkSources
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Hands out the same parent through the hierarchy interface, typed only as a generic model
    ''' object.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Set once in a constructor, either as the parent schema's "Source" child or copied from the
    ''' item being cloned, and later passed to the permission check in WriteText.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema

    ''' <summary>
    ''' Membership flag required by the collection interface; this class only initialises it to
    ''' False and never reads or changes it itself.
    ''' </summary>
    Public Property IsInCollection As Boolean = False Implements Core.IMembershipItem.IsInCollection


    ''' <summary>
    ''' Default construction applies schema defaults to every attribute and seeds one flow
    ''' collection.
    ''' </summary>
    Public Sub New(parentIn As EntryLinkSources)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds every field and child before any defaults are applied. Passing False leaves
    ''' attributes uninitialised and the flow list empty, which is what WriteXml relies on when a
    ''' source is filled from a Flows-bearing XML node rather than from defaults. The parent's
    ''' schema must have a "Source" child, or the lookup below fails.
    ''' </summary>
    Public Sub New(parentIn As EntryLinkSources, SetDefaults As Boolean)
        ' Context
        _Parent = parentIn
        ' Assigned before the fields are created, since each field below is given Me as its owner.
        Schema = _Parent.Schema.Children("Source")


        ' Attributes
        _AttIndex          = New DataTypes.ResultIntField(Me, "Index")
        _SourceType        = New SourceTypeProperty(Me, "SourceType")
        _SourceLink        = New MetaString(Me, "SourceLink")
        _SourceTrafficStream = New MetaString(Me, "SourceTrafficStream")
        _SourceUniformFlowName = New MetaString(Me, "SourceUniformFlowName")
        _SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
        _DestinationLink   = New MetaString(Me, "DestinationLink")
        _CruiseTime        = New DataTypes.DoubleField(Me, "CruiseTime")
        _CruiseSpeed       = New DataTypes.SpeedNode(Me, "CruiseSpeed")
        _FreeRunningSpeed  = New DataTypes.SpeedNode(Me, "FreeRunningSpeed")
        _StationaryTime    = New DataTypes.DoubleField(Me, "StationaryTime")
        _ProfileType       = New ProfileTypeSetting(Me, "ProfileType")

        ' Child item collections
        _Flowss           = New Core.TimeSegmentCollection(Of FlowCollection)(Me, "Flows")
        ' The two data groups are single nodes created here together with the flow list; unlike
        ' the list they are never replaced later, only filled in place.
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

        ' Child items
        _Netcon            = New EntryLinkSourceNetcon(Me, SetDefaults)

        ' Use the default values in the schema to fill in values
        If SetDefaults Then
            ' Attributes
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            ' Seeds exactly one flow collection, so a defaulted source starts with one flow entry,
            ' while one built with SetDefaults False has none until XML or AddChild supplies them.
            _Flowss.Add(New FlowCollection(Me, SetDefaults))
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceType)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceLink)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficStream)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceUniformFlowName)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficType)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DestinationLink)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseTime)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseSpeed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FreeRunningSpeed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ProfileType)
        End If

    End Sub

    ''' <summary>
    ''' Clone constructor: every field reuses the schema element of the matching field on
    ''' itemToClone but copies no values, and the flow list starts empty. Only the Netcon child
    ''' receives the whole original object. Merge follows this with AddChild to transfer the values.
    ''' </summary>
    Public Sub New(parentIn As EntryLinkSources, itemToClone As EntryLinkSourcesSource)
        ' Context
        _Parent = parentIn
        Schema = itemToClone.Schema

        ' Attributes
        _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        _SourceType = New SourceTypeProperty(Me, itemToClone._SourceType.Schema)
        _SourceLink        = New MetaString(Me, itemToClone._SourceLink.Schema)
        _SourceTrafficStream = New MetaString(Me, itemToClone._SourceTrafficStream.Schema)
        _SourceUniformFlowName = New MetaString(Me, itemToClone._SourceUniformFlowName.Schema)
        _SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
        _DestinationLink   = New MetaString(Me, itemToClone._DestinationLink.Schema)
        _CruiseTime = New DataTypes.DoubleField(Me, itemToClone._CruiseTime.Schema)
        _CruiseSpeed = New DataTypes.SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
        _FreeRunningSpeed = New DataTypes.SpeedNode(Me, itemToClone._FreeRunningSpeed.Schema)
        _StationaryTime = New DataTypes.DoubleField(Me, itemToClone._StationaryTime.Schema)
        _ProfileType = New ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)

        ' Child item collections
        _Flowss           = New Core.TimeSegmentCollection(Of FlowCollection)(Me, itemToClone._Flowss.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)

        ' Child items
        _Netcon = New EntryLinkSourceNetcon(Me, itemToClone._Netcon)

    End Sub


    ''' <summary>
    ''' Reports the flag set at the end of Dispose(Boolean).
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' Once True, later calls to Dispose skip the release block entirely.
    ''' </summary>
    Private _IsDisposed As Boolean = False

    ''' <summary>
    ''' Releases each attribute, the flow collections, both data groups and Netcon, then drops the
    ''' parent reference. A second call, or a call with bDisposing False, skips all of that; no
    ''' finaliser is declared in this class, so the False path is reached only through a subclass.
    ''' </summary>
    Protected Overridable Sub Dispose(bDisposing As Boolean)

        If Not IsDisposed AndAlso bDisposing Then
            ' Attributes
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

            ' Child item collections
            For Each Child As FlowCollection In _Flowss
                ' Children are disposed before the list is cleared, since after Clear they can no
                ' longer be reached from here.
                Child.Dispose()
            Next
            _Flowss.Clear()
            _Flowss = Nothing
            _AnalysisSetDataGroup.Dispose()
            _AnalysisSetDataGroup = Nothing
            _DemandSetDataGroup.Dispose()
            _DemandSetDataGroup = Nothing

            ' Child items
            _Netcon.Dispose()
            _Netcon = Nothing

            ' obsolete references
            _Parent = Nothing
        End If
        ' Set even when bDisposing is False, so IsDisposed can then report True while the fields
        ' are still held.
        _IsDisposed = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Finalisation is suppressed because the managed release has already run, following the
        ' standard IDisposable pattern.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Clone, assignment and compare methods"

    ''' <summary>
    ''' Produces a copy of this source under ChildParent: the clone constructor gives the new item
    ''' matching schemas, then AddChild copies values and rebuilds the flow list. ChildParent must
    ''' be an EntryLinkSources, otherwise the CType throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ChildParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parentIn As EntryLinkSources = CType(ChildParent, EntryLinkSources)
        Dim itemNew As New EntryLinkSourcesSource(parentIn, Me)
        itemNew.AddChild(Me)
        Return itemNew
    End Function

    ''' <summary>
    ''' Make this like the given Source.
    ''' </summary>
    Public Sub AddChild(toCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Throws if toCopy is not a EntryLinkSourcesSource.
        Dim source As EntryLinkSourcesSource = CType(toCopy, EntryLinkSourcesSource)
        ' Attributes are copied field by field through CopyFrom; Index is copied too, so the copy
        ' carries the same index as the original.
        _AttIndex.CopyFrom(source._AttIndex)
        _SourceType.CopyFrom(source._SourceType)
        _SourceLink.CopyFrom(source._SourceLink)
        _SourceTrafficStream.CopyFrom(source._SourceTrafficStream)
        _SourceUniformFlowName.CopyFrom(source._SourceUniformFlowName)
        _SourceTrafficType.CopyFrom(source._SourceTrafficType)
        _DestinationLink.CopyFrom(source._DestinationLink)
        _CruiseTime.CopyFrom(source._CruiseTime)
        _CruiseSpeed.CopyFrom(source._CruiseSpeed)
        _FreeRunningSpeed.CopyFrom(source._FreeRunningSpeed)
        _StationaryTime.CopyFrom(source._StationaryTime)
        _ProfileType.CopyFrom(source._ProfileType)
        ' Flow collections are replaced, not merged: the current list is emptied, so after the
        ' call the count equals the source's count, for example two source flows leave exactly two
        ' here.
        _Flowss.Clear()
        For Each itemFlows As FlowCollection In source._Flowss
            ' Merge(Me) returns a copy parented to this source, so the list holds new objects
            ' owned here rather than the source's own collections.
            _Flowss.Add(CType(itemFlows.Merge(Me), FlowCollection))
        Next
        ' Data groups and Netcon copy through AddChild on the existing instances, so the
        ' WithEvents subscriptions on these fields stay attached to the same objects.
        _AnalysisSetDataGroup.AddChild(source._AnalysisSetDataGroup)
        _DemandSetDataGroup.AddChild(source._DemandSetDataGroup)
        _Netcon.AddChild(source._Netcon)
    End Sub

    ''' <summary>
    ''' Read the contents of this object from the given XML node.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
        ' Read Attributes.
        Dim xnAttIndex As XmlNode = xmlNode.SelectSingleNode("@Index")
        ' Index is read from an XML attribute while every other value is a child element; any
        ' value whose node is absent keeps whatever it held before the call.
        If xnAttIndex IsNot Nothing Then
            _AttIndex.LoadFromXml(xnAttIndex)
        End If
        Dim xnSourceType As XmlNode = xmlNode.SelectSingleNode("SourceType")
        If xnSourceType IsNot Nothing Then
            _SourceType.LoadFromXml(xnSourceType)
        End If
        ' Meta string fields load through ReadXml and typed fields through LoadFromXml; each
        ' element name queried here must stay equal to the one WriteText emits for that field.
        Dim xnSourceLink As XmlNode = xmlNode.SelectSingleNode("SourceLink")
        If xnSourceLink IsNot Nothing Then
            _SourceLink.ReadXml(xnSourceLink)
        End If
        Dim xnSourceTrafficStream As XmlNode = xmlNode.SelectSingleNode("SourceTrafficStream")
        If xnSourceTrafficStream IsNot Nothing Then
            _SourceTrafficStream.ReadXml(xnSourceTrafficStream)
        End If
        Dim xnSourceUniformFlowName As XmlNode = xmlNode.SelectSingleNode("SourceUniformFlowName")
        If xnSourceUniformFlowName IsNot Nothing Then
            _SourceUniformFlowName.ReadXml(xnSourceUniformFlowName)
        End If
        Dim xnSourceTrafficType As XmlNode = xmlNode.SelectSingleNode("SourceTrafficType")
        If xnSourceTrafficType IsNot Nothing Then
            _SourceTrafficType.LoadFromXml(xnSourceTrafficType)
        End If
        Dim xnDestinationLink As XmlNode = xmlNode.SelectSingleNode("DestinationLink")
        If xnDestinationLink IsNot Nothing Then
            _DestinationLink.ReadXml(xnDestinationLink)
        End If
        Dim xnCruiseTime As XmlNode = xmlNode.SelectSingleNode("CruiseTime")
        If xnCruiseTime IsNot Nothing Then
            _CruiseTime.LoadFromXml(xnCruiseTime)
        End If
        Dim xnCruiseSpeed As XmlNode = xmlNode.SelectSingleNode("CruiseSpeed")
        If xnCruiseSpeed IsNot Nothing Then
            _CruiseSpeed.LoadFromXml(xnCruiseSpeed)
        End If
        Dim xnFreeRunningSpeed As XmlNode = xmlNode.SelectSingleNode("FreeRunningSpeed")
        If xnFreeRunningSpeed IsNot Nothing Then
            _FreeRunningSpeed.LoadFromXml(xnFreeRunningSpeed)
        End If
        Dim xnStationaryTime As XmlNode = xmlNode.SelectSingleNode("StationaryTime")
        If xnStationaryTime IsNot Nothing Then
            _StationaryTime.LoadFromXml(xnStationaryTime)
        End If
        Dim xnProfileType As XmlNode = xmlNode.SelectSingleNode("ProfileType")
        If xnProfileType IsNot Nothing Then
            _ProfileType.LoadFromXml(xnProfileType)
        End If

        ' Read ChildItems.
        _Flowss.Clear()
        ' Every Flows element is read in document order, each into a collection built without
        ' defaults so only the XML content fills it. With no Flows elements the list stays empty
        ' after the clear above.
        For Each xnFlows As XmlNode In xmlNode.SelectNodes("Flows")
            Dim itemFlows As New FlowCollection(Me, False)
            itemFlows.WriteXml(xnFlows)
            _Flowss.Add(itemFlows)
        Next
        ' SelectSingleNode picks elements by name, so the order of these reads does not have to
        ' follow the element order in the XML.
        Dim xnAnalysisSetDataGroup As XmlNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If xnAnalysisSetDataGroup IsNot Nothing Then
            _AnalysisSetDataGroup.ReadXml(xnAnalysisSetDataGroup)
        End If
        Dim xnDemandSetDataGroup As XmlNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
        If xnDemandSetDataGroup IsNot Nothing Then
            _DemandSetDataGroup.ReadXml(xnDemandSetDataGroup)
        End If
        Dim xnNetcon As XmlNode = xmlNode.SelectSingleNode("Netcon")
        If xnNetcon IsNot Nothing Then
            ' Netcon is loaded in place through its own WriteXml, given only the Netcon element,
            ' and is never recreated.
            _Netcon.WriteXml(xnNetcon)
        End If

    End Sub

    ''' <summary>
    ''' Write the contents of this object as XML text to the given stream.
    ''' </summary>
    Public Sub WriteText(streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
        ' No point in writing the object unless it is permitted.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then Return

        ' Reached only when the schema check passed; otherwise nothing is written, not even an
        ' empty Source element. Each value below becomes an empty element when its text is empty
        ' and is wrapped in tags otherwise, so the element is always present for WriteXml to find.
        Dim StrValue As String
        ' Write Attributes.
        streamWriter.Write("<Source")
        ' Index is written as an attribute on the opening tag to match the "@Index" lookup in
        ' WriteXml.
        streamWriter.Write(" Index=""" & _AttIndex.ToXmlValue() & """")
        streamWriter.WriteLine(">")
        ' Setting-type fields give their text through SaveToXml, meta strings through GetXmlText
        ' and numeric fields through ToXmlValue; all feed the same empty-or-wrapped rule.
        StrValue = _SourceType.SaveToXml()
        If StrValue = "" Then
            streamWriter.Write("<SourceType/>")
        Else
            streamWriter.Write("<SourceType>" & StrValue & "</SourceType>")
        End If
        StrValue = _SourceLink.GetXmlText()
        ' If GetXmlText returns L1 the output is <SourceLink>L1</SourceLink>; if it returns an
        ' empty string the output is <SourceLink/>.
        If StrValue = "" Then
            streamWriter.Write("<SourceLink/>")
        Else
            streamWriter.Write("<SourceLink>" & StrValue & "</SourceLink>")
        End If
        StrValue = _SourceTrafficStream.GetXmlText()
        If StrValue = "" Then
            streamWriter.Write("<SourceTrafficStream/>")
        Else
            streamWriter.Write("<SourceTrafficStream>" & StrValue & "</SourceTrafficStream>")
        End If
        StrValue = _SourceUniformFlowName.GetXmlText()
        If StrValue = "" Then
            streamWriter.Write("<SourceUniformFlowName/>")
        Else
            streamWriter.Write("<SourceUniformFlowName>" & StrValue & "</SourceUniformFlowName>")
        End If
        StrValue = _SourceTrafficType.SaveToXml()
        If StrValue = "" Then
            streamWriter.Write("<SourceTrafficType/>")
        Else
            streamWriter.Write("<SourceTrafficType>" & StrValue & "</SourceTrafficType>")
        End If
        StrValue = _DestinationLink.GetXmlText()
        If StrValue = "" Then
            streamWriter.Write("<DestinationLink/>")
        Else
            streamWriter.Write("<DestinationLink>" & StrValue & "</DestinationLink>")
        End If
        StrValue = _CruiseTime.ToXmlValue()
        If StrValue = "" Then
            streamWriter.Write("<CruiseTime/>")
        Else
            streamWriter.Write("<CruiseTime>" & StrValue & "</CruiseTime>")
        End If
        StrValue = _CruiseSpeed.ToXmlValue()
        If StrValue = "" Then
            streamWriter.Write("<CruiseSpeed/>")
        Else
            streamWriter.Write("<CruiseSpeed>" & StrValue & "</CruiseSpeed>")
        End If
        StrValue = _FreeRunningSpeed.ToXmlValue()
        If StrValue = "" Then
            streamWriter.Write("<FreeRunningSpeed/>")
        Else
            streamWriter.Write("<FreeRunningSpeed>" & StrValue & "</FreeRunningSpeed>")
        End If
        StrValue = _StationaryTime.ToXmlValue()
        If StrValue = "" Then
            streamWriter.Write("<StationaryTime/>")
        Else
            streamWriter.Write("<StationaryTime>" & StrValue & "</StationaryTime>")
        End If
        StrValue = _ProfileType.SaveToXml()
        If StrValue = "" Then
            streamWriter.Write("<ProfileType/>")
        Else
            streamWriter.Write("<ProfileType>" & StrValue & "</ProfileType>")
        End If

        ' Write ChildItems.
        For Each CurrentChildItem As FlowCollection In _Flowss
            ' Each flow collection writes its own text; WriteXml expects these back as repeated
            ' Flows elements.
            CurrentChildItem.WriteText(streamWriter)
        Next
        StrValue = _AnalysisSetDataGroup.GetXmlText()
        If StrValue = "" Then
            streamWriter.Write("<AnalysisSetDataGroup/>")
        Else
            streamWriter.Write("<AnalysisSetDataGroup>" & StrValue & "</AnalysisSetDataGroup>")
        End If
        StrValue = _DemandSetDataGroup.GetXmlText()
        If StrValue = "" Then
            streamWriter.Write("<DemandSetDataGroup/>")
        Else
            streamWriter.Write("<DemandSetDataGroup>" & StrValue & "</DemandSetDataGroup>")
        End If
        ' Netcon writes itself straight to the stream, whereas the data groups above return text
        ' that this method wraps in their element tags.
        _Netcon.WriteText(streamWriter)

        ' Only the opening and closing tags end with a line break; the child elements between them
        ' are written on one line.
        streamWriter.WriteLine("</Source>")

    End Sub

#End Region

#Region "Events (obsolete)"

    ''' <summary>
    ''' Single event through which this source re-raises any change reported by its fields and
    ''' children.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' The Handles clause binds to the WithEvents fields, so setting a field to Nothing in Dispose
    ''' also drops its subscription. The original sender item and arguments are passed on unchanged
    ''' rather than replaced by Me.
    ''' </summary>
    Private Sub DataChanged_Attribute(item As Core.IHierarchyNode, args As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _SourceType.DataChangedEvent, _SourceLink.DataChangedEvent, _SourceTrafficStream.DataChangedEvent, _SourceUniformFlowName.DataChangedEvent, _SourceTrafficType.DataChangedEvent, _DestinationLink.DataChangedEvent, _CruiseTime.DataChangedEvent, _CruiseSpeed.DataChangedEvent, _FreeRunningSpeed.DataChangedEvent, _StationaryTime.DataChangedEvent, _ProfileType.DataChangedEvent, _Flowss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent, _Netcon.DataChangedEvent
        RaiseEvent DataChangedEvent(item, args)
    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Record the index number of this source.  This enables us to distinguish
    ''' between links with two or more sources.
    ''' </summary>
    Private WithEvents _AttIndex As DataTypes.ResultIntField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property
    ''' <summary>
    ''' This is the way this Source was defined.
    ''' </summary>
    Private WithEvents _SourceType As SourceTypeProperty
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceType() As SourceTypeProperty Implements ILinkSource.SourceType
        Get
            Return _SourceType
        End Get
    End Property
    ''' <summary>
    ''' The source link.
    ''' </summary>
    Private WithEvents _SourceLink As MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceLink() As MetaString Implements ILinkSource.SourceLink
        Get
            Return _SourceLink
        End Get
    End Property
    ''' <summary>
    ''' In TRIS, this links by name to a Traffic Stream in TRIP.
    ''' </summary>
    Private WithEvents _SourceTrafficStream As MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceTrafficStream() As MetaString Implements ILinkSource.SourceTrafficStream
        Get
            Return _SourceTrafficStream
        End Get
    End Property
    ''' <summary>
    ''' In TRIS, this links by name to a Uniform Flow in TRIP.
    ''' </summary>
    Private WithEvents _SourceUniformFlowName As MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceUniformFlowName() As MetaString Implements ILinkSource.SourceUniformFlowName
        Get
            Return _SourceUniformFlowName
        End Get
    End Property
    ''' <summary>
    ''' The type of source: input or output.
    ''' </summary>
    Private WithEvents _SourceTrafficType As MetaEnumerationSourceTrafficType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceTrafficType() As MetaEnumerationSourceTrafficType Implements ILinkSource.SourceTrafficType
        Get
            Return _SourceTrafficType
        End Get
    End Property
    ''' <summary>
    ''' Destination link name, loaded, copied and serialised the same way as SourceLink, under the
    ''' DestinationLink element.
    ''' </summary>
    Private WithEvents _DestinationLink As MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DestinationLink() As MetaString Implements ILinkSource.DestinationLink
        Get
            Return _DestinationLink
        End Get
    End Property
    ''' <summary>
    ''' In TRIS, this is loaded from the Journey tables in TRIP. This value is
    ''' weighted by flow to allow for the existence of multiple Linkbands that use
    ''' the same Link band.
    ''' </summary>
    Private WithEvents _CruiseTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CruiseTime() As DataTypes.DoubleField Implements ILinkSource.CruiseTime
        Get
            Return _CruiseTime
        End Get
    End Property
    ''' <summary>
    ''' In TRANSYT, this value is calculated from the fixed and parametric cruise
    ''' time and the cruise distance. In TRIS, this value is weighted by flow and
    ''' can be loaded from TRIP.
    ''' </summary>
    Private WithEvents _CruiseSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CruiseSpeed() As DataTypes.SpeedNode Implements ILinkSource.CruiseSpeed
        Get
            Return _CruiseSpeed
        End Get
    End Property
    ''' <summary>
    ''' Second speed node, loaded, copied and written in the same way as CruiseSpeed, under the
    ''' FreeRunningSpeed element.
    ''' </summary>
    Private WithEvents _FreeRunningSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FreeRunningSpeed() As DataTypes.SpeedNode Implements ILinkSource.FreeRunningSpeed
        Get
            Return _FreeRunningSpeed
        End Get
    End Property
    ''' <summary>
    ''' Stationary time is the time required stationary at a normal junction during
    ''' a red light.
    ''' </summary>
    Private WithEvents _StationaryTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StationaryTime() As DataTypes.DoubleField Implements ILinkSource.StationaryTime
        Get
            Return _StationaryTime
        End Get
    End Property
    ''' <summary>
    ''' Profile type used for TRANSYT output.
    ''' </summary>
    Private WithEvents _ProfileType As ProfileTypeSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProfileType() As ProfileTypeSetting Implements ILinkSource.ProfileType
        Get
            Return _ProfileType
        End Get
    End Property

#End Region

#Region "Child item collections"

    ''' <summary>
    ''' This is one or zero Flowss.
    ''' </summary>
    Private WithEvents _Flowss As Core.TimeSegmentCollection(Of FlowCollection)
    ''' <summary>
    ''' Returns the same list object as Flowss, typed for ILinkSource callers as an enumerable of
    ''' flow inputs.
    ''' </summary>
    Private ReadOnly Property ILinkSource_Flows As Core.ISchemaEnumerable(Of IFlowInput) Implements ILinkSource.Flows
        Get
            Return _Flowss
        End Get
    End Property
    ''' <summary>
    ''' Public view of the flow list; it is the only member whose CollectionItem attribute has True
    ''' as the second argument, and it is also the only member holding a list.
    ''' </summary>
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Flowss As Core.ITimeSegmentList(Of FlowCollection)
        Get
            Return _Flowss
        End Get
    End Property
    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements ILinkSource.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode Implements ILinkSource.DemandSetDataGroup
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

#End Region

#Region "Child items"

    ''' <summary>
    ''' This is zero or one Netcon objects.
    ''' </summary>
    Private WithEvents _Netcon As EntryLinkSourceNetcon
    ''' <summary>
    ''' Geometry view of Netcon for the link-source interface; the public Netcon property returns
    ''' the same object with its concrete type.
    ''' </summary>
    Private ReadOnly Property ILinkSource_Netcon As ILinkGeometry Implements ILinkSource.Netcon
        Get
            Return _Netcon
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Netcon As EntryLinkSourceNetcon
        Get
            Return _Netcon
        End Get
    End Property


#End Region

#Region "Functions"

    ''' <summary>
    ''' Default property, so indexing the source directly returns the flow collection at that
    ''' position in Flowss.
    ''' </summary>
    Default Public ReadOnly Property getFlowsObj(index As Integer) As FlowCollection
        Get
            Return Flowss(index)
        End Get
    End Property

    ''' <summary>
    ''' Looks this source up in the connection cache found seven parent levels above. A source with
    ''' no recorded downstream item returns Nothing instead of failing on the dictionary lookup, at
    ''' the cost of checking the key before reading it. Every link in that parent chain must be set.
    ''' </summary>
    Public ReadOnly Property Downstream As Framework.DataModel.IisConnectableObject Implements Core.IConnectable.Downstream
        Get
            If Not Parent.Parent.Parent.Parent.Parent.Parent.Parent.cache.DownstreamItem.ContainsKey(Me) Then
                Return Nothing
            End If
            Return Parent.Parent.Parent.Parent.Parent.Parent.Parent.cache.DownstreamItem(Me)
        End Get
    End Property
    ''' <summary>
    ''' Mirrors Downstream using the cache's upstream map; the same seven-level parent walk and
    ''' Nothing-when-missing rule apply.
    ''' </summary>
    Public ReadOnly Property Upstream As Framework.DataModel.IisConnectableObject Implements Core.IConnectable.Upstream
        Get
            If Not Parent.Parent.Parent.Parent.Parent.Parent.Parent.cache.UpstreamItem.ContainsKey(Me) Then
                Return Nothing
            End If
            Return Parent.Parent.Parent.Parent.Parent.Parent.Parent.cache.UpstreamItem(Me)
        End Get
    End Property


#End Region

End Class

End Namespace
