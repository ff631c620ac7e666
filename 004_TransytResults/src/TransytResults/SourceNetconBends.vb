Namespace TransytResults
''' <summary>
''' The bends of a traffic stream source drawing, in order.
''' </summary>
Public Class SourceNetconBends
    Implements IDisposable, Core.IModelObject, BendContracts.IBendList, IBendCollection

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As SourceNetcon
    Public ReadOnly Property Parent As SourceNetcon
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

    Private WithEvents _Bends As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Bends As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend)
        Get
            Return _Bends
        End Get
    End Property
    Private ReadOnly Property IBendList_Bend As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
        Get
            Return _Bends
        End Get
    End Property
    Private ReadOnly Property IBendCollection_Bend As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property

    Public Sub New(ByVal parentIn As SourceNetcon)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Bends" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As SourceNetcon, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Bends")
        _Bends = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend)(Me, "Bend")
        ' As a link source's bends: with defaults the list starts with two bends, the two ends the
        ' diagram draws the source between.
        If SetDefaults Then
            _Bends.Add(New TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend(Me, SetDefaults))
            _Bends.Add(New TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend(Me, SetDefaults))
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As SourceNetcon, ByVal itemToClone As SourceNetconBends)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Bends = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend)(Me, itemToClone._Bends.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend In _Bends
                childItem.Dispose()
            Next
            Bends.Clear()
            _Bends = Nothing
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
        Dim cloneObject As New SourceNetconBends(DirectCast(parentNode, SourceNetcon), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a SourceNetconBends, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As SourceNetconBends = DirectCast(dataNode, SourceNetconBends)
        Bends.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend In dataToClone._Bends
            _Bends.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Bends.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Bend")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend(Me, False)
            childItem.WriteXml(childNode)
            _Bends.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Bends element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Bends>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend In _Bends
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Bends>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
