Namespace TransytResults
''' <summary>
''' The lanes of a traffic stream, indexed by unique ID.
''' </summary>
Public Class LaneCollection
    Implements IDisposable, Core.IModelObject, ILaneOwner

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDataModel.TRANSYTData.TrafficStream
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.TrafficStream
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

    Private WithEvents _Lanes As Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Lanes As Core.IUniqueIndexed(Of TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane)
        Get
            Return _Lanes
        End Get
    End Property
    Private ReadOnly Property LaneInterface As Core.ISchemaEnumerable(Of TransytResults.ILane) Implements TransytResults.ILaneOwner.Lane
        Get
            Return _Lanes
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Lanes" child, so parentIn must not be Nothing.
    ''' With SetDefaults True a new stream starts with one lane; with False the lanes are left for
    ''' a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Lanes")
        _Lanes = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane)(Me, "Lane")
        If SetDefaults Then
            _Lanes.Add(New TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane(Me, SetDefaults))
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal itemToClone As LaneCollection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Lanes = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane)(Me, itemToClone._Lanes.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane In _Lanes
                childItem.Dispose()
            Next
            Lanes.Clear()
            _Lanes = Nothing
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
        Dim cloneObject As New LaneCollection(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.TrafficStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a LaneCollection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As LaneCollection = DirectCast(dataNode, LaneCollection)
        Lanes.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane In dataToClone._Lanes
            _Lanes.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Lanes.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Lane")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane(Me, False)
            childItem.WriteXml(childNode)
            _Lanes.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Lanes element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Lanes>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane In _Lanes
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Lanes>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Lanes.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
