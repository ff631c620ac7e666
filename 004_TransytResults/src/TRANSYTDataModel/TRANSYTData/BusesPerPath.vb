Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' The bus stop and delay weights of one path through a traffic stream.
''' </summary>
Public Class BusesPerPath
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Framework.DataModel.IHasIndex, TransytResults.IPathWeight

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As Buses
    Public ReadOnly Property Parent As Buses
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
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PathID As Framework.DataModel.Types.MetaString Implements TransytResults.IPathWeight.PathID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StationaryTime As DataTypes.DoubleField Implements TransytResults.IPathWeight.StationaryTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StopWeighting As DataTypes.IntNode Implements TransytResults.IPathWeight.StopWeighting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DelayWeighting As DataTypes.IntNode Implements TransytResults.IPathWeight.DelayWeighting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements TransytResults.IPathWeight.AnalysisSetDataGroup

    Public Sub New(ByVal parentIn As Buses)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "PerPath" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As Buses, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("PerPath")
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _PathID = New Framework.DataModel.Types.MetaString(Me, "PathID")
        _StationaryTime = New DataTypes.DoubleField(Me, "StationaryTime")
        _StopWeighting = New DataTypes.IntNode(Me, "StopWeighting")
        _DelayWeighting = New DataTypes.IntNode(Me, "DelayWeighting")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PathID)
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
    Public Sub New(ByVal parentIn As Buses, ByVal itemToClone As BusesPerPath)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _PathID = New Framework.DataModel.Types.MetaString(Me, itemToClone._PathID.Schema)
        _StationaryTime = New DataTypes.DoubleField(Me, itemToClone._StationaryTime.Schema)
        _StopWeighting = New DataTypes.IntNode(Me, itemToClone._StopWeighting.Schema)
        _DelayWeighting = New DataTypes.IntNode(Me, itemToClone._DelayWeighting.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_Index, _PathID, _StationaryTime, _StopWeighting, _DelayWeighting, _AnalysisSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@Index", "PathID", "StationaryTime", "StopWeighting", "DelayWeighting", "AnalysisSetDataGroup"}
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
        Dim cloneObject As New BusesPerPath(DirectCast(parentNode, Buses), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a BusesPerPath, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As BusesPerPath = DirectCast(dataNode, BusesPerPath)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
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
    End Sub
    ''' <summary>
    ''' Writes the PerPath element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<PerPath")
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</PerPath>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
