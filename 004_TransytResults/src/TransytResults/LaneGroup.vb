' Keeps the lane objects of a segment in a unique-id collection. A newly built group starts with
' one default lane, while the cloning constructor leaves the collection empty so that Merge can
' fill it through AddChild with merged copies of each source lane. WriteXml rebuilds the
' collection from the "Lane" child nodes of an XML node. WriteText wraps each lane's own output in
' a Lanes element.
Imports System.IO
Imports System.Xml
Imports Core
Imports SchemaModel

Namespace TransytResults
    ''' <summary>
    ''' The lanes of one FeederPathSegment, held under the schema element "Lanes". Changes in any lane are
    ''' passed on through DataChangedEvent.
    ''' </summary>
    Public Class LaneGroup
        Implements IDisposable, IModelObject, ILaneOwner

#Region " Events "

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region " Parent & Children "

        Public ReadOnly Property Parent() As FeederPathSegment
            Get
                Return _Parent
            End Get
        End Property
        ''' <summary>
        ''' Cleared by Dispose(True), after which Parent returns Nothing.
        ''' </summary>
        Private _Parent As FeederPathSegment
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' Exposes the same collection through the ILaneOwner interface, typed as ILane.
        ''' </summary>
        Private ReadOnly Property ILaneOwner_Lane() As ISchemaEnumerable(Of ILane) Implements ILaneOwner.Lane
            Get
                Return _Lanes
            End Get
        End Property

        ''' <summary>
        ''' Created with the name "Lane", the same element name that WriteXml selects when loading
        ''' lanes.
        ''' </summary>
        Private WithEvents _Lanes As UniqueIdCollection(Of FeederPathSegmentLane)
        <CollectionItem(True, True)>
        Public ReadOnly Property Lanes() As IUniqueIndexed(Of FeederPathSegmentLane)
            Get
                Return _Lanes
            End Get
        End Property

#End Region

#Region " Attributes and Variables "
#End Region

#Region " Constructors "

        Public Sub New(ByVal parentIn As FeederPathSegment)
            Me.New(parentIn, True)
        End Sub
        Public Sub New(ByVal parentIn As FeederPathSegment, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            ' A Nothing parentIn fails here with a NullReferenceException, because the schema is
            ' looked up through the parent.
            _Schema = _Parent.Schema.Children("Lanes")
            _Lanes = New UniqueIdCollection(Of FeederPathSegmentLane)(Me, "Lane")

            ' With defaults the group starts with exactly one lane, and that lane is itself built
            ' with defaults.
            If SetDefaults Then
                _Lanes.Add(New FeederPathSegmentLane(Me, SetDefaults))
            End If
        End Sub
        ''' <summary>
        ''' Shares the source's schemas but creates no lanes; AddChild supplies them.
        ''' </summary>
        Public Sub New(ByVal parentIn As FeederPathSegment, ByVal itemToClone As LaneGroup)
            _Parent = parentIn
            _Schema = itemToClone.Schema
            _Lanes = New UniqueIdCollection(Of FeederPathSegmentLane)(Me, itemToClone._Lanes.Schema)
        End Sub

#End Region

#Region " IDispose "

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        Private _IsDisposed As Boolean

        ''' <summary>
        ''' Disposes every lane before clearing the collection, then drops the references; later
        ''' calls do nothing because of _IsDisposed.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then
                    For Each i As FeederPathSegmentLane In _Lanes
                        i.Dispose()
                    Next
                    _Lanes.Clear()
                    _Lanes = Nothing
                    _Parent = Nothing
                End If
                ' Release unmanaged resources. If disposing is false,
                ' only the following code is executed.

            End If
            _IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Call Dispose(disposing As Boolean) to help cleanup.
            Dispose(True)
            ' Take yourself off the Finalization queue
            ' to prevent finalization code for this object
            ' from executing a second time.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " CopyFrom "

        Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim o As FeederPathSegment = DirectCast(parent, FeederPathSegment)
            Dim newObject As New LaneGroup(o, Me)
            newObject.AddChild(Me)
            Return newObject
        End Function
        ''' <summary>
        ''' Replaces the contents instead of appending, so calling this again does not duplicate
        ''' lanes. Each source lane is merged with this group as its parent, which gives new lane
        ''' objects: a source with three lanes leaves exactly three new lanes here.
        ''' </summary>
        Public Sub AddChild(ByVal sourceObject As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim strongTypedSourceItem As LaneGroup = DirectCast(sourceObject, LaneGroup)

            _Lanes.Clear()
            For Each l As FeederPathSegmentLane In strongTypedSourceItem._Lanes
                _Lanes.Add(DirectCast(l.Merge(Me), FeederPathSegmentLane))
            Next

        End Sub

#End Region

#Region " Read & Write XML "

        ''' <summary>
        ''' Loads rather than saves: existing lanes are removed, then one lane is created per "Lane"
        ''' child node, built without defaults and filled from that node. A node with no Lane
        ''' children leaves the collection empty.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

            _Lanes.Clear()
            For Each ni As XmlNode In xmlNode.SelectNodes("Lane")
                Dim l As New FeederPathSegmentLane(Me, False)
                l.WriteXml(ni)
                _Lanes.Add(l)
            Next
        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

            ' When the schema is not permitted, not even the Lanes wrapper is written; otherwise
            ' each lane decides for itself whether to write anything.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.WriteLine("<Lanes>")
                For Each l As FeederPathSegmentLane In _Lanes
                    l.WriteText(streamWriter)
                Next
                streamWriter.WriteLine("</Lanes>")
            End If

        End Sub

#End Region

#Region " Child Events "

        ''' <summary>
        ''' Forwards changes raised by the collection, passing on the original sender.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Lanes.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

#End Region

    End Class
End Namespace
