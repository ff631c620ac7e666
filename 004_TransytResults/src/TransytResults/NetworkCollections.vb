Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports SchemaModel

Namespace TransytResults
''' <summary>
'''  Defines the Collections of Collection
''' </summary>
Public Class NetworkCollections : Implements IDisposable, IModelObject
    ''' <summary>
    '''  Occurs when the data is changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    '''  Stream the parent
    ''' </summary>
    Public Readonly Property Parent As Network
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    '''  Stream the parent
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    '''  Stream the parent
    ''' </summary>
    Dim _Parent As Network
    ''' <summary>
    '''  stream the Schema
    ''' </summary>
    Public Readonly Property  Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
    ''' <summary>
    '''  stream the Schema
    ''' </summary>
    Private  ReadOnly _Schema As SchemaModel.SchemaElement
   ''' <summary>
   '''  stream the Collections
   ''' </summary>
   Private WithEvents _Collections As UniqueIdCollection(Of Collection)
    ''' <summary>
    '''  return the Collections
    ''' </summary>
    <CollectionItem(True, True)>
    Public ReadOnly Property Collections() As IUniqueIndexed(Of Collection)
        Get
            Return _Collections
        End Get
    End Property
    ''' <summary>
    '''  Create a new NetworkCollections.
    ''' </summary>
    Public Sub New(ByVal parentIn As Network)
        Me.new(parentIn, True)
    End Sub
    ''' <summary>
    '''  Initialise the new NetworkCollections 
    ''' </summary>
    Public Sub New(ByVal parentIn As Network, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' This needs a non-null parent whose schema has a "Collections" child.
        _Schema = _Parent.Schema.Children("Collections")
         _Collections = New UniqueIdCollection(Of Collection)(Me, "Collection")
    End Sub
    ''' <summary>
    '''  Clone an existing NetworkCollections
    ''' </summary>
    Public Sub New(ByVal parentIn As Network, ByVal itemToClone As NetworkCollections)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        ' This shares the source's schemas but starts with an empty list.
        _Collections = New UniqueIdCollection(Of Collection)(Me, itemToClone._Collections.Schema)
    End Sub
#Region "IDisposable Support"
    ''' <summary>
    '''  To detect redundant calls
    ''' </summary>
    Private _isDisposed As Boolean
    ''' <summary>
    '''  To detect redundant calls
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property
    ''' <summary>
    '''  Dispose of the current object.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then
                   ' Children are disposed before the list is cleared and released. After this the
                   ' list is Nothing, so the object must not be used again.
                   For Each itemIn In _Collections
                    itemIn.Dispose()
                Next 
                _Collections.Clear()
                _Collections = Nothing
                _Parent = Nothing
            End If
        End If
        ' This is set on every call, so a repeated Dispose does nothing.
        _isDisposed = True
    End Sub
    '''<summary>
    ''' Dispose of the current object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#Region "Core.IModelObject Support"
    ''' <summary>
    '''  Create a copy of the current item
    ''' </summary>
    Public Function Merge(ByVal Parent As Core.IModelObject) As Core.IModelObject Implements IModelObject.Merge
        Dim newParent As Network = CType(Parent, Network)
        Dim newItem As New NetworkCollections(newParent, Me)
        ' The copy starts empty. AddChild then fills it with merged children whose parent is the
        ' new item, not this one.
        newItem.AddChild(Me)
        Return newItem
    End Function
#End Region
#Region "IHierarchyNode support"
    ''' <summary>
    '''  Assign the values from ItemIn_to_Assign to the current item
    ''' </summary>
    Public Sub AddChild(ByVal ItemIn_to_Assign As Core.IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim Item As NetworkCollections = CType(ItemIn_to_Assign, NetworkCollections)
        ' Assigning replaces the current contents rather than appending to them.
        _Collections.Clear()
        For Each itemIn As Collection In Item._Collections
            ' Each child is copied through Merge with this item as the new parent, so the copies
            ' are not shared with the source.
            Me._Collections.Add(CType(itemIn.Merge(Me), Collection))
        Next
    End Sub
    ''' <summary>
    '''  Read in the xml node
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode_In As System.Xml.XmlNode) Implements IModelObject.WriteXml
        ' Despite its name, this reads from XML. It replaces the list with one new Collection per
        ' "Collection" child element, in document order, and leaves the list empty when there are
        ' none.
        _Collections.Clear()
           For Each xmlNode As System.Xml.XmlNode In xmlNode_In.SelectNodes("Collection")
            ' False is passed so values come from the XML rather than from defaults.
            Dim newChild As New Collection(Me, False)
            newChild.WriteXml(xmlNode)
            _Collections.Add(newChild)
        Next
     End Sub
    ''' <summary>
    '''  Write out the Data to a streamwriter
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter_OUT As IO.StreamWriter) Implements IModelObject.WriteText
        ' When the schema is not permitted, nothing is written, not even empty Collections tags.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then
            streamWriter_OUT.WriteLine("<Collections>")
            For Each Child In _Collections
                Child.WriteText(streamWriter_OUT)
            Next
            streamWriter_OUT.WriteLine("</Collections>")
       End If
    End Sub
#End Region
    ''' <summary>
    '''  Pass on a change in the Collections.
    ''' </summary>
    Private Sub Collections_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Collections.DataChangedEvent
        ' The original sender is passed on, so listeners see which node changed.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
