' Holds one path segment's walk-on-red settings as ten value items plus a list of conflicts, and
' moves them between XML, a text stream and copies of itself. The value items travel together
' through the parallel Leaves and LeafNames arrays, so construction, load, write, copy and dispose
' each handle them in one loop, while the conflict list is handled separately after them. Change
' events from the items are hooked in HookChildren, and those from the list arrive through its
' WithEvents field; both are raised again from this object. Merge builds an empty clone with the
' cloning constructor and then fills it through AddChild.
Namespace TransytResults
''' <summary>
''' Walk-on-red data of a path segment: how pedestrians cross against the traffic and the conflicts
''' they cross.
''' </summary>
Public Class ConflictCollection
    Implements IDisposable, Core.IModelObject, IConflictOwner

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Dispose sets this to Nothing, so Parent and the hierarchy parent both return Nothing
    ''' afterwards.
    ''' </summary>
    Private _Parent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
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
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianTrafficDirection As FirstVehicleDirectionSetting Implements IConflictOwner.PedestrianTrafficDirection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianLookDirection As PedestrianLookSetting Implements IConflictOwner.PedestrianLookDirection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianCrossingStyle As PedestrianCrossingSetting Implements IConflictOwner.PedestrianCrossingStyle
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NumberOfLanes As DataTypes.IntNode Implements IConflictOwner.NumberOfLanes
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CrossingWidth As DataTypes.DistanceNode Implements IConflictOwner.CrossingWidth
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VehicleBunchingScalingFactor As DataTypes.IntNode Implements IConflictOwner.VehicleBunchingScalingFactor
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianUnder18s As DataTypes.DoubleField Implements IConflictOwner.PedestrianUnder18s
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianOver60 As DataTypes.DoubleField Implements IConflictOwner.PedestrianOver60
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianImpaired As DataTypes.DoubleField Implements IConflictOwner.PedestrianImpaired
    ''' <summary>
    ''' Not part of IConflictOwner and not given a default by the SetDefaults constructor, yet it is
    ''' loaded, written, copied and disposed with the other items because it is the last entry of
    ''' Leaves.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
    ''' <summary>
    ''' Declared WithEvents so that OnChildDataChanged receives the list's changes through its
    ''' Handles clause; assigning Nothing to this field in Dispose detaches that handler.
    ''' </summary>
    Private WithEvents _Conflicts As Core.DataCollection(Of PathSegmentWalkOnRedConflict)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Conflicts As Core.ISortableList(Of PathSegmentWalkOnRedConflict)
        Get
            Return _Conflicts
        End Get
    End Property
    ''' <summary>
    ''' Gives IConflictOwner the same collection instance as Conflicts, typed by the conflict
    ''' interface, so changes made through either are seen by both.
    ''' </summary>
    Private ReadOnly Property ConflictInterface As Core.ISchemaEnumerable(Of IWalkOnRedConflict) Implements IConflictOwner.Conflict
        Get
            Return _Conflicts
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "WalkOnRedData" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("WalkOnRedData")
        _PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
        _PedestrianLookDirection = New PedestrianLookSetting(Me, "PedestrianLookDirection")
        _PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, "PedestrianCrossingStyle")
        _NumberOfLanes = New DataTypes.IntNode(Me, "NumberOfLanes")
        _CrossingWidth = New DataTypes.DistanceNode(Me, "CrossingWidth")
        _VehicleBunchingScalingFactor = New DataTypes.IntNode(Me, "VehicleBunchingScalingFactor")
        _PedestrianUnder18s = New DataTypes.DoubleField(Me, "PedestrianUnder18s")
        _PedestrianOver60 = New DataTypes.DoubleField(Me, "PedestrianOver60")
        _PedestrianImpaired = New DataTypes.DoubleField(Me, "PedestrianImpaired")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        ' The element name "Conflict" given here is the one WriteXml selects when it reloads the
        ' list.
        _Conflicts = New Core.DataCollection(Of PathSegmentWalkOnRedConflict)(Me, "Conflict")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianTrafficDirection)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianLookDirection)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianCrossingStyle)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfLanes)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CrossingWidth)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleBunchingScalingFactor)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianUnder18s)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianOver60)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianImpaired)
            ' The default state holds exactly one conflict, itself built with defaults; without
            ' SetDefaults the list starts empty.
            _Conflicts.Add(New PathSegmentWalkOnRedConflict(Me, SetDefaults))
        End If
        ' Only the value items are hooked here; the conflict list is already wired through
        ' WithEvents, so it must not also be hooked here, or each of its changes would be passed
        ' on twice.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, ByVal itemToClone As ConflictCollection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
        _PedestrianLookDirection = New PedestrianLookSetting(Me, itemToClone._PedestrianLookDirection.Schema)
        _PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, itemToClone._PedestrianCrossingStyle.Schema)
        _NumberOfLanes = New DataTypes.IntNode(Me, itemToClone._NumberOfLanes.Schema)
        _CrossingWidth = New DataTypes.DistanceNode(Me, itemToClone._CrossingWidth.Schema)
        _VehicleBunchingScalingFactor = New DataTypes.IntNode(Me, itemToClone._VehicleBunchingScalingFactor.Schema)
        _PedestrianUnder18s = New DataTypes.DoubleField(Me, itemToClone._PedestrianUnder18s.Schema)
        _PedestrianOver60 = New DataTypes.DoubleField(Me, itemToClone._PedestrianOver60.Schema)
        _PedestrianImpaired = New DataTypes.DoubleField(Me, itemToClone._PedestrianImpaired.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        _Conflicts = New Core.DataCollection(Of PathSegmentWalkOnRedConflict)(Me, itemToClone._Conflicts.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_PedestrianTrafficDirection, _PedestrianLookDirection, _PedestrianCrossingStyle, _NumberOfLanes, _CrossingWidth, _VehicleBunchingScalingFactor, _PedestrianUnder18s, _PedestrianOver60, _PedestrianImpaired, _DemandSetDataGroup}
    End Function
    ''' <summary>
    ''' Must keep the same order and length as Leaves, because every loop indexes both arrays by the
    ''' same position. For example, index 4 pairs _CrossingWidth with "CrossingWidth". A shorter
    ''' LeafNames would throw in WriteXml and WriteText.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"PedestrianTrafficDirection", "PedestrianLookDirection", "PedestrianCrossingStyle", "NumberOfLanes", "CrossingWidth", "VehicleBunchingScalingFactor", "PedestrianUnder18s", "PedestrianOver60", "PedestrianImpaired", "DemandSetDataGroup"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            ' Each conflict is disposed before the list is cleared, because after Clear the items
            ' can no longer be reached from here.
            For Each childItem As PathSegmentWalkOnRedConflict In _Conflicts
                childItem.Dispose()
            Next
            ' Conflicts and _Conflicts are the same object, so this clears the list that was just
            ' iterated.
            Conflicts.Clear()
            _Conflicts = Nothing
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
        ' DirectCast throws InvalidCastException unless parentNode is a PathSegmentsPathSegment;
        ' the clone is owned by parentNode, not by this object's parent.
        Dim cloneObject As New ConflictCollection(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ConflictCollection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As ConflictCollection = DirectCast(dataNode, ConflictCollection)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Pairs the items by position, which holds because both objects build Leaves in the same
        ' order.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        ' Runs before dataToClone's list is read, so dataNode must be a different instance, or its
        ' conflicts would be cleared before they are copied; Merge always passes the original to a
        ' fresh clone.
        Conflicts.Clear()
        For Each childItem As PathSegmentWalkOnRedConflict In dataToClone._Conflicts
            ' Each conflict is merged with this object as its parent, so the copies belong to this
            ' collection rather than sharing items with dataToClone.
            _Conflicts.Add(DirectCast(childItem.Merge(Me), PathSegmentWalkOnRedConflict))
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
            ' A bare name selects direct child elements only, and the first one wins if there are
            ' duplicates.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        ' Unlike the value items, the list is emptied even when sourceNode has no Conflict
        ' element, so such a load leaves no conflicts. Two Conflict elements give a list of two,
        ' in document order.
        Conflicts.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Conflict")
            ' Built with SetDefaults False because its values come straight from childNode on the
            ' next line.
            Dim childItem As New PathSegmentWalkOnRedConflict(Me, False)
            childItem.WriteXml(childNode)
            _Conflicts.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the WalkOnRedData element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' The permission check covers the whole element, so when it fails neither the value items
        ' nor the conflicts are written.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<WalkOnRedData>")
        Dim myLeaves = Leaves()
        ' The items are written with Write, not WriteLine, so all ten land on one line after the
        ' opening tag; each value is inserted exactly as GetXmlText returns it.
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' The conflicts follow the value items in list order, and each writes its own element.
        For Each childItem As PathSegmentWalkOnRedConflict In _Conflicts
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</WalkOnRedData>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Conflicts.DataChangedEvent
        ' Also handles events from _Conflicts, where the sender is whatever the collection passes.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
