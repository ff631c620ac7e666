' Holds one source of a path segment as a node in a schema-driven data tree: fourteen value items,
' one Netcon section and a list of flows per time segment, reachable both through its own
' properties and through the ILinkSource interface. Leaves with LeafNames and Nodes with NodeNames
' pair each child with its XML name by position, and loading, copying, text output and disposal
' all walk those arrays in the same order. Index is handled differently from the other values: its
' name starts with "@", so it is read from an XML attribute and written as an attribute on the
' Source start tag. Change events from the children and from the flows list are passed upward
' unchanged.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One source of a path segment: where its traffic comes from, its cruise settings, flows per time
''' segment and drawing.
''' </summary>
Public Class PathSegmentsPathSegmentSourcesSource
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Framework.DataModel.IHasIndex, ILinkSource

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set only by the constructors and set to Nothing by Dispose, so Parent returns Nothing once
    ''' the source is disposed.
    ''' </summary>
    Private _Parent As PathSegmentsPathSegmentSources
    Public ReadOnly Property Parent As PathSegmentsPathSegmentSources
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
    ''' <summary>
    ''' Nothing in this class sets this flag; its value comes from outside.
    ''' </summary>
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceType As TransytResults.SourceTypeProperty Implements ILinkSource.SourceType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceLink As Framework.DataModel.Types.MetaString Implements ILinkSource.SourceLink
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceTrafficStream As Framework.DataModel.Types.MetaString Implements ILinkSource.SourceTrafficStream
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceUniformFlowName As Framework.DataModel.Types.MetaString Implements ILinkSource.SourceUniformFlowName
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SourceTrafficType As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType Implements ILinkSource.SourceTrafficType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DestinationLink As Framework.DataModel.Types.MetaString Implements ILinkSource.DestinationLink
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CruiseTime As DataTypes.DoubleField Implements ILinkSource.CruiseTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CruiseSpeed As DataTypes.SpeedNode Implements ILinkSource.CruiseSpeed
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FreeRunningSpeed As DataTypes.SpeedNode Implements ILinkSource.FreeRunningSpeed
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StationaryTime As DataTypes.DoubleField Implements ILinkSource.StationaryTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ProfileType As TransytResults.ProfileTypeSetting Implements ILinkSource.ProfileType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements ILinkSource.AnalysisSetDataGroup
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode Implements ILinkSource.DemandSetDataGroup
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Netcon As TransytResults.PathSegmentSourceNetcon
    ''' <summary>
    ''' ILinkSource sees Netcon as an ILinkGeometry; this private property hands out the same
    ''' PathSegmentSourceNetcon object under that interface type.
    ''' </summary>
    Private ReadOnly Property ILinkSource_Netcon As TransytResults.ILinkGeometry Implements ILinkSource.Netcon
        Get
            Return _Netcon
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents, so the Handles clause on OnChildDataChanged wires the list's change
    ''' event, and setting the field to Nothing in Dispose unwires it.
    ''' </summary>
    Private WithEvents _Flowss As Core.TimeSegmentCollection(Of TransytResults.PathSegmentFlows)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Flowss As Core.ITimeSegmentList(Of TransytResults.PathSegmentFlows)
        Get
            Return _Flowss
        End Get
    End Property
    ''' <summary>
    ''' Returns the same list object under the ILinkSource view as IFlowInput items, so changes made
    ''' through either view are seen by both.
    ''' </summary>
    Private ReadOnly Property ILinkSource_Flows As Core.ISchemaEnumerable(Of TransytResults.IFlowInput) Implements ILinkSource.Flows
        Get
            Return _Flowss
        End Get
    End Property

    Public Sub New(ByVal parentIn As PathSegmentsPathSegmentSources)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Source" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentsPathSegmentSources, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Source")
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _SourceType = New TransytResults.SourceTypeProperty(Me, "SourceType")
        _SourceLink = New Framework.DataModel.Types.MetaString(Me, "SourceLink")
        _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, "SourceTrafficStream")
        _SourceUniformFlowName = New Framework.DataModel.Types.MetaString(Me, "SourceUniformFlowName")
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
        _DestinationLink = New Framework.DataModel.Types.MetaString(Me, "DestinationLink")
        _CruiseTime = New DataTypes.DoubleField(Me, "CruiseTime")
        _CruiseSpeed = New DataTypes.SpeedNode(Me, "CruiseSpeed")
        _FreeRunningSpeed = New DataTypes.SpeedNode(Me, "FreeRunningSpeed")
        _StationaryTime = New DataTypes.DoubleField(Me, "StationaryTime")
        _ProfileType = New TransytResults.ProfileTypeSetting(Me, "ProfileType")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        ' Netcon follows the same SetDefaults flag, so it defaults or waits for the load together
        ' with its owner.
        _Netcon = New TransytResults.PathSegmentSourceNetcon(Me, SetDefaults)
        ' No default Flows entry is added even when SetDefaults is True, so a new source starts
        ' with an empty flows list.
        _Flowss = New Core.TimeSegmentCollection(Of TransytResults.PathSegmentFlows)(Me, "Flows")
        If SetDefaults Then
            ' Twelve of the fourteen leaves get a default value; AnalysisSetDataGroup and
            ' DemandSetDataGroup are left as their constructors built them.
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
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
        ' Wires only the leaves and the Netcon section; the flows list is wired through
        ' WithEvents.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentsPathSegmentSources, ByVal itemToClone As PathSegmentsPathSegmentSourcesSource)
        _Parent = parentIn
        ' Takes each schema from itemToClone instead of looking it up under parentIn, so the clone
        ' keeps the source's schema objects.
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _SourceType = New TransytResults.SourceTypeProperty(Me, itemToClone._SourceType.Schema)
        _SourceLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceLink.Schema)
        _SourceTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceTrafficStream.Schema)
        _SourceUniformFlowName = New Framework.DataModel.Types.MetaString(Me, itemToClone._SourceUniformFlowName.Schema)
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
        _DestinationLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._DestinationLink.Schema)
        _CruiseTime = New DataTypes.DoubleField(Me, itemToClone._CruiseTime.Schema)
        _CruiseSpeed = New DataTypes.SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
        _FreeRunningSpeed = New DataTypes.SpeedNode(Me, itemToClone._FreeRunningSpeed.Schema)
        _StationaryTime = New DataTypes.DoubleField(Me, itemToClone._StationaryTime.Schema)
        _ProfileType = New TransytResults.ProfileTypeSetting(Me, itemToClone._ProfileType.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        _Netcon = New TransytResults.PathSegmentSourceNetcon(Me, itemToClone._Netcon)
        ' The flows list starts empty here, and AddChild fills it with copies afterwards.
        _Flowss = New Core.TimeSegmentCollection(Of TransytResults.PathSegmentFlows)(Me, itemToClone._Flowss.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' The order must match LeafNames item for item: _Index is at position 0 to pair with
        ' "@Index", and _DemandSetDataGroup is last to pair with "DemandSetDataGroup".
        Return New Core.IXmlTextSerializable() {_Index, _SourceType, _SourceLink, _SourceTrafficStream, _SourceUniformFlowName, _SourceTrafficType, _DestinationLink, _CruiseTime, _CruiseSpeed, _FreeRunningSpeed, _StationaryTime, _ProfileType, _AnalysisSetDataGroup, _DemandSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@Index", "SourceType", "SourceLink", "SourceTrafficStream", "SourceUniformFlowName", "SourceTrafficType", "DestinationLink", "CruiseTime", "CruiseSpeed", "FreeRunningSpeed", "StationaryTime", "ProfileType", "AnalysisSetDataGroup", "DemandSetDataGroup"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_Netcon}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"Netcon"}
    ''' <summary>
    ''' Attaches OnChildDataChanged to every leaf and section; Dispose removes it from the same
    ''' arrays, so both must cover the same items.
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
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' Each leaf type must also implement IDisposable, or this DirectCast throws
                ' InvalidCastException.
                DirectCast(child, IDisposable).Dispose()
            Next
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                child.Dispose()
            Next
            ' The flows entries are disposed before the list is cleared and the field is set to
            ' Nothing, because after that they can no longer be reached from here.
            For Each childItem As TransytResults.PathSegmentFlows In _Flowss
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

    ''' <summary>
    ''' Builds an empty structure under parentNode with the cloning constructor, then copies the
    ''' values in with AddChild; parentNode must be a PathSegmentsPathSegmentSources, or the
    ''' DirectCast throws.
    ''' </summary>
    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneObject As New PathSegmentsPathSegmentSourcesSource(DirectCast(parentNode, PathSegmentsPathSegmentSources), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a PathSegmentsPathSegmentSourcesSource, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As PathSegmentsPathSegmentSourcesSource = DirectCast(dataNode, PathSegmentsPathSegmentSourcesSource)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Leaves are paired by index, which relies on both objects building Leaves in the same
        ' order, so Index copies from Index, SourceType from SourceType, and so on.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
        Next
        ' Clearing first means the flows end up matching the source exactly: a target with 4
        ' entries that copies from a source with 1 ends up with 1, a Merge copy parented to this
        ' source.
        Flowss.Clear()
        For Each childItem As TransytResults.PathSegmentFlows In dataToClone._Flowss
            _Flowss.Add(DirectCast(childItem.Merge(Me), TransytResults.PathSegmentFlows))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ' Despite its name, this method reads values from sourceNode into the model.
        Dim xmlNode As System.Xml.XmlNode
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' The same lookup serves both kinds of name: "@Index" finds the Index attribute of
            ' sourceNode, while "CruiseTime" finds a direct child element.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
        ' The flows list is always rebuilt, so a Source element with no Flows children leaves the
        ' source with none.
        Flowss.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Flows")
            ' Built with SetDefaults False, because childItem.WriteXml fills it right away.
            Dim childItem As New TransytResults.PathSegmentFlows(Me, False)
            childItem.WriteXml(childNode)
            _Flowss.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Source element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the check fails, nothing at all is written, Netcon and every Flows entry included.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<Source")
        ' Index is written as an attribute before the start tag is closed: if its text is 2, the
        ' line reads <Source Index="2">.
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Skips attribute-named leaves, so Index is not written a second time as an element,
            ' and "@" cannot appear in an XML element name anyway.
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                ' An empty value gives a self-closing element such as "<SourceLink/>"; the leaves
                ' follow one another on a single line because Write adds no line break.
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        ' Flows entries are written after Netcon in list order, so the output order is Index
        ' attribute, leaf elements, Netcon, then Flows.
        For Each childItem As TransytResults.PathSegmentFlows In _Flowss
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Source>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Flowss.DataChangedEvent
        ' Raised with the original sender, so listeners higher in the tree can tell which leaf,
        ' section or flows entry changed.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>
    ''' The flows of one time segment, or Nothing when the source has none for it.
    ''' </summary>
    Default Public ReadOnly Property getFlowsObj(ByVal timeSegment As Integer) As TransytResults.PathSegmentFlows
        Get
            ' As the default property, this lets a caller write source(i) instead of
            ' source.getFlowsObj(i); it indexes the time-segment list directly.
            Return Flowss(timeSegment)
        End Get
    End Property
End Class
End Namespace
