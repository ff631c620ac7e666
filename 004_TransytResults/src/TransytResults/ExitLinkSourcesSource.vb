' Holds one source record for an exit link in the results model. It keeps a fixed set of typed
' child fields, a time-segmented list of FlowSet children and a Netcon settings object. An
' instance is built from the parent's schema, with or without defaults, or as a copy that reuses
' another instance's schemas; Merge pairs that copy constructor with AddChild to copy values under
' a new parent. WriteXml loads values from an XML node, and WriteText writes them back as XML
' text. Change events from every child are re-raised through one handler, and Upstream and
' Downstream look this object up in a cache reached seven parent levels up.
Option Explicit On
Option Strict On

Imports TRANSYTDataModel.TRANSYTData
Imports Core

Namespace TransytResults
''' <summary>
''' ILinkSource is met mostly through the public typed properties. Flows and Netcon are the
''' exception: private members expose those same fields under the interface's types, while Flowss
''' and Netcon stay public with their concrete types.
''' </summary>
Public Class ExitLinkSourcesSource : Implements IModelObject, Framework.DataModel.IHasIndex, IMembershipItem, IConnectable, ILinkSource

    ''' <summary>
    ''' This is the owning collection and the first step of the parent chain that Upstream and
    ''' Downstream walk. Dispose sets it to Nothing.
    ''' </summary>
    Private myParent As ExitLinkSources
#Region "ctor"
    ''' <summary>
    ''' Always applies defaults, so Flowss starts with one default FlowSet.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkSources)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' Pass False when values will be loaded right after, as WriteXml does for each FlowSet. The
    ''' fields are then created but left uninitialised, and Flowss stays empty.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkSources, ByVal SetDefaults As Boolean)
        MyBase.New()

        myParent = parentIn
        ' The schema element is always the "Source" child of the parent's schema. The name strings
        ' given to the fields below match the element names that WriteXml reads and WriteText
        ' writes, except _Flowss, which uses "Flows".
        mySchema = myParent.Schema.Children.Item("Source")
        _AttIndex = New DataTypes.ResultIntField(Me, "Index")
        _SourceType = New SourceTypeProperty(Me, "SourceType")
        _SourceLink = New Framework.DataModel.Types.MetaString(Me, "SourceLink")
        _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, "SourceTrafficStream")
        _SourceUniformFlowName = New Framework.DataModel.Types.MetaString(Me, "SourceUniformFlowName")
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
        _DestinationLink = New Framework.DataModel.Types.MetaString(Me, "DestinationLink")
        _CruiseTime = New DataTypes.DoubleField(Me, "CruiseTime")
        _CruiseSpeed = New DataTypes.SpeedNode(Me, "CruiseSpeed")
        _FreeRunningSpeed = New DataTypes.SpeedNode(Me, "FreeRunningSpeed")
        _StationaryTime = New DataTypes.DoubleField(Me, "StationaryTime")
        _ProfileType = New ProfileTypeSetting(Me, "ProfileType")
        ' Created empty. It gets items only from the default branch below, from AddChild, or from
        ' WriteXml.
        _Flowss = New TimeSegmentCollection(Of FlowSet)(Me, "Flows")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        ' Netcon receives the SetDefaults flag itself rather than going through InitializeFieldValue
        ' below.
        _Netcon = New NetconSettings(Me, SetDefaults)

        ' The two data groups are never passed to InitializeFieldValue. Only the indexed and
        ' scalar fields are initialised, plus one default FlowSet that is itself built with
        ' SetDefaults.
        If Setdefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            _Flowss.Add(New FlowSet(Me, SetDefaults))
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
    ''' Copy constructor that takes its own schema and each field's schema from itemToClone but
    ''' copies no field values. Flowss starts empty. Merge fills in the values afterwards through
    ''' AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As ExitLinkSources, ByVal itemToClone As ExitLinkSourcesSource)
        MyBase.New()

        myParent = parentIn
        mySchema = itemToClone.Schema
        _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        _SourceType = New SourceTypeProperty(Me, itemToClone._SourceType.Schema)
        _SourceLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceLink.Schema)
        _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceTrafficStream.Schema)
        _SourceUniformFlowName = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceUniformFlowName.Schema)
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
        _DestinationLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._DestinationLink.Schema)
        _CruiseTime = New DataTypes.DoubleField(Me, itemToClone._CruiseTime.Schema)
        _CruiseSpeed = New DataTypes.SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
        _FreeRunningSpeed = New DataTypes.SpeedNode(Me, itemToClone._FreeRunningSpeed.Schema)
        _StationaryTime = New DataTypes.DoubleField(Me, itemToClone._StationaryTime.Schema)
        _ProfileType = New ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)
        _Flowss = New TimeSegmentCollection(Of FlowSet)(Me, itemToClone._Flowss.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        ' Netcon alone is built from the other item's settings object rather than from its schema.
        ' AddChild still merges Netcon again afterwards.
        _Netcon = New NetconSettings(Me, itemToClone._Netcon)
    End Sub

#End Region

#Region "Dispose"

    ''' <summary>
    ''' Becomes True at the end of Dispose(Boolean) on both the managed and the finalizer path, so a
    ''' second call does nothing.
    ''' </summary>
    Private _Disposed As Boolean
    ''' <returns>
    ''' True if this object has been disposed
    ''' </returns>
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _Disposed
        End Get
    End Property
    ''' <summary>
    ''' Dispose of this object
    ''' </summary>
    ''' <param name="disposing">
    ''' If True, this is being called by Dispose()
    ''' </param>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        'Tidy up managed code here
        If Not Me._Disposed Then
            ' When disposing is False, the child fields are left alone but the object is still
            ' marked disposed below.
            If disposing Then
                ' Each child is disposed and its reference set to Nothing. For these WithEvents
                ' fields, setting Nothing also unhooks OnChildDataChanged. Every property getter
                ' returns Nothing afterwards.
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
                ' Each FlowSet is disposed while still in the list, then the list is cleared and
                ' released.
                For Each element As FlowSet In _Flowss
                    element.Dispose()
                Next
                _Flowss.Clear()
                _Flowss = Nothing
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing
                _DemandSetDataGroup.Dispose()
                _DemandSetDataGroup = Nothing
                _Netcon.Dispose()
                _Netcon = Nothing

                ' With the parent cleared, the parent chain used by Upstream and Downstream ends
                ' here, so those properties throw NullReferenceException on a disposed item.
                myParent = Nothing
            End If
        End If
        _Disposed = True
    End Sub
    ''' <summary>
    ''' Dispose of this object
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' This is the standard pattern: the managed release happens here, so finalisation is
        ' suppressed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Clone"

    ''' <summary>
    ''' Builds a new item under parentIn that shares this item's schemas, then copies this item's
    ''' values into it through AddChild. This item is left unchanged. DirectCast throws
    ''' InvalidCastException unless parentIn is an ExitLinkSources.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newClass As New ExitLinkSourcesSource(DirectCast(parentIn, ExitLinkSources), Me)
        newClass.AddChild(Me)
        Return newClass
    End Function
    ''' <summary>
    ''' Overwrites this item's values with those of other, which must be a ExitLinkSourcesSource or the cast
    ''' throws.
    ''' </summary>
    Public Sub AddChild(ByVal other As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Throws InvalidCastException unless other is an ExitLinkSourcesSource.
        Dim otherClass As ExitLinkSourcesSource = DirectCast(other, ExitLinkSourcesSource)

        ' Scalar fields use CopyFrom on the existing child objects, so the field objects and their
        ' event hooks stay the same.
        _AttIndex.CopyFrom(otherClass._AttIndex)
        _SourceType.CopyFrom(otherClass._SourceType)
        _SourceLink.CopyFrom(otherClass._SourceLink)
        _SourceTrafficStream.CopyFrom(otherClass._SourceTrafficStream)
        _SourceUniformFlowName.CopyFrom(otherClass._SourceUniformFlowName)
        _SourceTrafficType.CopyFrom(otherClass._SourceTrafficType)
        _DestinationLink.CopyFrom(otherClass._DestinationLink)
        _CruiseTime.CopyFrom(otherClass._CruiseTime)
        _CruiseSpeed.CopyFrom(otherClass._CruiseSpeed)
        _FreeRunningSpeed.CopyFrom(otherClass._FreeRunningSpeed)
        _StationaryTime.CopyFrom(otherClass._StationaryTime)
        _ProfileType.CopyFrom(otherClass._ProfileType)
        ' The flow list is replaced, not merged. If other has three FlowSets and this item has
        ' one, this item ends up with three new FlowSets, each created by Merge with Me as its
        ' parent.
        _Flowss.Clear()
        For Each otherChild As FlowSet In otherClass._Flowss
            _Flowss.Add(DirectCast(otherChild.Merge(Me), FlowSet))
        Next
        ' The data groups and Netcon merge through their own AddChild, so their classes decide
        ' what gets replaced.
        _AnalysisSetDataGroup.AddChild(otherClass._AnalysisSetDataGroup)
        _DemandSetDataGroup.AddChild(otherClass._DemandSetDataGroup)
        _Netcon.AddChild(otherClass._Netcon)
    End Sub

#End Region

#Region "Xml"

    ''' <summary>
    ''' Despite its name, this loads values from xmlNode. Index comes from the attribute, and the
    ''' other fields come from child elements of matching names. A missing element leaves that
    ''' field's current value untouched.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
        Dim targetNode As System.Xml.XmlNode

        ' The XPath "@Index" selects the Index attribute of xmlNode, matching the attribute that
        ' WriteText writes.
        targetNode = xmlNode.SelectSingleNode("@Index")
        If targetNode IsNot Nothing Then
            _AttIndex.LoadFromXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("SourceType")
        If targetNode IsNot Nothing Then
            _SourceType.LoadFromXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("SourceLink")
        If targetNode IsNot Nothing Then
            ' MetaString fields load through ReadXml, while the other field types use LoadFromXml;
            ' both calls get the matched element.
            _SourceLink.ReadXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("SourceTrafficStream")
        If targetNode IsNot Nothing Then
            _SourceTrafficStream.ReadXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("SourceUniformFlowName")
        If targetNode IsNot Nothing Then
            _SourceUniformFlowName.ReadXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("SourceTrafficType")
        If targetNode IsNot Nothing Then
            _SourceTrafficType.LoadFromXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("DestinationLink")
        If targetNode IsNot Nothing Then
            _DestinationLink.ReadXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("CruiseTime")
        If targetNode IsNot Nothing Then
            _CruiseTime.LoadFromXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("CruiseSpeed")
        If targetNode IsNot Nothing Then
            _CruiseSpeed.LoadFromXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("FreeRunningSpeed")
        If targetNode IsNot Nothing Then
            _FreeRunningSpeed.LoadFromXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("StationaryTime")
        If targetNode IsNot Nothing Then
            _StationaryTime.LoadFromXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("ProfileType")
        If targetNode IsNot Nothing Then
            _ProfileType.LoadFromXml(targetNode)
        End If
        ' Unlike the other fields, the flow list is always cleared, even when no Flows element
        ' exists. Two Flows elements give two FlowSets, in document order, and none gives an empty
        ' list.
        _Flowss.Clear()
        For Each nodeData As System.Xml.XmlNode In xmlNode.SelectNodes("Flows")
            ' Built without defaults so that the values loaded next are the only ones set.
            Dim newData As New FlowSet(Me, False)
            newData.WriteXml(nodeData)
            _Flowss.Add(newData)
        Next
        targetNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If targetNode IsNot Nothing Then
            _AnalysisSetDataGroup.ReadXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("DemandSetDataGroup")
        If targetNode IsNot Nothing Then
            _DemandSetDataGroup.ReadXml(targetNode)
        End If
        targetNode = xmlNode.SelectSingleNode("Netcon")
        If targetNode IsNot Nothing Then
            ' Netcon loads itself from its element through its own WriteXml.
            _Netcon.WriteXml(targetNode)
        End If
    End Sub
    ''' <summary>
    ''' If PermittedTrafficChecker rejects this schema, nothing at all is written, not even an empty
    ''' element. Otherwise it writes a Source element with the Index attribute, then each field in a
    ''' fixed order.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        Dim innerText As String
        If PermittedTrafficChecker.IsSchemaPermitted(Me, mySchema) Then

            streamWriter.Write("<Source")
            streamWriter.Write(" Index=""")
            streamWriter.Write(_AttIndex.ToXmlValue())
            streamWriter.Write("""")
            ' Only the opening tag ends the line. The field elements after it are written with
            ' Write, so they run together on one line up to the FlowSet output.
            streamWriter.WriteLine(">")
            innerText = _SourceType.SaveToXml()
            ' An empty value gives a self-closing tag. For example, CruiseTime with ToXmlValue ""
            ' writes <CruiseTime/>, while "12.5" writes <CruiseTime>12.5</CruiseTime>. The same
            ' rule applies to every field below.
            If innerText = "" Then
                streamWriter.Write("<SourceType/>")
            Else
                streamWriter.Write("<SourceType>" & innerText & "</SourceType>")
            End If
            innerText = _SourceLink.GetXmlText()
            If innerText = "" Then
                streamWriter.Write("<SourceLink/>")
            Else
                streamWriter.Write("<SourceLink>" & innerText & "</SourceLink>")
            End If
            innerText = _SourceTrafficStream.GetXmlText()
            If innerText = "" Then
                streamWriter.Write("<SourceTrafficStream/>")
            Else
                streamWriter.Write("<SourceTrafficStream>" & innerText & "</SourceTrafficStream>")
            End If
            innerText = _SourceUniformFlowName.GetXmlText()
            If innerText = "" Then
                streamWriter.Write("<SourceUniformFlowName/>")
            Else
                streamWriter.Write("<SourceUniformFlowName>" & innerText & "</SourceUniformFlowName>")
            End If
            innerText = _SourceTrafficType.SaveToXml()
            If innerText = "" Then
                streamWriter.Write("<SourceTrafficType/>")
            Else
                streamWriter.Write("<SourceTrafficType>" & innerText & "</SourceTrafficType>")
            End If
            innerText = _DestinationLink.GetXmlText()
            If innerText = "" Then
                streamWriter.Write("<DestinationLink/>")
            Else
                streamWriter.Write("<DestinationLink>" & innerText & "</DestinationLink>")
            End If
            innerText = _CruiseTime.ToXmlValue()
            If innerText = "" Then
                streamWriter.Write("<CruiseTime/>")
            Else
                streamWriter.Write("<CruiseTime>" & innerText & "</CruiseTime>")
            End If
            innerText = _CruiseSpeed.ToXmlValue()
            If innerText = "" Then
                streamWriter.Write("<CruiseSpeed/>")
            Else
                streamWriter.Write("<CruiseSpeed>" & innerText & "</CruiseSpeed>")
            End If
            innerText = _FreeRunningSpeed.ToXmlValue()
            If innerText = "" Then
                streamWriter.Write("<FreeRunningSpeed/>")
            Else
                streamWriter.Write("<FreeRunningSpeed>" & innerText & "</FreeRunningSpeed>")
            End If
            innerText = _StationaryTime.ToXmlValue()
            If innerText = "" Then
                streamWriter.Write("<StationaryTime/>")
            Else
                streamWriter.Write("<StationaryTime>" & innerText & "</StationaryTime>")
            End If
            innerText = _ProfileType.SaveToXml()
            If innerText = "" Then
                streamWriter.Write("<ProfileType/>")
            Else
                streamWriter.Write("<ProfileType>" & innerText & "</ProfileType>")
            End If
            ' Each FlowSet writes its own element. An empty list writes nothing here, whereas each
            ' scalar field always writes at least an empty tag, and WriteXml then reloads an empty
            ' list.
            For Each element As FlowSet In _Flowss
                element.WriteText(streamWriter)
            Next
            innerText = _AnalysisSetDataGroup.GetXmlText()
            If innerText = "" Then
                streamWriter.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter.Write("<AnalysisSetDataGroup>" & innerText & "</AnalysisSetDataGroup>")
            End If
            innerText = _DemandSetDataGroup.GetXmlText()
            If innerText = "" Then
                streamWriter.Write("<DemandSetDataGroup/>")
            Else
                streamWriter.Write("<DemandSetDataGroup>" & innerText & "</DemandSetDataGroup>")
            End If
            ' Netcon writes its own element, with no empty-tag fallback here. The closing tag ends
            ' the line.
            _Netcon.WriteText(streamWriter)
            streamWriter.WriteLine("</Source>")
        End If
    End Sub

#End Region

#Region "Instance Data"
    ''' <summary>
    ''' Raised by OnChildDataChanged whenever any child field or collection reports a change.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    Public ReadOnly Property Parent() As ExitLinkSources
        Get
            Return myParent
        End Get
    End Property
    ''' <summary>
    ''' Gives the same object as Parent, typed as IModelObject for the hierarchy interface.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return myParent
        End Get
    End Property
#End Region

#Region "Schema"

    ''' <summary>
    ''' Assigned only in the constructors, either from the parent's schema or from the cloned item.
    ''' </summary>
    Private ReadOnly mySchema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IModelObject.Schema
        Get
            Return mySchema
        End Get
    End Property
#End Region

#Region "isInCollection"

    ''' <summary>
    ''' Only stores the flag for whatever owns the item; nothing in this class reads it. It starts
    ''' False.
    ''' </summary>
    Private _IsInCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return _IsInCollection
        End Get
        Set(ByVal Value As Boolean)
            _IsInCollection = Value
        End Set
    End Property
#End Region

#Region "_AttIndex"
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on OnChildDataChanged subscribes to this
    ''' field's DataChangedEvent. The same holds for every WithEvents field below.
    ''' </summary>
    Private WithEvents _AttIndex As DataTypes.ResultIntField
    <CollectionItem(True, False)> Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property
#End Region
#Region "_SourceType"
    Private WithEvents _SourceType As SourceTypeProperty
    <CollectionItem(True, False)> Public ReadOnly Property SourceType() As SourceTypeProperty Implements ILinkSource.SourceType
        Get
            Return _SourceType
        End Get
    End Property
#End Region
#Region "_SourceLink"
    Private WithEvents _SourceLink As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> Public ReadOnly Property SourceLink() As Framework.DataModel.Types.MetaString Implements ILinkSource.SourceLink
        Get
            Return _SourceLink
        End Get
    End Property
#End Region
#Region "_SourceTrafficStream"
    Private WithEvents _SourceTrafficStream As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> Public ReadOnly Property SourceTrafficStream() As Framework.DataModel.Types.MetaString Implements ILinkSource.SourceTrafficStream
        Get
            Return _SourceTrafficStream
        End Get
    End Property
#End Region
#Region "_SourceUniformFlowName"
    Private WithEvents _SourceUniformFlowName As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> Public ReadOnly Property SourceUniformFlowName() As Framework.DataModel.Types.MetaString Implements ILinkSource.SourceUniformFlowName
        Get
            Return _SourceUniformFlowName
        End Get
    End Property
#End Region
#Region "_SourceTrafficType"
    Private WithEvents _SourceTrafficType As MetaEnumerationSourceTrafficType
    <CollectionItem(True, False)> Public ReadOnly Property SourceTrafficType() As MetaEnumerationSourceTrafficType Implements ILinkSource.SourceTrafficType
        Get
            Return _SourceTrafficType
        End Get
    End Property
#End Region
#Region "_DestinationLink"
    Private WithEvents _DestinationLink As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> Public ReadOnly Property DestinationLink() As Framework.DataModel.Types.MetaString Implements ILinkSource.DestinationLink
        Get
            Return _DestinationLink
        End Get
    End Property
#End Region
#Region "_CruiseTime"
    Private WithEvents _CruiseTime As DataTypes.DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property CruiseTime() As DataTypes.DoubleField Implements ILinkSource.CruiseTime
        Get
            Return _CruiseTime
        End Get
    End Property
#End Region
#Region "_CruiseSpeed"
    Private WithEvents _CruiseSpeed As DataTypes.SpeedNode
    <CollectionItem(True, False)> Public ReadOnly Property CruiseSpeed() As DataTypes.SpeedNode Implements ILinkSource.CruiseSpeed
        Get
            Return _CruiseSpeed
        End Get
    End Property
#End Region
#Region "_FreeRunningSpeed"
    Private WithEvents _FreeRunningSpeed As DataTypes.SpeedNode
    <CollectionItem(True, False)> Public ReadOnly Property FreeRunningSpeed() As DataTypes.SpeedNode Implements ILinkSource.FreeRunningSpeed
        Get
            Return _FreeRunningSpeed
        End Get
    End Property
#End Region
#Region "_StationaryTime"
    Private WithEvents _StationaryTime As DataTypes.DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property StationaryTime() As DataTypes.DoubleField Implements ILinkSource.StationaryTime
        Get
            Return _StationaryTime
        End Get
    End Property
#End Region
#Region "_ProfileType"
    Private WithEvents _ProfileType As ProfileTypeSetting
    <CollectionItem(True, False)> Public ReadOnly Property ProfileType() As ProfileTypeSetting Implements ILinkSource.ProfileType
        Get
            Return _ProfileType
        End Get
    End Property
#End Region
#Region "_Flowss"
    Private WithEvents _Flowss As TimeSegmentCollection(Of FlowSet)
    ''' <summary>
    ''' Returns _Flowss under the interface's element type, IFlowInput.
    ''' </summary>
    Private ReadOnly Property ILinkSource_Flows() As ISchemaEnumerable(Of IFlowInput) Implements TRANSYTDataModel.TRANSYTData.ILinkSource.Flows
        Get
            Return _Flowss
        End Get
    End Property
    ''' <summary>
    ''' The only property marked CollectionItem(True, True), and the one typed as ITimeSegmentList
    ''' rather than as the concrete collection.
    ''' </summary>
    <CollectionItem(True, True)> Public ReadOnly Property Flowss() As ITimeSegmentList(Of FlowSet)
        Get
            Return _Flowss
        End Get
    End Property
#End Region
#Region "_AnalysisSetDataGroup"
    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements ILinkSource.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
#End Region
#Region "_DemandSetDataGroup"
    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <CollectionItem(True, False)> Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode Implements ILinkSource.DemandSetDataGroup
        Get
            Return _DemandSetDataGroup
        End Get
    End Property
#End Region
#Region "_Netcon"
    Private WithEvents _Netcon As NetconSettings
    ''' <summary>
    ''' Returns _Netcon under the interface's ILinkGeometry type. The public Netcon property below
    ''' returns it as NetconSettings.
    ''' </summary>
    Private ReadOnly Property ILinkSource_Netcon() As ILinkGeometry Implements TRANSYTDataModel.TRANSYTData.ILinkSource.Netcon
        Get
            Return _Netcon
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property Netcon() As NetconSettings
        Get
            Return _Netcon
        End Get
    End Property
#End Region

    ''' <summary>
    ''' One handler serves all sixteen WithEvents children and passes the original sender on, so
    ''' listeners see the child that changed rather than this item. A new WithEvents field needs its
    ''' event added to this Handles list.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _SourceType.DataChangedEvent, _SourceLink.DataChangedEvent, _SourceTrafficStream.DataChangedEvent, _SourceUniformFlowName.DataChangedEvent, _SourceTrafficType.DataChangedEvent, _DestinationLink.DataChangedEvent, _CruiseTime.DataChangedEvent, _CruiseSpeed.DataChangedEvent, _FreeRunningSpeed.DataChangedEvent, _StationaryTime.DataChangedEvent, _ProfileType.DataChangedEvent, _Flowss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent, _Netcon.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Walks seven Parent levels to reach the object that owns the cache, then looks this item up
    ''' as a key. If this item has no entry, it returns Nothing instead of letting the dictionary
    ''' indexer throw. Every parent in the chain must be set, or a NullReferenceException follows.
    ''' </summary>
    Public ReadOnly Property Downstream() As Framework.DataModel.IisConnectableObject Implements IConnectable.Downstream
        Get
            If Not (Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.cache.DownstreamItem.ContainsKey(Me)) Then
                Return Nothing
            End If
            Return Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.cache.DownstreamItem(Me)
        End Get
    End Property
    ''' <summary>
    ''' Mirrors Downstream but reads the cache's UpstreamItem map, with the same seven-level walk
    ''' and the same Nothing result when this item has no entry.
    ''' </summary>
    Public ReadOnly Property Upstream() As Framework.DataModel.IisConnectableObject Implements IConnectable.Upstream
        Get
            If Not (Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.cache.UpstreamItem.ContainsKey(Me)) Then
                Return Nothing
            End If
            Return Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.cache.UpstreamItem(Me)
        End Get
    End Property
    ''' <summary>
    ''' The default property, so item(i) is shorthand for Flowss(i). The index goes to the list
    ''' unchanged, and the list decides how it is checked.
    ''' </summary>
    Default Public ReadOnly Property getFlowsObj(ByVal int As Integer) As FlowSet
        Get
            Return Flowss(int)
        End Get
    End Property
End Class
End Namespace
