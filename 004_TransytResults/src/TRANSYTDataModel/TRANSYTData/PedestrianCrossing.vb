Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One pedestrian crossing: its signals, its sides, its conflicts and where it is drawn.
''' </summary>
Public Class PedestrianCrossing
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified, Core.INamedItem

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TransytResults.NetworkPedestrianCrossings
    Public ReadOnly Property Parent As TransytResults.NetworkPedestrianCrossings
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

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficNode As Framework.DataModel.Types.MetaString
    ' Nearside or Farside: a nearside crossing's pedestrians take 3 s more to clear it (Intergreens).
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CrossingType As TransytResults.CrossingTypeProperty
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianCrossingLabel As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Length As DataTypes.DistanceNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CruiseTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CruiseSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AllowWalkOnRed As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NumberOfLanes As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CrossingWidth As DataTypes.DistanceNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VehicleBunchingScalingFactor As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Signals As PedestrianCrossingSignals
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Conflicts As TransytResults.PedestrianCrossingConflicts
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Netcon As TransytResults.CrossingNetcon
    Private WithEvents _Sides As Core.UniqueIdCollection(Of Side)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Sides As Core.ISchemaList(Of Side)
        Get
            Return _Sides
        End Get
    End Property

    Public Sub New(ByVal parentIn As TransytResults.NetworkPedestrianCrossings)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "PedestrianCrossing" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetworkPedestrianCrossings, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("PedestrianCrossing")
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _TrafficNode = New Framework.DataModel.Types.MetaString(Me, "TrafficNode")
        _CrossingType = New TransytResults.CrossingTypeProperty(Me, "CrossingType")
        _PedestrianCrossingLabel = New Framework.DataModel.Types.MetaString(Me, "PedestrianCrossingLabel")
        _Length = New DataTypes.DistanceNode(Me, "Length")
        _CruiseTime = New DataTypes.DoubleField(Me, "CruiseTime")
        _CruiseSpeed = New DataTypes.SpeedNode(Me, "CruiseSpeed")
        _AllowWalkOnRed = New DataTypes.BoolDataItem(Me, "AllowWalkOnRed")
        _NumberOfLanes = New DataTypes.IntNode(Me, "NumberOfLanes")
        _CrossingWidth = New DataTypes.DistanceNode(Me, "CrossingWidth")
        _VehicleBunchingScalingFactor = New DataTypes.IntNode(Me, "VehicleBunchingScalingFactor")
        _Signals = New PedestrianCrossingSignals(Me, SetDefaults)
        _Conflicts = New TransytResults.PedestrianCrossingConflicts(Me, SetDefaults)
        _Netcon = New TransytResults.CrossingNetcon(Me, SetDefaults)
        _Sides = New Core.UniqueIdCollection(Of Side)(Me, "Side")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniqueID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficNode)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CrossingType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianCrossingLabel)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Length)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseSpeed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowWalkOnRed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfLanes)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CrossingWidth)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleBunchingScalingFactor)
            ' A crossing has a side at each end of its drawing: side 1 at the start bend, side 2 at
            ' the end (the "crossing:side" IDs of connectors and locations).
            For Each sideId As String In {"1", "2"}
                Dim side As New Side(Me, SetDefaults)
                side.UniqueID.Value = sideId
                _Sides.Add(side)
            Next
            NameSideLinks(_UniqueID.Value)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetworkPedestrianCrossings, ByVal itemToClone As PedestrianCrossing)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._UniqueID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _TrafficNode = New Framework.DataModel.Types.MetaString(Me, itemToClone._TrafficNode.Schema)
        _CrossingType = New TransytResults.CrossingTypeProperty(Me, itemToClone._CrossingType.Schema)
        _PedestrianCrossingLabel = New Framework.DataModel.Types.MetaString(Me, itemToClone._PedestrianCrossingLabel.Schema)
        _Length = New DataTypes.DistanceNode(Me, itemToClone._Length.Schema)
        _CruiseTime = New DataTypes.DoubleField(Me, itemToClone._CruiseTime.Schema)
        _CruiseSpeed = New DataTypes.SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
        _AllowWalkOnRed = New DataTypes.BoolDataItem(Me, itemToClone._AllowWalkOnRed.Schema)
        _NumberOfLanes = New DataTypes.IntNode(Me, itemToClone._NumberOfLanes.Schema)
        _CrossingWidth = New DataTypes.DistanceNode(Me, itemToClone._CrossingWidth.Schema)
        _VehicleBunchingScalingFactor = New DataTypes.IntNode(Me, itemToClone._VehicleBunchingScalingFactor.Schema)
        _Signals = New PedestrianCrossingSignals(Me, itemToClone._Signals)
        _Conflicts = New TransytResults.PedestrianCrossingConflicts(Me, itemToClone._Conflicts)
        _Netcon = New TransytResults.CrossingNetcon(Me, itemToClone._Netcon)
        _Sides = New Core.UniqueIdCollection(Of Side)(Me, itemToClone._Sides.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_UniqueID, _Name, _Description, _TrafficNode, _CrossingType, _PedestrianCrossingLabel, _Length, _CruiseTime, _CruiseSpeed, _AllowWalkOnRed, _NumberOfLanes, _CrossingWidth, _VehicleBunchingScalingFactor}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"ID", "Name", "Description", "TrafficNode", "CrossingType", "PedestrianCrossingLabel", "Length", "CruiseTime", "CruiseSpeed", "AllowWalkOnRed", "NumberOfLanes", "CrossingWidth", "VehicleBunchingScalingFactor"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_Signals, _Conflicts, _Netcon}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"Signals", "Conflicts", "Netcon"}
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
                DirectCast(child, IDisposable).Dispose()
            Next
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                child.Dispose()
            Next
            For Each childItem As Side In _Sides
                childItem.Dispose()
            Next
            Sides.Clear()
            _Sides = Nothing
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
        Dim cloneObject As New PedestrianCrossing(DirectCast(parentNode, TransytResults.NetworkPedestrianCrossings), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a PedestrianCrossing, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As PedestrianCrossing = DirectCast(dataNode, PedestrianCrossing)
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
        Sides.Clear()
        For Each childItem As Side In dataToClone._Sides
            _Sides.Add(DirectCast(childItem.Merge(Me), Side))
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
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
        Sides.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Side")
            Dim childItem As New Side(Me, False)
            childItem.WriteXml(childNode)
            _Sides.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the PedestrianCrossing element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<PedestrianCrossing>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        For Each childItem As Side In _Sides
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</PedestrianCrossing>")
    End Sub

    ''' <summary>
    ''' Passes a child's change on with the child kept as sender. A new ID (given when the crossing
    ''' is added, copied or renamed) renames the sides' links.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Sides.DataChangedEvent
        If sender Is _UniqueID Then NameSideLinks(DirectCast(e, Core.ValueChange(Of String))._newValue)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Names the sides' entry and exit links after the crossing and the side ("P1:1E", "P1:1X"),
    ''' the forms the diagram writes into an OD location's entries and exits and the OD reference
    ''' cleaner keeps: the flow allocation and the routes take every link by its own ID.
    ''' </summary>
    Private Sub NameSideLinks(ByVal crossingId As String)
        For Each side As Side In _Sides
            side.EntryLink.UniqueID.Value = crossingId & ":" & side.UniqueID.Value & "E"
            side.ExitLink.UniqueID.Value = crossingId & ":" & side.UniqueID.Value & "X"
        Next
    End Sub

    ''' <summary>The controller stream named in this crossing's signals, or Nothing.</summary>
    Public ReadOnly Property ControllerStreamObj As ControllerStream
        Get
            Return Parent.Parent.GetControllerStream(Signals.ControllerStream.Value)
        End Get
    End Property

    ''' <summary>The controller stream's phase that controls this crossing, or Nothing.</summary>
    Public ReadOnly Property PhaseObj As SignalPhase
        Get
            Return FindPhase(Signals.Phase.Value)
        End Get
    End Property

    ''' <summary>The controller stream's second phase for this crossing, or Nothing.</summary>
    Public ReadOnly Property Phase2Obj As SignalPhase
        Get
            Return FindPhase(Signals.Phase2.Value)
        End Get
    End Property

    Private Function FindPhase(ByVal phaseId As String) As SignalPhase
        Dim controllerStream As ControllerStream = Parent.Parent.GetControllerStream(Signals.ControllerStream.Value)
        If controllerStream Is Nothing Then Return Nothing
        Return controllerStream.Phases.Phases(phaseId)
    End Function
End Class
End Namespace
