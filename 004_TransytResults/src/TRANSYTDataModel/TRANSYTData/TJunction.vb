' Holds one T-junction record in a schema-driven data model: eighteen value items plus three child
' lists of major roads, minor roads and slopes and intercepts. WriteXml loads it from an XmlNode,
' WriteText writes it back out as XML text, and Merge builds a copy by pairing the structural
' cloning constructor with AddChild. The Leaves array and the LeafNames array are matched by index
' in every loop, so both must keep the same order. Changes raised by any value item or list are
' passed on through DataChangedEvent, and Dispose releases the value items, every list child and
' the parent link.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One priority T-junction: the traffic streams of its entries and exits, its major and minor roads
''' and its slopes and intercepts.
''' </summary>
Public Class TJunction
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.INamedItem, Core.IUniquelyIdentified

    ''' <summary>
    ''' Raised only by OnChildDataChanged, with the changed child rather than this junction as
    ''' sender, so listeners can tell which item changed.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by both constructors and cleared by Dispose, so Parent returns Nothing after disposal.
    ''' </summary>
    Private _Parent As TransytResults.JunctionCollection
    Public ReadOnly Property Parent As TransytResults.JunctionCollection
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface implementation that exposes the same parent through
    ''' IHierarchyNode.Parent; it is private, so callers of the class itself get the typed Parent.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Backed by _Schema, which both constructors assign and nothing else changes.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    ''' <summary>
    ''' Backed by _IsDisposed, which only Dispose(Boolean) sets.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AutoAssignPriority As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Type As TransytResults.TrafficStreamTypeSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficRestrictionsArmA As TransytResults.ArmADirectionSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EntryAB As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EntryAC As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ExitA As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficRestrictionsArmB As TransytResults.ArmADirectionSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EntryBA As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EntryBC As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ExitB As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficRestrictionsArmC As TransytResults.ArmADirectionSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EntryCA As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EntryCB As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ExitC As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculateSlopeIntercept As DataTypes.BoolDataItem
    ''' <summary>
    ''' WithEvents lets the Handles clause on OnChildDataChanged hook this list; assigning Nothing
    ''' to the field in Dispose also unhooks it.
    ''' </summary>
    Private WithEvents _MajorRoads As Core.CollectionNode(Of MajorRoad)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property MajorRoads As Core.ISchemaList(Of MajorRoad)
        Get
            Return _MajorRoads
        End Get
    End Property
    Private WithEvents _MinorRoads As Core.CollectionNode(Of MinorRoad)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property MinorRoads As Core.ISchemaList(Of MinorRoad)
        Get
            Return _MinorRoads
        End Get
    End Property
    Private WithEvents _SlopeAndIntercepts As Core.CollectionNode(Of TJunctionSlopeAndIntercept)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property SlopeAndIntercepts As Core.ISchemaList(Of TJunctionSlopeAndIntercept)
        Get
            Return _SlopeAndIntercepts
        End Get
    End Property

    ''' <summary>
    ''' Builds a junction with its value items initialised.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.JunctionCollection)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "TJunction" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.JunctionCollection, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("TJunction")
        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _AutoAssignPriority = New DataTypes.BoolDataItem(Me, "AutoAssignPriority")
        _Type = New TransytResults.TrafficStreamTypeSetting(Me, "Type")
        _TrafficRestrictionsArmA = New TransytResults.ArmADirectionSetting(Me, "TrafficRestrictionsArmA")
        _EntryAB = New Framework.DataModel.Types.MetaString(Me, "EntryAB")
        _EntryAC = New Framework.DataModel.Types.MetaString(Me, "EntryAC")
        _ExitA = New Framework.DataModel.Types.MetaString(Me, "ExitA")
        _TrafficRestrictionsArmB = New TransytResults.ArmADirectionSetting(Me, "TrafficRestrictionsArmB")
        _EntryBA = New Framework.DataModel.Types.MetaString(Me, "EntryBA")
        _EntryBC = New Framework.DataModel.Types.MetaString(Me, "EntryBC")
        _ExitB = New Framework.DataModel.Types.MetaString(Me, "ExitB")
        _TrafficRestrictionsArmC = New TransytResults.ArmADirectionSetting(Me, "TrafficRestrictionsArmC")
        _EntryCA = New Framework.DataModel.Types.MetaString(Me, "EntryCA")
        _EntryCB = New Framework.DataModel.Types.MetaString(Me, "EntryCB")
        _ExitC = New Framework.DataModel.Types.MetaString(Me, "ExitC")
        _CalculateSlopeIntercept = New DataTypes.BoolDataItem(Me, "CalculateSlopeIntercept")
        ' These element names match the names WriteXml selects and the child elements that
        ' WriteText writes out.
        _MajorRoads = New Core.CollectionNode(Of MajorRoad)(Me, "MajorRoad")
        _MinorRoads = New Core.CollectionNode(Of MinorRoad)(Me, "MinorRoad")
        _SlopeAndIntercepts = New Core.CollectionNode(Of TJunctionSlopeAndIntercept)(Me, "SlopeAndIntercept")
        ' Only the value items get initial values; the three lists receive nothing here in either
        ' case.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoAssignPriority)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Type)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficRestrictionsArmA)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryAB)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryAC)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExitA)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficRestrictionsArmB)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryBA)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryBC)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExitB)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficRestrictionsArmC)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryCA)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryCB)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExitC)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculateSlopeIntercept)
        End If
        ' Hooks only the value items; the lists are already hooked through WithEvents and Handles.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.JunctionCollection, ByVal itemToClone As TJunction)
        ' parentIn is only stored, never dereferenced, so unlike the other constructor this one
        ' does not read the parent's schema.
        _Parent = parentIn
        ' The schema objects of the copy are shared with itemToClone, not looked up again.
        _Schema = itemToClone.Schema
        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _AutoAssignPriority = New DataTypes.BoolDataItem(Me, itemToClone._AutoAssignPriority.Schema)
        _Type = New TransytResults.TrafficStreamTypeSetting(Me, itemToClone._Type.Schema)
        _TrafficRestrictionsArmA = New TransytResults.ArmADirectionSetting(Me, itemToClone._TrafficRestrictionsArmA.Schema)
        _EntryAB = New Framework.DataModel.Types.MetaString(Me, itemToClone._EntryAB.Schema)
        _EntryAC = New Framework.DataModel.Types.MetaString(Me, itemToClone._EntryAC.Schema)
        _ExitA = New Framework.DataModel.Types.MetaString(Me, itemToClone._ExitA.Schema)
        _TrafficRestrictionsArmB = New TransytResults.ArmADirectionSetting(Me, itemToClone._TrafficRestrictionsArmB.Schema)
        _EntryBA = New Framework.DataModel.Types.MetaString(Me, itemToClone._EntryBA.Schema)
        _EntryBC = New Framework.DataModel.Types.MetaString(Me, itemToClone._EntryBC.Schema)
        _ExitB = New Framework.DataModel.Types.MetaString(Me, itemToClone._ExitB.Schema)
        _TrafficRestrictionsArmC = New TransytResults.ArmADirectionSetting(Me, itemToClone._TrafficRestrictionsArmC.Schema)
        _EntryCA = New Framework.DataModel.Types.MetaString(Me, itemToClone._EntryCA.Schema)
        _EntryCB = New Framework.DataModel.Types.MetaString(Me, itemToClone._EntryCB.Schema)
        _ExitC = New Framework.DataModel.Types.MetaString(Me, itemToClone._ExitC.Schema)
        _CalculateSlopeIntercept = New DataTypes.BoolDataItem(Me, itemToClone._CalculateSlopeIntercept.Schema)
        _MajorRoads = New Core.CollectionNode(Of MajorRoad)(Me, itemToClone._MajorRoads.Schema)
        _MinorRoads = New Core.CollectionNode(Of MinorRoad)(Me, itemToClone._MinorRoads.Schema)
        _SlopeAndIntercepts = New Core.CollectionNode(Of TJunctionSlopeAndIntercept)(Me, itemToClone._SlopeAndIntercepts.Schema)
        ' No InitializeFieldValue calls here, so the values stay unset until AddChild fills them.
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Returns a new array on each call. Because AddChild and the read and write loops pair
        ' entries by position, index 5 must be TrafficRestrictionsArmA here and LeafNames(5) must
        ' be "TrafficRestrictionsArmA".
        Return New Core.IXmlTextSerializable() {_ID, _Name, _Description, _AutoAssignPriority, _Type, _TrafficRestrictionsArmA, _EntryAB, _EntryAC, _ExitA, _TrafficRestrictionsArmB, _EntryBA, _EntryBC, _ExitB, _TrafficRestrictionsArmC, _EntryCA, _EntryCB, _ExitC, _CalculateSlopeIntercept}
    End Function
    ''' <summary>
    ''' Shared across instances; the ID property is read and written under the element name "ID".
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"ID", "Name", "Description", "AutoAssignPriority", "Type", "TrafficRestrictionsArmA", "EntryAB", "EntryAC", "ExitA", "TrafficRestrictionsArmB", "EntryBA", "EntryBC", "ExitB", "TrafficRestrictionsArmC", "EntryCA", "EntryCB", "ExitC", "CalculateSlopeIntercept"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' With disposing False nothing is released, but the object is still marked disposed below.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' Each value item must implement IDisposable, or the DirectCast throws
                ' InvalidCastException.
                DirectCast(child, IDisposable).Dispose()
            Next
            ' Children are disposed first, then the list is cleared through its property while the
            ' field still holds it, then the field is set to Nothing, which also drops the Handles
            ' subscription.
            For Each childItem As MajorRoad In _MajorRoads
                childItem.Dispose()
            Next
            ' MajorRoads returns _MajorRoads, so this call has to come before the field is set to
            ' Nothing on the next line.
            MajorRoads.Clear()
            _MajorRoads = Nothing
            For Each childItem As MinorRoad In _MinorRoads
                childItem.Dispose()
            Next
            MinorRoads.Clear()
            _MinorRoads = Nothing
            For Each childItem As TJunctionSlopeAndIntercept In _SlopeAndIntercepts
                childItem.Dispose()
            Next
            SlopeAndIntercepts.Clear()
            _SlopeAndIntercepts = Nothing
            ' After this, Parent and the three list properties all return Nothing.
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
        ' parentNode must be a JunctionCollection, or the DirectCast throws. The copy gets
        ' structure from the cloning constructor and values from AddChild; this junction is left
        ' unchanged.
        Dim cloneObject As New TJunction(DirectCast(parentNode, TransytResults.JunctionCollection), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a TJunction, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As TJunction = DirectCast(dataNode, TJunction)
        ' Both junctions build their arrays in the same order, so the two arrays always have the
        ' same length and pair one to one.
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Each value item copies its source's value through its own AddChild.
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        ' The list's current items are removed, and each source child is merged with Me as its new
        ' parent, so the copies belong to this junction and not to dataToClone.
        MajorRoads.Clear()
        For Each childItem As MajorRoad In dataToClone._MajorRoads
            _MajorRoads.Add(DirectCast(childItem.Merge(Me), MajorRoad))
        Next
        MinorRoads.Clear()
        For Each childItem As MinorRoad In dataToClone._MinorRoads
            _MinorRoads.Add(DirectCast(childItem.Merge(Me), MinorRoad))
        Next
        SlopeAndIntercepts.Clear()
        For Each childItem As TJunctionSlopeAndIntercept In dataToClone._SlopeAndIntercepts
            _SlopeAndIntercepts.Add(DirectCast(childItem.Merge(Me), TJunctionSlopeAndIntercept))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ' A bare name given to SelectSingleNode is a relative XPath matching direct children only;
        ' with duplicates the first wins, so <Name>A</Name><Name>B</Name> loads "A".
        Dim xmlNode As System.Xml.XmlNode
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        MajorRoads.Clear()
        ' SelectNodes returns matching direct children in document order, so the list follows the
        ' file order; with no such elements the list stays empty after the Clear above.
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("MajorRoad")
            ' SetDefaults is False because WriteXml fills the child's values on the next line; any
            ' value missing from the child element keeps what the constructor left it.
            Dim childItem As New MajorRoad(Me, False)
            childItem.WriteXml(childNode)
            ' The child is added only after it is fully loaded.
            _MajorRoads.Add(childItem)
        Next
        MinorRoads.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("MinorRoad")
            Dim childItem As New MinorRoad(Me, False)
            childItem.WriteXml(childNode)
            _MinorRoads.Add(childItem)
        Next
        SlopeAndIntercepts.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("SlopeAndIntercept")
            Dim childItem As New TJunctionSlopeAndIntercept(Me, False)
            childItem.WriteXml(childNode)
            _SlopeAndIntercepts.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the TJunction element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the schema is not permitted the whole element is skipped, child lists included.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        ' The opening and closing tags are written with WriteLine, while each value goes through
        ' Write, so all eighteen values end up on one line.
        writer.WriteLine("<TJunction>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' In Visual Basic a Nothing string also equals "", so an unset value writes <Name/>
            ' just as an empty one does, while "North" writes <Name>North</Name>.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' Lists are written after all values in a fixed order of major roads, minor roads, then
        ' slopes and intercepts; each child checks its own permission in its own WriteText.
        For Each childItem As MajorRoad In _MajorRoads
            childItem.WriteText(writer)
        Next
        For Each childItem As MinorRoad In _MinorRoads
            childItem.WriteText(writer)
        Next
        For Each childItem As TJunctionSlopeAndIntercept In _SlopeAndIntercepts
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</TJunction>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _MajorRoads.DataChangedEvent, _MinorRoads.DataChangedEvent, _SlopeAndIntercepts.DataChangedEvent
        ' Serves both the value items, hooked by AddHandler, and the three lists, hooked by
        ' Handles.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
