' Holds one roundabout under a RoundaboutCopier: seven value items plus an Entries section that
' has its own children. Every operation walks the value items through Leaves and LeafNames, then
' the section through Nodes and NodeNames, always items first and pairing them by position. A
' roundabout is built fresh, with defaults or empty for a load, or as an empty structural copy
' that Merge fills through AddChild. WriteXml loads from an XML node, WriteText writes a
' Roundabout element, and Dispose unhooks and disposes the items, then the section. Changes in any
' item or in Entries are raised again by DataChangedEvent.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One roundabout: its entries and what they give way to.
''' </summary>
Public Class Roundabout
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified, Core.INamedItem

    ''' <summary>
    ''' Raised for changes in the seven items and in Entries, keeping the sender that each of them
    ''' passes.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TransytResults.RoundaboutCopier
    Public ReadOnly Property Parent As TransytResults.RoundaboutCopier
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
    ''' Exposed as UniqueID but created with the name "ID", which is also its element name in
    ''' LeafNames.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RoundaboutType As TransytResults.RoundaboutTypeProperty
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RoadSurface As TransytResults.RoadSurfaceProperty
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property InLondon As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmOrder As Framework.DataModel.Types.MetaCSV
    ''' <summary>
    ''' A section rather than a value item, so it is reached through Nodes and writes its own
    ''' element.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Entries As TransytResults.EntriesContainer

    Public Sub New(ByVal parentIn As TransytResults.RoundaboutCopier)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Roundabout" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.RoundaboutCopier, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Roundabout")
        ' Each value item gets this roundabout as owner and the same name as its entry in
        ' LeafNames.
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _RoundaboutType = New TransytResults.RoundaboutTypeProperty(Me, "RoundaboutType")
        _RoadSurface = New TransytResults.RoadSurfaceProperty(Me, "RoadSurface")
        _InLondon = New DataTypes.BoolDataItem(Me, "InLondon")
        _ArmOrder = New Framework.DataModel.Types.MetaCSV(Me, "ArmOrder")
        ' Entries receives SetDefaults itself and is left out of the InitializeFieldValue calls
        ' below, so any defaults for it come from its own constructor.
        _Entries = New TransytResults.EntriesContainer(Me, SetDefaults)
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniqueID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RoundaboutType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RoadSurface)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_InLondon)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmOrder)
        End If
        ' Hooked after the defaults, so changes raised while initializing are not passed on.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.RoundaboutCopier, ByVal itemToClone As Roundabout)
        ' parentIn is only stored, so the copy may sit under a different RoundaboutCopier from the
        ' source, or under Nothing.
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._UniqueID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _RoundaboutType = New TransytResults.RoundaboutTypeProperty(Me, itemToClone._RoundaboutType.Schema)
        _RoadSurface = New TransytResults.RoadSurfaceProperty(Me, itemToClone._RoadSurface.Schema)
        _InLondon = New DataTypes.BoolDataItem(Me, itemToClone._InLondon.Schema)
        _ArmOrder = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._ArmOrder.Schema)
        ' Entries is copied through its own cloning constructor; its contents are filled later,
        ' when AddChild reaches Nodes.
        _Entries = New TransytResults.EntriesContainer(Me, itemToClone._Entries)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Position matters: index 0 is the unique ID paired with "ID", and index 6 is ArmOrder.
        ' WriteXml, WriteText and AddChild pair this array by position with LeafNames and with
        ' another roundabout's Leaves.
        Return New Core.IXmlTextSerializable() {_UniqueID, _Name, _Description, _RoundaboutType, _RoadSurface, _InLondon, _ArmOrder}
    End Function
    ''' <summary>
    ''' No name has an "@" prefix, so every value, including the ID, is read and written as a child
    ''' element, not an attribute.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"ID", "Name", "Description", "RoundaboutType", "RoadSurface", "InLondon", "ArmOrder"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        ' Has one entry; a new section needs a matching entry in NodeNames at the same position.
        Return New Core.IModelObject() {_Entries}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"Entries"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
        ' Entries is hooked like the items, so its DataChangedEvent is relayed too.
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            ' Items are disposed first, then the section; each handler is removed before its owner
            ' is disposed.
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' IModelObject exposes Dispose directly, so no cast is needed for the section.
                child.Dispose()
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
        ' DirectCast throws InvalidCastException unless parentNode is a RoundaboutCopier or
        ' Nothing.
        Dim cloneObject As New Roundabout(DirectCast(parentNode, TransytResults.RoundaboutCopier), Me)
        ' Copies from this roundabout into the fresh copy, leaving this one unchanged.
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a Roundabout, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As Roundabout = DirectCast(dataNode, Roundabout)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Each value item copies from the item at the same position in dataToClone.
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        ' The section is copied after the items; Entries.AddChild gets the other roundabout's
        ' Entries.
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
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
            ' Only direct child elements of sourceNode are searched; if a name appears twice, only
            ' the first is read.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            ' The Entries element itself, not sourceNode, is passed on, so Entries.WriteXml works
            ' relative to that element.
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Roundabout element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When refused, nothing is written, not even Entries.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Roundabout>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' For a Name with text "North" this writes <Name>North</Name>, and empty text gives
            ' <Name/>. Write adds no line breaks, so the seven elements share one line.
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        For Each child In Nodes()
            ' Entries writes after all seven items, inside the Roundabout element; it gets the
            ' same writer, so the output stays in order.
            child.WriteText(writer)
        Next
        writer.WriteLine("</Roundabout>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
