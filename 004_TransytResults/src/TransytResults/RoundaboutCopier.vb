Namespace TransytResults
''' <summary>
''' The roundabouts of the network, indexed by unique ID.
''' </summary>
Public Class RoundaboutCopier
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

    Private WithEvents _Roundabouts As Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.Roundabout)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Roundabouts As Core.IUniqueIndexed(Of TRANSYTDataModel.TRANSYTData.Roundabout)
        Get
            Return _Roundabouts
        End Get
    End Property

    Public Sub New(ByVal parentIn As JunctionBase)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Roundabouts" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As JunctionBase, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Roundabouts")
        _Roundabouts = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.Roundabout)(Me, "Roundabout")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As JunctionBase, ByVal itemToClone As RoundaboutCopier)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Roundabouts = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.Roundabout)(Me, itemToClone._Roundabouts.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.Roundabout In _Roundabouts
                childItem.Dispose()
            Next
            Roundabouts.Clear()
            _Roundabouts = Nothing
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
        Dim cloneObject As New RoundaboutCopier(DirectCast(parentNode, JunctionBase), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a RoundaboutCopier, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As RoundaboutCopier = DirectCast(dataNode, RoundaboutCopier)
        Roundabouts.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.Roundabout In dataToClone._Roundabouts
            _Roundabouts.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.Roundabout))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Roundabouts.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Roundabout")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.Roundabout(Me, False)
            childItem.WriteXml(childNode)
            _Roundabouts.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Roundabouts element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Roundabouts>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.Roundabout In _Roundabouts
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Roundabouts>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Roundabouts.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
