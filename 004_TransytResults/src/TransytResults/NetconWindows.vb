Namespace TransytResults
''' <summary>
''' The diagram windows of the data file.
''' </summary>
Public Class NetconWindows
    Implements IDisposable, Core.IModelObject, BendContracts.IWindowList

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

    Private WithEvents _Windows As Core.DataCollection(Of NetconWindow)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Windows As Core.ISortableList(Of NetconWindow)
        Get
            Return _Windows
        End Get
    End Property
    Private ReadOnly Property WindowInterface As Core.ISchemaEnumerable(Of BendContracts.IWindow) Implements BendContracts.IWindowList.Window
        Get
            Return _Windows
        End Get
    End Property

    Public Sub New(ByVal parentIn As NetconRoot)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Windows" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconRoot, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Windows")
        _Windows = New Core.DataCollection(Of NetconWindow)(Me, "Window")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconRoot, ByVal itemToClone As NetconWindows)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Windows = New Core.DataCollection(Of NetconWindow)(Me, itemToClone._Windows.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As NetconWindow In _Windows
                childItem.Dispose()
            Next
            Windows.Clear()
            _Windows = Nothing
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
        Dim cloneObject As New NetconWindows(DirectCast(parentNode, NetconRoot), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a NetconWindows, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As NetconWindows = DirectCast(dataNode, NetconWindows)
        Windows.Clear()
        For Each childItem As NetconWindow In dataToClone._Windows
            _Windows.Add(DirectCast(childItem.Merge(Me), NetconWindow))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Windows.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Window")
            Dim childItem As New NetconWindow(Me, False)
            childItem.WriteXml(childNode)
            _Windows.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Windows element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Windows>")
        For Each childItem As NetconWindow In _Windows
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Windows>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Windows.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
