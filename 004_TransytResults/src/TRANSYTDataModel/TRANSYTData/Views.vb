Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' The saved camera views of the network diagram.
''' </summary>
Public Class Views
    Implements IDisposable, Core.IModelObject, BendContracts.IViewList

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TransytResults.NetconRoot
    Public ReadOnly Property Parent As TransytResults.NetconRoot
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

    Private WithEvents _Items As Core.DataCollection(Of View)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Views As Core.ISortableList(Of View)
        Get
            Return _Items
        End Get
    End Property
    Private ReadOnly Property ViewInterface As Core.ISchemaEnumerable(Of Framework.FrameworkData.IFrameworkView) Implements BendContracts.IViewList.View
        Get
            Return _Items
        End Get
    End Property

    Public Sub New(ByVal parentIn As TransytResults.NetconRoot)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Views" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetconRoot, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Views")
        _Items = New Core.DataCollection(Of View)(Me, "View")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetconRoot, ByVal itemToClone As Views)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Items = New Core.DataCollection(Of View)(Me, itemToClone._Items.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As View In _Items
                childItem.Dispose()
            Next
            Views.Clear()
            _Items = Nothing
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
        Dim cloneObject As New Views(DirectCast(parentNode, TransytResults.NetconRoot), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a Views, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As Views = DirectCast(dataNode, Views)
        Views.Clear()
        For Each childItem As View In dataToClone._Items
            _Items.Add(DirectCast(childItem.Merge(Me), View))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Views.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("View")
            Dim childItem As New View(Me, False)
            childItem.WriteXml(childNode)
            _Items.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Views element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Views>")
        For Each childItem As View In _Items
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Views>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Items.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
