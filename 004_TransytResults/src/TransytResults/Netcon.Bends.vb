Imports System.Drawing.Drawing2D


#Region " Class Bends "

Namespace TransytResults
''' <summary>
''' Ordered list of FeederPathSegmentLaneNetconBend items under a FeederPathSegmentLaneNetcon. With defaults it holds two bends. Loading XML or
''' pasting replaces the whole list rather than adding to it.
''' </summary>
Public Class BendList
    Implements Core.IModelObject
    Implements BendContracts.IBendList
    Implements IBendCollection
    Implements IDisposable


#Region " Events "

    ' Use this event to fire when one of your child data items fires its DataChanged event.
    ' This way your parent DataItem is notified and passes this notification up to its parent etc.
    ' Finally the Session receives notification of a change occurring somewhere in the data model,
    ' The viewers can act on this and update themselves as appropriate.
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Changes raised through the collection are passed up with the original sender unchanged.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

#Region " Parents "

    Private _parent As FeederPathSegmentLaneNetcon

    Public ReadOnly Property Parent() As FeederPathSegmentLaneNetcon
        Get
            Return _parent
        End Get
    End Property

    Private ReadOnly Property IParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property


#End Region

#Region " Schema "

    Private ReadOnly _schema As SchemaModel.SchemaElement

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

#End Region

#Region " Children "

#Region " Bend "

    Private WithEvents _Bends As Core.DataCollection(Of FeederPathSegmentLaneNetconBend)

    Private ReadOnly Property IBendListBend() As Core.ISchemaEnumerable(Of BendContracts.IIndexedBend) Implements BendContracts.IBendList.Bend
        Get
            Return _Bends
        End Get
    End Property

    Private ReadOnly Property IBendCollectionBend() As Core.ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
        Get
            Return _Bends
        End Get
    End Property

    <Core.CollectionItem(True, True)> _
    Public ReadOnly Property Bends() As Core.ISortableList(Of FeederPathSegmentLaneNetconBend)
        Get
            Return _Bends
        End Get
    End Property

#End Region

#End Region

