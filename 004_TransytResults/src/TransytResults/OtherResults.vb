Namespace TransytResults
'''<summary>
'''A branch object of type AOtherResults
'''</summary>
Public Class OtherResults
    Implements System.IDisposable
    Implements Core.IModelObject
    Implements IResultItemCollection

    '''<summary>
    '''Triggered when any child object has ocurred that indicates data of
    '''this object has changed.
    '''</summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler _
    Implements Core.IHierarchyNode.DataChangedEvent

    '''<summary>
    '''A pointer to the parent object.
    '''</summary>
    Private _parent As ResultsSection
    Public ReadOnly Property Parent() As ResultsSection
        Get
            Return _parent
        End Get
    End Property
    Private ReadOnly Property ParentNode() As Core.IModelObject _
    Implements Core.IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    '''<summary>
    '''The schema element that describes this object.
    '''</summary>
    Private ReadOnly _schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

    Private WithEvents _ResultItems As Core.DataCollection(Of AimsunOtherResultItem)
    Private ReadOnly Property ResultItemCollection() As Core.ISchemaEnumerable(Of IResultItemBasic) Implements IResultItemCollection.ResultItem
        Get
            Return _ResultItems
        End Get
    End Property
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property ResultItems() As Core.ISortableList(Of AimsunOtherResultItem)
        Get
            Return _ResultItems
        End Get
    End Property

    '''<summary>
    '''Create a new instance - add to parentIn's collection of instances
    '''</summary>
    Sub New(ByVal parentIn As ResultsSection)
        Me.New(parentIn, True)
    End Sub
    Sub New(ByVal parentIn As ResultsSection, ByVal SetDefaults As Boolean)

        _parent = parentIn
        ' Requires a non-null parent whose schema has an "AOtherResults" child element. The
        ' SetDefaults flag has no effect here because the new collection starts empty.
        _schema = _parent.Schema.Children("AOtherResults")
        _ResultItems = New Core.DataCollection(Of AimsunOtherResultItem)(Me, "ResultItem")
    End Sub

    '''<summary>
    '''Copy constructor - add to parentIn's collection of instances
    '''</summary>
    Sub New(ByVal parentIn As ResultsSection, _
      ByVal itemToClone As OtherResults)
        _parent = parentIn
        _schema = itemToClone.Schema
        ' The copy starts with an empty collection that shares the source's schema. Its items are
        ' filled in afterwards by AddChild, called from Merge.
        _ResultItems = New Core.DataCollection(Of AimsunOtherResultItem)(Me, itemToClone._ResultItems.Schema)
    End Sub

    ''' <summary>
    ''' Has this object been disposed
    ''' </summary>
    Private _isDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property
    ''' <summary>
    ''' Delete the memory used by this object 
    ''' </summary>
    ''' <param name="disposing">Needed by Microsoft's recommended model for disposing objects</param>
    ''' <remarks>Does not remove any references to this object, or remove the 
    ''' object from any collections that it is a member of.  These actions must 
    ''' be done by the caller of this method</remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _isDisposed AndAlso disposing Then
            ' Items are disposed before the collection that holds them. After disposal,
            ' _ResultItems is Nothing, so any later call that touches it throws
            ' NullReferenceException.
            For Each o As AimsunOtherResultItem In _ResultItems
                o.Dispose()
            Next

            _ResultItems.Dispose()
            _ResultItems = Nothing

            _parent = Nothing

        End If
        ' Set even when disposing is False, so a later Dispose(True) will not release the
        ' children.
        _isDisposed = True
    End Sub

    ''' <summary>
    ''' If we're going to dispose, we'd rather get rid of any links to smaller objects first)
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Copy all the information from this object onto the target.
    ''' </summary>
    ''' <param name="cloneTarget">The parent object to copy into.</param>
    Public Function Merge(ByVal cloneTarget As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' cloneTarget must be a ResultsSection, or CType throws InvalidCastException. Merge builds
        ' an empty shell first, then copies the items through AddChild.
        Dim clone As New OtherResults(CType(cloneTarget, ResultsSection), Me)
        clone.AddChild(Me)
        Return clone
    End Function
    ''' <summary>
    ''' Copy all the information from the source onto this objects - used to make
    ''' OtherResults.Clone "immune" to any inheritence added to the cloneTarget
    ''' </summary>
    ''' <param name="cloneSource">The OtherResults object to copy from.</param>
    Public Sub AddChild(ByVal cloneSource As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim source As OtherResults = CType(cloneSource, OtherResults)

        ' Clearing first makes AddChild a replace, not an append, so calling it twice does not
        ' duplicate items.
        ResultItems.Clear()
        For Each resultItem As AimsunOtherResultItem In source._ResultItems

            ' Each item is merged with Me as its target, so the copies point to this object as
            ' parent, not to the source.
            _ResultItems.Add(CType(resultItem.Merge(Me), AimsunOtherResultItem))
        Next
    End Sub

    ''' <summary>
    '''Load the subtree from the provided XmlNode.
    ''' </summary>
    ''' <param name="xmlNode">The XmlNode to load from.</param>
    ''' <remarks>Loads an entire subtree, including adding the root node to the 
    ''' object collection, any children, and their children, etc.</remarks>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        ' Loading replaces the current list. A node with no ResultItem children leaves the list
        ' empty.
        ResultItems.Clear()
        For Each curNode As Xml.XmlNode In xmlNode.SelectNodes("ResultItem")
            ' SetDefaults False leaves each field to whatever the XML supplies.
            Dim newObj As New AimsunOtherResultItem(Me, False)
            newObj.WriteXml(curNode)
            _ResultItems.Add(newObj)
        Next
    End Sub

    ''' <summary>
    ''' Save a part of the subtree to the given filestream.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the schema is not permitted, nothing is written, not even the wrapper tags.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            Return
        End If

        streamWriter.WriteLine("<AOtherResults>")

        For Each o As AimsunOtherResultItem In _ResultItems
            o.WriteText(streamWriter)
        Next

        streamWriter.WriteLine("</AOtherResults>")
    End Sub

    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ResultItems.DataChangedEvent
        ' The sender is passed on unchanged, so listeners see the item that changed, not this
        ' object.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
