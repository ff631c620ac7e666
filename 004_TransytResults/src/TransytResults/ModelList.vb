Namespace TransytResults
''' <summary>
''' The 3D models placed on the network diagram.
''' </summary>
Public Class ModelList
    Implements IDisposable, Core.IModelObject, BendContracts.IModelList

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As NetconRoot
    Public ReadOnly Property Parent As NetconRoot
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

    Private WithEvents _Models As Core.DataCollection(Of NetconModel)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Models As Core.ISortableList(Of NetconModel)
        Get
            Return _Models
        End Get
    End Property
    Private ReadOnly Property ModelInterface As Core.ISchemaEnumerable(Of BendContracts.IModel) Implements BendContracts.IModelList.Model
        Get
            Return _Models
        End Get
    End Property

    Public Sub New(ByVal parentIn As NetconRoot)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Models" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconRoot, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Models")
        _Models = New Core.DataCollection(Of NetconModel)(Me, "Model")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconRoot, ByVal itemToClone As ModelList)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Models = New Core.DataCollection(Of NetconModel)(Me, itemToClone._Models.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As NetconModel In _Models
                childItem.Dispose()
            Next
            Models.Clear()
            _Models = Nothing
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
        Dim cloneObject As New ModelList(DirectCast(parentNode, NetconRoot), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ModelList, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As ModelList = DirectCast(dataNode, ModelList)
        Models.Clear()
        For Each childItem As NetconModel In dataToClone._Models
            _Models.Add(DirectCast(childItem.Merge(Me), NetconModel))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Models.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Model")
            Dim childItem As New NetconModel(Me, False)
            childItem.WriteXml(childNode)
            _Models.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Models element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Models>")
        For Each childItem As NetconModel In _Models
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Models>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Models.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
