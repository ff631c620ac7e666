Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' The bus settings of a traffic stream: stop and delay weights, weights per path and dispersion.
''' </summary>
Public Class Buses
    Implements IDisposable, Core.IModelObject, TransytResults.IStopDelayWeights

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TrafficStream
    Public ReadOnly Property Parent As TrafficStream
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
    Public ReadOnly Property StationaryTime As DataTypes.DoubleField Implements TransytResults.IStopDelayWeights.StationaryTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StopWeighting As DataTypes.IntNode Implements TransytResults.IStopDelayWeights.StopWeighting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DelayWeighting As DataTypes.IntNode Implements TransytResults.IStopDelayWeights.DelayWeighting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements TransytResults.IStopDelayWeights.AnalysisSetDataGroup
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Advanced As BusesAdvanced
    Private WithEvents _PerPaths As Core.DataCollection(Of BusesPerPath)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property PerPaths As Core.ISortableList(Of BusesPerPath)
        Get
            Return _PerPaths
        End Get
    End Property
    Private ReadOnly Property AdvancedInterface As TransytResults.IDispersionAdvanced Implements TransytResults.IStopDelayWeights.Advanced
        Get
            Return _Advanced
        End Get
    End Property
    Private ReadOnly Property PerPathInterface As Core.ISchemaEnumerable(Of TransytResults.IPathWeight) Implements TransytResults.IStopDelayWeights.PerPath
        Get
            Return _PerPaths
        End Get
    End Property

    Public Sub New(ByVal parentIn As TrafficStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Buses" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Buses")
        _StationaryTime = New DataTypes.DoubleField(Me, "StationaryTime")
        _StopWeighting = New DataTypes.IntNode(Me, "StopWeighting")
        _DelayWeighting = New DataTypes.IntNode(Me, "DelayWeighting")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        _Advanced = New BusesAdvanced(Me, SetDefaults)
        _PerPaths = New Core.DataCollection(Of BusesPerPath)(Me, "PerPath")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StopWeighting)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DelayWeighting)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal itemToClone As Buses)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _StationaryTime = New DataTypes.DoubleField(Me, itemToClone._StationaryTime.Schema)
        _StopWeighting = New DataTypes.IntNode(Me, itemToClone._StopWeighting.Schema)
        _DelayWeighting = New DataTypes.IntNode(Me, itemToClone._DelayWeighting.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _Advanced = New BusesAdvanced(Me, itemToClone._Advanced)
        _PerPaths = New Core.DataCollection(Of BusesPerPath)(Me, itemToClone._PerPaths.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_StationaryTime, _StopWeighting, _DelayWeighting, _AnalysisSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"StationaryTime", "StopWeighting", "DelayWeighting", "AnalysisSetDataGroup"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_Advanced}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"Advanced"}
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
            For Each childItem As BusesPerPath In _PerPaths
                childItem.Dispose()
            Next
            PerPaths.Clear()
            _PerPaths = Nothing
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
        Dim cloneObject As New Buses(DirectCast(parentNode, TrafficStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a Buses, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As Buses = DirectCast(dataNode, Buses)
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
        PerPaths.Clear()
        For Each childItem As BusesPerPath In dataToClone._PerPaths
            _PerPaths.Add(DirectCast(childItem.Merge(Me), BusesPerPath))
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
        PerPaths.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("PerPath")
            Dim childItem As New BusesPerPath(Me, False)
            childItem.WriteXml(childNode)
            _PerPaths.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Buses element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Buses>")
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
        For Each childItem As BusesPerPath In _PerPaths
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Buses>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _PerPaths.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
    ''' <summary>The per-path weighting for the path with this ID, or Nothing when there is none.</summary>
    Public Function FindPerPath(ByVal pathId As String) As BusesPerPath
        Return PerPaths.Where(Function(perPath As BusesPerPath) perPath.PathID.Value = pathId).FirstOrDefault()
    End Function
End Class
End Namespace
