Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One side of a pedestrian crossing, with its entry and exit links and its results per time
''' segment.
''' </summary>
Public Class Side
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As PedestrianCrossing
    Public ReadOnly Property Parent As PedestrianCrossing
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
    Public ReadOnly Property FirstVehicleDirection As TransytResults.FirstVehicleDirectionSetting
    ' The kind of kerb at this end, pavement or island (the diagram's side menu); a run gives the
    ' entry link the walk on red style from it to the other side's (PedestrianCrossingMapper.SetupCrossing).
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianCrossingStyle As TransytResults.PedestrianCrossingStyleProperty
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianLookDirection As TransytResults.PedestrianLookSetting
    ' A run gives the saturation flow to the side's entry and exit links and the shares to its
    ' entry link's walk on red data (PedestrianCrossingMapper.SetupCrossing).
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SaturationFlow As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianUnder18s As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianOver60 As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianImpaired As DataTypes.DoubleField
    ' The results of the other pairs of sets, as a stream's are kept.
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ResultSetDataGroup As DataTypes.ResultSetField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EntryLink As EntryLink
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ExitLink As ExitLink
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Modelling As SideModelling
    Private WithEvents _Resultss As Core.TimeSegmentCollection(Of SideResults)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Resultss As Core.ITimeSegmentList(Of SideResults)
        Get
            Return _Resultss
        End Get
    End Property

    Public Sub New(ByVal parentIn As PedestrianCrossing)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Side" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As PedestrianCrossing, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Side")
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _FirstVehicleDirection = New TransytResults.FirstVehicleDirectionSetting(Me, "FirstVehicleDirection")
        _PedestrianCrossingStyle = New TransytResults.PedestrianCrossingStyleProperty(Me, "PedestrianCrossingStyle")
        _PedestrianLookDirection = New TransytResults.PedestrianLookSetting(Me, "PedestrianLookDirection")
        _SaturationFlow = New DataTypes.FlowPcuNode(Me, "SaturationFlow")
        _PedestrianUnder18s = New DataTypes.DoubleField(Me, "PedestrianUnder18s")
        _PedestrianOver60 = New DataTypes.DoubleField(Me, "PedestrianOver60")
        _PedestrianImpaired = New DataTypes.DoubleField(Me, "PedestrianImpaired")
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, "ResultSetDataGroup")
        _EntryLink = New EntryLink(Me, SetDefaults)
        _ExitLink = New ExitLink(Me, SetDefaults)
        _Modelling = New SideModelling(Me, SetDefaults)
        _Resultss = New Core.TimeSegmentCollection(Of SideResults)(Me, "Results")
        If SetDefaults Then
            _Resultss.Add(New SideResults(Me, SetDefaults))
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniqueID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FirstVehicleDirection)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianCrossingStyle)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianLookDirection)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianUnder18s)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianOver60)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianImpaired)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As PedestrianCrossing, ByVal itemToClone As Side)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._UniqueID.Schema)
        _FirstVehicleDirection = New TransytResults.FirstVehicleDirectionSetting(Me, itemToClone._FirstVehicleDirection.Schema)
        _PedestrianCrossingStyle = New TransytResults.PedestrianCrossingStyleProperty(Me, itemToClone._PedestrianCrossingStyle.Schema)
        _PedestrianLookDirection = New TransytResults.PedestrianLookSetting(Me, itemToClone._PedestrianLookDirection.Schema)
        _SaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
        _PedestrianUnder18s = New DataTypes.DoubleField(Me, itemToClone._PedestrianUnder18s.Schema)
        _PedestrianOver60 = New DataTypes.DoubleField(Me, itemToClone._PedestrianOver60.Schema)
        _PedestrianImpaired = New DataTypes.DoubleField(Me, itemToClone._PedestrianImpaired.Schema)
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
        _EntryLink = New EntryLink(Me, itemToClone._EntryLink)
        _ExitLink = New ExitLink(Me, itemToClone._ExitLink)
        _Modelling = New SideModelling(Me, itemToClone._Modelling)
        _Resultss = New Core.TimeSegmentCollection(Of SideResults)(Me, itemToClone._Resultss.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_UniqueID, _FirstVehicleDirection, _PedestrianCrossingStyle, _PedestrianLookDirection, _SaturationFlow, _PedestrianUnder18s, _PedestrianOver60, _PedestrianImpaired, _ResultSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"ID", "FirstVehicleDirection", "PedestrianCrossingStyle", "PedestrianLookDirection", "SaturationFlow", "PedestrianUnder18s", "PedestrianOver60", "PedestrianImpaired", "ResultSetDataGroup"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_EntryLink, _ExitLink, _Modelling}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"EntryLink", "ExitLink", "Modelling"}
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
            For Each childItem As SideResults In _Resultss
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
        Dim cloneObject As New Side(DirectCast(parentNode, PedestrianCrossing), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a Side, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As Side = DirectCast(dataNode, Side)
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
        Resultss.Clear()
        For Each childItem As SideResults In dataToClone._Resultss
            _Resultss.Add(DirectCast(childItem.Merge(Me), SideResults))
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
        Resultss.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Results")
            Dim childItem As New SideResults(Me, False)
            childItem.WriteXml(childNode)
            _Resultss.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Side element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Side>")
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
        For Each childItem As SideResults In _Resultss
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Side>")
    End Sub

    ''' <summary>
    ''' The crossing and side IDs joined as "crossing:side", built afresh on every read.
    ''' </summary>
    Public ReadOnly Property DisplayID As App.TransytHelpers.PedestrianSideId
        Get
            Return New App.TransytHelpers.PedestrianSideId(Parent.UniqueID.Value, UniqueID.Value)
        End Get
    End Property

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Resultss.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