#Region " Initialisation "

    Public Sub New(ByVal parentIn As FeederPathSegmentLaneNetcon)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, and its schema must have a "Bends" child. _schema must be set
    ''' before any FeederPathSegmentLaneNetconBend is built, because the FeederPathSegmentLaneNetconBend constructor reads this list's
    ''' Schema.Children("Bend").
    ''' </summary>
    Public Sub New(ByVal parentIn As FeederPathSegmentLaneNetcon, _
                   ByVal SetDefaults As Boolean)
        MyBase.New()
        ' Set parent.
        _parent = parentIn
        ' Set schema.
        _schema = _parent.Schema.Children("Bends")
        ' Create child items.
        _Bends = New Core.DataCollection(Of FeederPathSegmentLaneNetconBend)(Me, "Bend")
        ' SetDefaults is passed on, so each of the two default bends also gets its own defaults.
        ' With SetDefaults False the list stays empty.
        If SetDefaults Then
            ' Add two defaults.
            _Bends.Add(New FeederPathSegmentLaneNetconBend(Me, SetDefaults))
            _Bends.Add(New FeederPathSegmentLaneNetconBend(Me, SetDefaults))
        End If
    End Sub

#End Region

#Region " Clone "

    ' The copy constructor.
    ' This simply performs a deep copy of all members.
    ' Ideally the IPlugin would create a copy and then 
    ' pass the copy to UtilDataModel.Paste() which copies
    ' the values into the original instance.
    Public Sub New(ByVal parentIn As FeederPathSegmentLaneNetcon, _
                   ByVal itemToClone As BendList)
        ' Creates an empty collection with the source's schema. No bends are copied until AddChild
        ' runs.
        MyBase.New()
        ' Set parent.
        _parent = parentIn
        ' Set schema. If we created a dummy item to store the data being imported from XML 
        ' we need to ensure that the schema is valid.
        _schema = itemToClone.Schema
        ' Create child items.
        _Bends = New Core.DataCollection(Of FeederPathSegmentLaneNetconBend)(Me, itemToClone._Bends.Schema)
    End Sub

#End Region

#Region " Disposal "

#Region " IsDisposed "

    ' Use a backing field rather than relying upon the presence or 
    ' otherwise of some other data in order to record wthether the
    ' item has been disposed. Some items may legitimately set themselves 
    ' to Nothing during the course of their life.
    Private _isDisposed As Boolean

    ' By default IsDisposed simply returns this private variable.
    ' In classes where Dispose(True) does not normally set all 
    ' variables to Nothing (i.e. only those variables which need explicit 
    ' disposal) the IsDisposed Property can be overridden
    ' and the disposal status of some variable which Dispose(True) sets
    ' to Nothing should  be checked
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

#End Region

#Region " Dispose "

    ' This procedure is essential otherwise unmanaged code (i.e. action
    ' links) do not get properly disposed.
    ' Dispose any child items first and then this item.

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Is the object not already disposed?
        If Not Me._isDisposed Then
            ' Is the dispose process running?
            If disposing Then
                ' Dispose, release and set to nothing any
                ' child objects here.
                Dim enumerator As IEnumerator(Of FeederPathSegmentLaneNetconBend) = Nothing
                Try
                    enumerator = _Bends.GetEnumerator
                    While enumerator.MoveNext
                        enumerator.Current.Dispose()
                    End While
                Finally
                    If Not enumerator Is Nothing Then
                        enumerator.Dispose()
                    End If
                End Try

                ' Every bend has been disposed by this point, so Clear only drops disposed items.
                _Bends.Clear()
                _Bends = Nothing

                _parent = Nothing
            End If
        End If
        ' Set a flag so we know that the object has been disposed.
        Me._isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Call to the protected Dispose method.
        Dispose(True)
        ' Tell the the garbage collector not to call the Finalize 
        ' method of this instance.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

#Region " Cloning "


    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Cast output parameter to correct type.
        Dim newParent As FeederPathSegmentLaneNetcon = DirectCast(parentIn, FeederPathSegmentLaneNetcon)
        ' Create new object using the copy constructor.
        Dim clone As New BendList(newParent, Me)

        ' Use AddChild() to copy all data.
        clone.AddChild(Me)

        Return DirectCast(clone, Core.IModelObject)

    End Function

    ''' <summary>
    ''' itemIn must be a BendList, or DirectCast throws InvalidCastException. Each source bend is
    ''' copied with Merge(Me), so every copy is a new FeederPathSegmentLaneNetconBend whose parent is this list.
    ''' </summary>
    Public Sub AddChild(ByVal itemIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

        ' Casting is safe because this class can only have the same type of parent.
        Dim itemToPaste As BendList = DirectCast(itemIn, BendList)

        ' Copy any child items.
        _Bends.Clear()
        ' Clear runs before the source is read, so itemIn must be a different list. Passing this
        ' list itself leaves it empty.
        Dim enumerator As IEnumerator(Of FeederPathSegmentLaneNetconBend) = Nothing
        Try
            enumerator = itemToPaste._Bends.GetEnumerator
            While enumerator.MoveNext
                With enumerator.Current
                    _Bends.Add(DirectCast(.Merge(Me), FeederPathSegmentLaneNetconBend))
                End With
            End While
        Finally
            If Not enumerator Is Nothing Then
                enumerator.Dispose()
            End If
        End Try
    End Sub

#End Region

#Region " XML Input "

    ''' <summary>
    ''' Despite its name, this loads from xmlNode. Every Bend element is read, in document order,
    ''' not only the first. Zero Bend elements leave the list empty. Each bend is built without
    ''' defaults, so an Index or Position absent from the XML is not defaulted.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ' Remove any existing child items before
        ' reading their data.
        _Bends.Clear()
        For Each item As System.Xml.XmlNode In xmlNode.SelectNodes("Bend")
            ' The bend is filled from XML before Add, so it joins the list with its data already
            ' loaded.
            Dim child As New FeederPathSegmentLaneNetconBend(Me, False)
            child.WriteXml(item)
            _Bends.Add(child)
        Next item
    End Sub

#End Region

#Region " XML Output "

    ' Generates the XML which represents this DataItem and all the data which descends from it.
    ' Called on the root DataItem, this recursucsively generates all XML associated with the
    ' model data which descends from there. 
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' When not permitted, no Bends element is written at all.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False Then Exit Sub

        ' Write this DataItems opening tag.
        streamWriter.WriteLine("<" & "Bends" & ">")

        ' Current DataItem in scope. All data children regardless of 
        ' complexity wrt XML. Those with one to many attributes and those with
        ' only a few elements
        ' one-to-many attributes and child-items.
        Dim enumerator As IEnumerator(Of FeederPathSegmentLaneNetconBend) = Nothing
        Try
            enumerator = _Bends.GetEnumerator
            While enumerator.MoveNext
                ' A bend whose own schema is not permitted writes nothing. The Bends element then
                ' lists only the bends that were written, and reloading gives that shorter list.
                enumerator.Current.WriteText(streamWriter)
            End While
        Finally
            If Not enumerator Is Nothing Then
                enumerator.Dispose()
            End If
        End Try

        ' Write this DataItems closing tag.
        streamWriter.WriteLine("</" & "Bends" & ">")

    End Sub

#End Region

End Class
End Namespace

#End Region
