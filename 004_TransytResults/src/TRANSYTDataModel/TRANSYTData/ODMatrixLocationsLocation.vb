' Holds one OD-matrix location as a node in a schema-driven data tree: six value items, one Netcon
' section and a list of flow results per time segment, all created with this object as their
' parent. Leaves and LeafNames pair each value item with its XML element name by position, and
' Nodes and NodeNames do the same for the section, while the list is handled on its own. Loading
' (WriteXml), copying (Merge, then AddChild), text output (WriteText) and disposal all walk these
' arrays in the same order, so a new value must go into both an array and its name list at the
' same position. Change events from every child and from the list are passed upward through
' DataChangedEvent.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One location of an OD matrix: the entries and exits it stands for, its flows and results per
''' time segment and where it is drawn.
''' </summary>
Public Class ODMatrixLocationsLocation
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified, Core.INamedItem

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set only by the constructors and set to Nothing by Dispose, so Parent returns Nothing once
    ''' the location is disposed.
    ''' </summary>
    Private _Parent As TransytResults.OdMatrixLocationSet
    Public ReadOnly Property Parent As TransytResults.OdMatrixLocationSet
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
    Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Entries As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Exits As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Colour As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ColourChosen As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Netcon As TransytResults.OdMatrixLocationNetcon
    ''' <summary>
    ''' Declared WithEvents, so OnChildDataChanged handles the list's own change event through its
    ''' Handles clause, and setting the field to Nothing in Dispose detaches that handler without a
    ''' RemoveHandler.
    ''' </summary>
    Private WithEvents _FlowsAndResultss As Core.TimeSegmentCollection(Of TransytResults.FlowResults)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property FlowsAndResultss As Core.ITimeSegmentList(Of TransytResults.FlowResults)
        Get
            Return _FlowsAndResultss
        End Get
    End Property

    Public Sub New(ByVal parentIn As TransytResults.OdMatrixLocationSet)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Location" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.OdMatrixLocationSet, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Location")
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Entries = New Framework.DataModel.Types.MetaCSV(Me, "Entries")
        _Exits = New Framework.DataModel.Types.MetaCSV(Me, "Exits")
        _Colour = New DataTypes.ColourDataItem(Me, "Colour")
        _ColourChosen = New DataTypes.BoolDataItem(Me, "ColourChosen")
        ' Netcon gets the same SetDefaults flag, so the section either fills in defaults or waits
        ' for the same load as its owner.
        _Netcon = New TransytResults.OdMatrixLocationNetcon(Me, SetDefaults)
        _FlowsAndResultss = New Core.TimeSegmentCollection(Of TransytResults.FlowResults)(Me, "FlowsAndResults")
        If SetDefaults Then
            ' With defaults the list starts with one FlowResults entry, which is built with
            ' defaults too; on the load path the list starts empty and WriteXml fills it from the
            ' XML.
            _FlowsAndResultss.Add(New TransytResults.FlowResults(Me, SetDefaults))
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniqueID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Entries)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Exits)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Colour)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ColourChosen)
        End If
        ' Wires only the leaves and the Netcon section; the list is already wired through
        ' WithEvents.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.OdMatrixLocationSet, ByVal itemToClone As ODMatrixLocationsLocation)
        _Parent = parentIn
        ' Takes each schema from itemToClone instead of looking it up under parentIn, so the clone
        ' keeps exactly the source's schema objects.
        _Schema = itemToClone.Schema
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._UniqueID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Entries = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Entries.Schema)
        _Exits = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Exits.Schema)
        _Colour = New DataTypes.ColourDataItem(Me, itemToClone._Colour.Schema)
        _ColourChosen = New DataTypes.BoolDataItem(Me, itemToClone._ColourChosen.Schema)
        _Netcon = New TransytResults.OdMatrixLocationNetcon(Me, itemToClone._Netcon)
        ' The list starts empty here, and AddChild fills it with copies afterwards.
        _FlowsAndResultss = New Core.TimeSegmentCollection(Of TransytResults.FlowResults)(Me, itemToClone._FlowsAndResultss.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Position is what ties a value to its element: UniqueID is at index 0 and "ID" is at
        ' index 0 of LeafNames, so the unique ID is read and written under the element name ID.
        Return New Core.IXmlTextSerializable() {_UniqueID, _Name, _Entries, _Exits, _Colour, _ColourChosen}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"ID", "Name", "Entries", "Exits", "Colour", "ColourChosen"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_Netcon}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"Netcon"}
    ''' <summary>
    ''' Attaches the single OnChildDataChanged handler to every leaf and section; Dispose removes
    ''' the same handler from the same arrays, so both must cover the same items.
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
            ' The entries are disposed before the list is cleared, because once the field is set
            ' to Nothing they can no longer be reached from here.
            For Each childItem As TransytResults.FlowResults In _FlowsAndResultss
                childItem.Dispose()
            Next
            FlowsAndResultss.Clear()
            _FlowsAndResultss = Nothing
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
    ''' values in with AddChild; parentNode must be an OdMatrixLocationSet, or the DirectCast
    ''' throws.
    ''' </summary>
    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneObject As New ODMatrixLocationsLocation(DirectCast(parentNode, TransytResults.OdMatrixLocationSet), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ODMatrixLocationsLocation, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As ODMatrixLocationsLocation = DirectCast(dataNode, ODMatrixLocationsLocation)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Leaves are paired by index, which works because both objects build Leaves in the same
        ' order; each leaf copies its own value from its counterpart.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
        Next
        ' Clearing first means the result holds exactly the source's entries: a location with 3
        ' entries that copies from one with 2 ends up with 2, each a Merge copy parented to this
        ' location.
        FlowsAndResultss.Clear()
        For Each childItem As TransytResults.FlowResults In dataToClone._FlowsAndResultss
            _FlowsAndResultss.Add(DirectCast(childItem.Merge(Me), TransytResults.FlowResults))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ' Despite its name, this method reads: values flow from sourceNode into the model.
        Dim xmlNode As System.Xml.XmlNode
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' The names are relative XPath steps, so only direct children of sourceNode match; an
            ' element with the same name nested deeper is ignored.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
        ' Unlike the leaves, the list is always replaced: when sourceNode has no FlowsAndResults
        ' elements, the location ends up with no entries.
        FlowsAndResultss.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("FlowsAndResults")
            ' Built with SetDefaults False, because childItem.WriteXml fills it right away.
            Dim childItem As New TransytResults.FlowResults(Me, False)
            childItem.WriteXml(childNode)
            _FlowsAndResultss.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Location element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the check fails, the whole element is left out, Netcon and every FlowResults entry
        ' included.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Location>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Leaf elements are written with Write rather than WriteLine, so they run on one line:
            ' an empty Name gives "<Name/>", while a name with text gives "<Name>text</Name>".
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' Sections and then list entries write their own elements after the leaves, so the output
        ' order is leaves, Netcon, then FlowsAndResults in list order.
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        For Each childItem As TransytResults.FlowResults In _FlowsAndResultss
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Location>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _FlowsAndResultss.DataChangedEvent
        ' Raised with the original sender, so a listener higher in the tree can see which leaf or
        ' entry changed rather than only this location.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
    ''' <summary>The location's flows and results for time segment i (0 is the summary).</summary>
    Public Function GetFlowsAndResultsAt(ByVal i As Integer) As TransytResults.FlowResults
        ' Indexes straight into the time-segment list, so the valid range depends on how many
        ' entries were added or loaded.
        Return FlowsAndResultss(i)
    End Function
End Class
End Namespace
