Namespace TransytResults
''' <summary>
''' The flares of a traffic stream, in order.
''' </summary>
Public Class FlareCollection
    Implements IDisposable, Core.IModelObject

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

    Private WithEvents _Flares As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Flares As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare)
        Get
            Return _Flares
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Flares" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Flares")
        _Flares = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare)(Me, "Flare")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal itemToClone As FlareCollection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Flares = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare)(Me, itemToClone._Flares.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare In _Flares
                childItem.Dispose()
            Next
            Flares.Clear()
            _Flares = Nothing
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
        Dim cloneObject As New FlareCollection(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.TrafficStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a FlareCollection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As FlareCollection = DirectCast(dataNode, FlareCollection)
        Flares.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare In dataToClone._Flares
            _Flares.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Flares.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Flare")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare(Me, False)
            childItem.WriteXml(childNode)
            _Flares.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Flares element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Flares>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare In _Flares
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Flares>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Flares.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
