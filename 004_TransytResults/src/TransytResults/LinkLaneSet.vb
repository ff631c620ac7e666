' Holds the lanes of a Link as a collection of LinkLane items and serialises them as a <Lanes>
' element. A new set normally starts with one default lane. Cloning goes through Merge, which
' creates an empty set with the same schema and then merges each source lane in with the new set
' as parent. WriteXml rebuilds the collection from "Lane" child nodes, WriteText writes each lane
' in collection order, and change events from the collection are forwarded as this object's own
' event.
Imports Core
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults


    Public Class LinkLaneSet

        Implements IDisposable, IModelObject, ILaneOwner

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent


        Private _Parent As Link
        Public ReadOnly Property Parent As Link
            Get
                Return _Parent
            End Get
        End Property
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema


        ''' <summary>
        ''' WithEvents so Lanes_DataChanged receives the collection's change events; the same object
        ''' is exposed as ILaneOwner.Lane and as Lanes under two interface types.
        ''' </summary>
        Private WithEvents _Lanes As UniqueIdCollection(Of LinkLane)

        Private ReadOnly Property ILaneOwner_Lane As ISchemaEnumerable(Of ILane) Implements ILaneOwner.Lane
            Get
                Return _Lanes
            End Get
        End Property

        <CollectionItem(True, True)>
        Public ReadOnly Property Lanes As IUniqueIndexed(Of LinkLane)
            Get
                Return _Lanes
            End Get
        End Property

#Region " Constructors "

        Public Sub New(ByVal parentIn As Link)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' With SetDefaults True the set begins with exactly one lane, itself built with defaults;
        ''' with False it begins empty.
        ''' </summary>
        Public Sub New(ByVal parentIn As Link, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            Schema = _Parent.Schema.Children("Lanes")

            _Lanes = New UniqueIdCollection(Of LinkLane)(Me, "Lane")
            If SetDefaults Then
                _Lanes.Add(New LinkLane(Me, SetDefaults))
            End If
        End Sub


        ''' <summary>
        ''' Creates an empty lane collection; no lanes are copied until AddChild runs, as Merge
        ''' does.
        ''' </summary>
        Public Sub New(ByVal parentIn As Link, ByVal itemToClone As LinkLaneSet)
            _Parent = parentIn
            Schema = itemToClone.Schema

            _Lanes = New UniqueIdCollection(Of LinkLane)(Me, itemToClone._Lanes.Schema)

        End Sub

#End Region

#Region " IDisposable Support "

        Private _IsDisposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Each lane is disposed before the collection is cleared and released, so lane objects
        ''' still referenced elsewhere are disposed too.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me._IsDisposed Then
                If disposing Then
                    For Each item In _Lanes
                        item.Dispose()
                    Next
                    _Lanes.Clear()
                    _Lanes = Nothing


                    _Parent = Nothing
                End If

            End If
            Me._IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " ICloneable "

        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Debug.Assert(TypeOf parentIn Is Link)
            Dim typedParent As Link = CType(parentIn, Link)
            Dim clone As New LinkLaneSet(typedParent, Me)
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Replaces the current lanes rather than appending to them: the collection is cleared,
        ''' then each source lane is merged with this set as its new parent, so the copies are
        ''' separate objects owned here.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim typeditem As LinkLaneSet = DirectCast(itemToCopy, LinkLaneSet)

            _Lanes.Clear()
            For Each item In typeditem._Lanes
                _Lanes.Add(DirectCast(item.Merge(Me), LinkLane))
            Next
        End Sub

#End Region

#Region " XML out "


        Private Sub Lanes_DataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _Lanes.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

        ''' <summary>
        ''' Replaces all lanes with those read from xmlNode; each is built with SetDefaults False so
        ''' its values come only from its Lane node, and a node with no Lane children gives an empty
        ''' set.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml
            _Lanes.Clear()
            For Each node As Xml.XmlNode In xmlNode.SelectNodes("Lane")
                Dim newItem As New LinkLane(Me, False)
                newItem.WriteXml(node)
                _Lanes.Add(newItem)
            Next

        End Sub

        ''' <summary>
        ''' Writes nothing when the schema is not permitted; otherwise the lanes appear inside
        ''' &lt;Lanes&gt; in collection order, and each lane writes its own element.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

            If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then
                streamWriter.WriteLine("<Lanes>")

                For Each item As LinkLane In _Lanes

                    item.WriteText(streamWriter)
                Next

                streamWriter.WriteLine("</Lanes>")
            End If
        End Sub

#End Region


    End Class

End Namespace
