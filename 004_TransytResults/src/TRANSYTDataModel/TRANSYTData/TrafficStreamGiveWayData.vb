' Holds a traffic stream's give-way data in three kinds of children. These are ten value items
' paired with LeafNames, one child section (AllMovements) paired with NodeNames, and a list of
' Movement items. Loading, copying, writing and disposing each walk them in that order: value
' items, then the section, then the list. Merge builds an empty clone with the cloning constructor
' and fills it through AddChild, which merges every Movement under the clone. One handler relays
' changes from all three kinds: HookChildren wires the items and the section, and the Handles
' clause wires the list.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' The give-way data of a traffic stream: opposition, capacity, storage, visibility, and its
''' movements.
''' </summary>
Public Class TrafficStreamGiveWayData
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Every constructor sets this and Dispose clears it, so Parent returns Nothing once the object
    ''' is disposed.
    ''' </summary>
    Private _Parent As TrafficStream
    Public ReadOnly Property Parent As TrafficStream
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' This is private, so the parent as a plain IModelObject is reached only through the
    ''' IHierarchyNode interface, while Parent gives callers the typed TrafficStream.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property OpposedTraffic As TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseRR67 As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NumberOfStorageSpaces As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseConnectorTurningRadius As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RadiusOfTurn As DataTypes.DistanceNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VisibilityRestricted As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VisibilityRestrictedBy As TransytResults.VisibilityRestrictedByType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VisibilityRestrictedByLink As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VisibilityRestrictedByTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AllMovements As TransytResults.AllMovements
    ''' <summary>
    ''' Because this is WithEvents, the Handles clause on OnChildDataChanged follows whatever
    ''' collection the field holds. Setting it to Nothing in Dispose therefore also unhooks the
    ''' collection's change event.
    ''' </summary>
    Private WithEvents _Movements As Core.DataCollection(Of Movement)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Movements As Core.ISortableList(Of Movement)
        Get
            Return _Movements
        End Get
    End Property

    Public Sub New(ByVal parentIn As TrafficStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "GiveWayData" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("GiveWayData")
        _OpposedTraffic = New TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType(Me, "OpposedTraffic")
        _UseRR67 = New DataTypes.BoolDataItem(Me, "UseRR67")
        _NumberOfStorageSpaces = New DataTypes.IntNode(Me, "NumberOfStorageSpaces")
        _UseConnectorTurningRadius = New DataTypes.BoolDataItem(Me, "UseConnectorTurningRadius")
        _RadiusOfTurn = New DataTypes.DistanceNode(Me, "RadiusOfTurn")
        _VisibilityRestricted = New DataTypes.BoolDataItem(Me, "VisibilityRestricted")
        _VisibilityRestrictedBy = New TransytResults.VisibilityRestrictedByType(Me, "VisibilityRestrictedBy")
        _VisibilityRestrictedByLink = New Framework.DataModel.Types.MetaString(Me, "VisibilityRestrictedByLink")
        _VisibilityRestrictedByTrafficStream = New Framework.DataModel.Types.MetaString(Me, "VisibilityRestrictedByTrafficStream")
        ' AnalysisSetDataGroup is left out of the InitializeFieldValue calls below, so it keeps
        ' whatever its own constructor gives it.
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        ' SetDefaults is passed on, so AllMovements is defaulted or left for loading together with
        ' this object.
        _AllMovements = New TransytResults.AllMovements(Me, SetDefaults)
        ' The list starts empty in both constructors and is filled only by WriteXml or AddChild.
        _Movements = New Core.DataCollection(Of Movement)(Me, "Movement")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_OpposedTraffic)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseRR67)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfStorageSpaces)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseConnectorTurningRadius)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RadiusOfTurn)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestricted)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestrictedBy)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestrictedByLink)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VisibilityRestrictedByTrafficStream)
        End If
        ' This runs after every field exists, because Leaves and Nodes build their arrays from the
        ' fields. It does not cover _Movements, which the Handles clause already wires.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal itemToClone As TrafficStreamGiveWayData)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _OpposedTraffic = New TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType(Me, itemToClone._OpposedTraffic.Schema)
        _UseRR67 = New DataTypes.BoolDataItem(Me, itemToClone._UseRR67.Schema)
        _NumberOfStorageSpaces = New DataTypes.IntNode(Me, itemToClone._NumberOfStorageSpaces.Schema)
        _UseConnectorTurningRadius = New DataTypes.BoolDataItem(Me, itemToClone._UseConnectorTurningRadius.Schema)
        _RadiusOfTurn = New DataTypes.DistanceNode(Me, itemToClone._RadiusOfTurn.Schema)
        _VisibilityRestricted = New DataTypes.BoolDataItem(Me, itemToClone._VisibilityRestricted.Schema)
        _VisibilityRestrictedBy = New TransytResults.VisibilityRestrictedByType(Me, itemToClone._VisibilityRestrictedBy.Schema)
        _VisibilityRestrictedByLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._VisibilityRestrictedByLink.Schema)
        _VisibilityRestrictedByTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._VisibilityRestrictedByTrafficStream.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        ' AllMovements is built through its own cloning constructor from the source's section, so
        ' the nested structure matches. Its values come later, when AddChild calls its AddChild.
        _AllMovements = New TransytResults.AllMovements(Me, itemToClone._AllMovements)
        _Movements = New Core.DataCollection(Of Movement)(Me, itemToClone._Movements.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' These ten positions must match LeafNames, because AddChild, WriteXml and WriteText pair
        ' them by index. None of the names starts with "@", so WriteText writes every item as an
        ' element.
        Return New Core.IXmlTextSerializable() {_OpposedTraffic, _UseRR67, _NumberOfStorageSpaces, _UseConnectorTurningRadius, _RadiusOfTurn, _VisibilityRestricted, _VisibilityRestrictedBy, _VisibilityRestrictedByLink, _VisibilityRestrictedByTrafficStream, _AnalysisSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"OpposedTraffic", "UseRR67", "NumberOfStorageSpaces", "UseConnectorTurningRadius", "RadiusOfTurn", "VisibilityRestricted", "VisibilityRestrictedBy", "VisibilityRestrictedByLink", "VisibilityRestrictedByTrafficStream", "AnalysisSetDataGroup"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        ' The array has one entry, kept as an array so that the same index loops serve the section
        ' and NodeNames.
        Return New Core.IModelObject() {_AllMovements}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"AllMovements"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    ''' <summary>
    ''' The children are released only on the first call with disposing True, in the order value
    ''' items, section, then list.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                child.Dispose()
            Next
            ' Each Movement is disposed inside the loop, and the list is cleared only after the
            ' loop, because removing items while For Each walks the collection would break the
            ' walk.
            For Each childItem As Movement In _Movements
                childItem.Dispose()
            Next
            Movements.Clear()
            ' Assigning Nothing to the WithEvents field detaches the Handles subscription to the
            ' list's change event.
            _Movements = Nothing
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
        ' parentNode must be a TrafficStream, or the DirectCast throws an InvalidCastException.
        Dim cloneObject As New TrafficStreamGiveWayData(DirectCast(parentNode, TrafficStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a TrafficStreamGiveWayData, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As TrafficStreamGiveWayData = DirectCast(dataNode, TrafficStreamGiveWayData)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
        Next
        ' This replaces the list rather than appending to it. For example, with three Movements
        ' here and two in dataToClone, the list ends with two.
        Movements.Clear()
        For Each childItem As Movement In dataToClone._Movements
            ' Each item added is what the source Movement's Merge returns when given this object
            ' as its parent node.
            _Movements.Add(DirectCast(childItem.Merge(Me), Movement))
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
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            ' The section loads itself through its own WriteXml from the matching direct child
            ' element.
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
        ' Unlike an absent value element, which keeps its value, an absent list always ends empty.
        ' For example, four existing Movements and an element with two Movement children leave
        ' two.
        Movements.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Movement")
            ' SetDefaults is False because WriteXml fills the item straight away. Any value
            ' missing from its element stays as it was constructed, without defaults.
            Dim childItem As New Movement(Me, False)
            childItem.WriteXml(childNode)
            _Movements.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the GiveWayData element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' The check comes before any output, so a schema that is not permitted writes nothing, not
        ' even the enclosing tags.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<GiveWayData>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' AllMovements is written after the value items, then each Movement in list order, before
        ' the closing tag.
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        For Each childItem As Movement In _Movements
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</GiveWayData>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Movements.DataChangedEvent
        ' This one handler serves all three kinds of child: the value items and AllMovements
        ' through HookChildren, and the Movement list through this Handles clause.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
