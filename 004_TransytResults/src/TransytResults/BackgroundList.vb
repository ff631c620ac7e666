Namespace TransytResults
''' <summary>
''' The background images drawn behind the network diagram.
''' </summary>
Public Class BackgroundList
    Implements IDisposable, Core.IModelObject, BendContracts.IBackgroundList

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

    Private WithEvents _Backgrounds As Core.DataCollection(Of NetconBackground)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Backgrounds As Core.ISortableList(Of NetconBackground)
        Get
            Return _Backgrounds
        End Get
    End Property
    Private ReadOnly Property BackgroundInterface As Core.ISchemaEnumerable(Of BendContracts.IBackground) Implements BendContracts.IBackgroundList.Background
        Get
            Return _Backgrounds
        End Get
    End Property

    Public Sub New(ByVal parentIn As NetconRoot)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Backgrounds" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconRoot, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Backgrounds")
        _Backgrounds = New Core.DataCollection(Of NetconBackground)(Me, "Background")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconRoot, ByVal itemToClone As BackgroundList)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Backgrounds = New Core.DataCollection(Of NetconBackground)(Me, itemToClone._Backgrounds.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As NetconBackground In _Backgrounds
                childItem.Dispose()
            Next
            Backgrounds.Clear()
            _Backgrounds = Nothing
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
        Dim cloneObject As New BackgroundList(DirectCast(parentNode, NetconRoot), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a BackgroundList, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As BackgroundList = DirectCast(dataNode, BackgroundList)
        Backgrounds.Clear()
        For Each childItem As NetconBackground In dataToClone._Backgrounds
            _Backgrounds.Add(DirectCast(childItem.Merge(Me), NetconBackground))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Backgrounds.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Background")
            Dim childItem As New NetconBackground(Me, False)
            childItem.WriteXml(childNode)
            _Backgrounds.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Backgrounds element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Backgrounds>")
        For Each childItem As NetconBackground In _Backgrounds
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Backgrounds>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Backgrounds.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
