Namespace TransytResults
''' <summary>
''' The crossroads of the network, indexed by unique ID.
''' </summary>
Public Class CrossRoadCopier
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As JunctionBase
    Public ReadOnly Property Parent As JunctionBase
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

    Private WithEvents _CrossRoads As Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.CrossRoad)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property CrossRoads As Core.IUniqueIndexed(Of TRANSYTDataModel.TRANSYTData.CrossRoad)
        Get
            Return _CrossRoads
        End Get
    End Property

    Public Sub New(ByVal parentIn As JunctionBase)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "CrossRoads" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As JunctionBase, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("CrossRoads")
        _CrossRoads = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.CrossRoad)(Me, "CrossRoad")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As JunctionBase, ByVal itemToClone As CrossRoadCopier)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _CrossRoads = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.CrossRoad)(Me, itemToClone._CrossRoads.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.CrossRoad In _CrossRoads
                childItem.Dispose()
            Next
            CrossRoads.Clear()
            _CrossRoads = Nothing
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
        Dim cloneObject As New CrossRoadCopier(DirectCast(parentNode, JunctionBase), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a CrossRoadCopier, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As CrossRoadCopier = DirectCast(dataNode, CrossRoadCopier)
        CrossRoads.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.CrossRoad In dataToClone._CrossRoads
            _CrossRoads.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.CrossRoad))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        CrossRoads.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("CrossRoad")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.CrossRoad(Me, False)
            childItem.WriteXml(childNode)
            _CrossRoads.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the CrossRoads element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<CrossRoads>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.CrossRoad In _CrossRoads
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</CrossRoads>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _CrossRoads.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
