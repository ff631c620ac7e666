' Holds one named network collection as a set of value items plus a list of per-time-segment
' CollectionResults, and moves that data between XML, text output and copies. The two value
' constructors build every item against this object. With defaults, they also create one results
' entry and initialise the values. The cloning constructor builds empty items with the source's
' schemas for Merge to fill. Leaves and LeafNames pair each item with its element name by
' position, and WriteXml, AddChild, WriteText and Dispose all walk that pairing in the same order,
' while change events from the items and the results list are raised again from this object.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' A named collection of network items whose results are summed per time segment.
''' </summary>
Public Class Collection
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified, Core.INamedItem

    ''' <summary>
    ''' Raised for any change in a hooked value item or in the results list, through
    ''' OnChildDataChanged, so listeners on this object need not subscribe to each item.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Cleared by Dispose, so Parent and the hierarchy parent both read Nothing afterwards.
    ''' </summary>
    Private _Parent As TransytResults.NetworkCollections
    Public ReadOnly Property Parent As TransytResults.NetworkCollections
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Private, so this view of the parent, typed as IModelObject, is reachable only through the
    ''' IHierarchyNode interface; it returns the same object as Parent.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    ''' <summary>
    ''' Settable from outside; nothing in this class reads or writes it.
    ''' </summary>
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    ''' <summary>
    ''' Backed by _IsDisposed, which becomes True after any Dispose call, including Dispose(False).
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CollectionItems As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ResultantPedCrossings As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ResultantControllerStreams As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IncludeInReport As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Links As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficNodes As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllerStreams As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IncludeAssociatedLinks As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IncludeAssociatedControllerStreams As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ResultantTrafficNodes As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IsRoute As DataTypes.BoolDataItem
    ' The results of the other pairs of sets, as a stream's are kept.
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ResultSetDataGroup As DataTypes.ResultSetField
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on OnChildDataChanged forwards the list's own
    ''' change events; assigning Nothing to it in Dispose also detaches that handler.
    ''' </summary>
    Private WithEvents _Resultss As Core.TimeSegmentCollection(Of CollectionResults)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Resultss As Core.ITimeSegmentList(Of CollectionResults)
        Get
            Return _Resultss
        End Get
    End Property

    ''' <summary>
    ''' Same as passing True for SetDefaults, so the new object starts with one results entry and
    ''' initialised values.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetworkCollections)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Collection" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetworkCollections, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Collection")
        ' Each item gets this object as owner and its element name; the unique ID's element is
        ' "ID", which matches the first entry of LeafNames.
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _CollectionItems = New Framework.DataModel.Types.MetaCSV(Me, "CollectionItems")
        _ResultantPedCrossings = New Framework.DataModel.Types.MetaCSV(Me, "ResultantPedCrossings")
        _ResultantControllerStreams = New Framework.DataModel.Types.MetaCSV(Me, "ResultantControllerStreams")
        _IncludeInReport = New DataTypes.BoolDataItem(Me, "IncludeInReport")
        _Links = New Framework.DataModel.Types.MetaCSV(Me, "Links")
        _TrafficNodes = New Framework.DataModel.Types.MetaCSV(Me, "TrafficNodes")
        _ControllerStreams = New Framework.DataModel.Types.MetaCSV(Me, "ControllerStreams")
        _IncludeAssociatedLinks = New DataTypes.BoolDataItem(Me, "IncludeAssociatedLinks")
        _IncludeAssociatedControllerStreams = New DataTypes.BoolDataItem(Me, "IncludeAssociatedControllerStreams")
        _ResultantTrafficNodes = New Framework.DataModel.Types.MetaCSV(Me, "ResultantTrafficNodes")
        _IsRoute = New DataTypes.BoolDataItem(Me, "IsRoute")
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, "ResultSetDataGroup")
        ' "Results" is the same element name that WriteXml selects when it reloads entries.
        _Resultss = New Core.TimeSegmentCollection(Of CollectionResults)(Me, "Results")
        ' Only with defaults does the results list get an entry; with SetDefaults False it stays
        ' empty until WriteXml fills it.
        If SetDefaults Then
            ' The results entry is also built with defaults, and it is added before the value
            ' items are initialised.
            _Resultss.Add(New CollectionResults(Me, SetDefaults))
            ' Every value item except ResultSetDataGroup is initialised here; ResultSetDataGroup
            ' keeps whatever its constructor set.
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniqueID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CollectionItems)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ResultantPedCrossings)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ResultantControllerStreams)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IncludeInReport)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Links)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficNodes)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStreams)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IncludeAssociatedLinks)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IncludeAssociatedControllerStreams)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ResultantTrafficNodes)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsRoute)
        End If
        ' Hooking runs last in both constructors, so the value initialisation above is not
        ' forwarded as a change of this object; the results list is bound as soon as _Resultss is
        ' assigned and is not covered by this.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetworkCollections, ByVal itemToClone As Collection)
        _Parent = parentIn
        ' The schema is taken from the source rather than looked up in parentIn, so here parentIn
        ' is only stored and may be Nothing.
        _Schema = itemToClone.Schema
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._UniqueID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _CollectionItems = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._CollectionItems.Schema)
        _ResultantPedCrossings = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._ResultantPedCrossings.Schema)
        _ResultantControllerStreams = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._ResultantControllerStreams.Schema)
        _IncludeInReport = New DataTypes.BoolDataItem(Me, itemToClone._IncludeInReport.Schema)
        _Links = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Links.Schema)
        _TrafficNodes = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._TrafficNodes.Schema)
        _ControllerStreams = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._ControllerStreams.Schema)
        _IncludeAssociatedLinks = New DataTypes.BoolDataItem(Me, itemToClone._IncludeAssociatedLinks.Schema)
        _IncludeAssociatedControllerStreams = New DataTypes.BoolDataItem(Me, itemToClone._IncludeAssociatedControllerStreams.Schema)
        _ResultantTrafficNodes = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._ResultantTrafficNodes.Schema)
        _IsRoute = New DataTypes.BoolDataItem(Me, itemToClone._IsRoute.Schema)
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
        ' The cloned results list starts empty; AddChild fills it with merged copies.
        _Resultss = New Core.TimeSegmentCollection(Of CollectionResults)(Me, itemToClone._Resultss.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' A new array on each call, read from the current fields. Its order must match LeafNames
        ' entry for entry, because every loop pairs them by index. Adding a value item therefore
        ' means adding it to both constructors, here, and to LeafNames at the same position.
        Return New Core.IXmlTextSerializable() {_UniqueID, _Name, _Description, _CollectionItems, _ResultantPedCrossings, _ResultantControllerStreams, _IncludeInReport, _Links, _TrafficNodes, _ControllerStreams, _IncludeAssociatedLinks, _IncludeAssociatedControllerStreams, _ResultantTrafficNodes, _IsRoute, _ResultSetDataGroup}
    End Function
    ''' <summary>
    ''' Element names under the Collection element, one per entry of Leaves, fifteen in all;
    ''' position 0 maps _UniqueID to "ID".
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"ID", "Name", "Description", "CollectionItems", "ResultantPedCrossings", "ResultantControllerStreams", "IncludeInReport", "Links", "TrafficNodes", "ControllerStreams", "IncludeAssociatedLinks", "IncludeAssociatedControllerStreams", "ResultantTrafficNodes", "IsRoute", "ResultSetDataGroup"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only an explicit Dispose call (disposing True) releases children. Each item is unhooked
        ' before it is disposed, so nothing it raises while being disposed reaches this object's
        ' listeners.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            ' Each results entry is disposed first, then the list is emptied and released.
            For Each childItem As CollectionResults In _Resultss
                childItem.Dispose()
            Next
            Resultss.Clear()
            _Resultss = Nothing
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
        ' The copy gets parentNode as its parent. DirectCast throws InvalidCastException when
        ' parentNode is not a NetworkCollections, while Nothing passes through and gives a copy
        ' without a parent.
        Dim cloneObject As New Collection(DirectCast(parentNode, TransytResults.NetworkCollections), Me)
        ' AddChild copies the values and re-parents each results entry by merging it under the
        ' copy.
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a Collection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' DirectCast throws InvalidCastException for any other node type.
        Dim dataToClone As Collection = DirectCast(dataNode, Collection)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Both arrays come from the same class, so index i is the same item on each side; for
        ' example, index 1 copies Name into Name.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        ' Existing entries are dropped, then each of dataToClone's entries is merged with this
        ' object as parent, so the copies belong here and keep the source's order.
        Resultss.Clear()
        For Each childItem As CollectionResults In dataToClone._Resultss
            _Resultss.Add(DirectCast(childItem.Merge(Me), CollectionResults))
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
            ' The names are relative XPath child names, so only direct children of sourceNode
            ' match, and SelectSingleNode takes the first when an element repeats; a missing
            ' element returns Nothing.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        ' The results list is always replaced. With no Results elements it ends empty, dropping
        ' even a default entry made by the constructor.
        Resultss.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Results")
            ' Each entry is built without defaults and loaded before it is added, so the list only
            ' receives entries that have been read.
            Dim childItem As New CollectionResults(Me, False)
            childItem.WriteXml(childNode)
            _Resultss.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Collection element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the check fails, nothing at all is written, not even an empty element, and the
        ' results entries are skipped with it.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Collection>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Values are written as GetXmlText returns them, with no escaping here, and the leaves
            ' share one line. For example, Name "North" gives <Name>North</Name>, and an empty
            ' Description gives <Description/>.
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' Results entries follow the value items inside the element, and each writes its own
        ' markup.
        For Each childItem As CollectionResults In _Resultss
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Collection>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Resultss.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
