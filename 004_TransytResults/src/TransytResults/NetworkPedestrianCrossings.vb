' Keeps a network's pedestrian crossings as one node of the model hierarchy, in a collection
' indexed by unique id. Crossings are filled from XML elements named PedestrianCrossing, copied
' from another instance through Merge and AddChild, and written out as a PedestrianCrossings text
' block. Change events raised by the collection are passed on as this object's own
' DataChangedEvent. Dispose disposes every crossing and then drops the collection and the parent,
' so the object should not be used afterwards.
Imports Core
Imports SchemaModel
Imports System.Xml
Imports System.IO

Namespace TransytResults

    Public Class NetworkPedestrianCrossings
        Implements IDisposable, Core.IModelObject

        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' The owning network, returned both as its concrete type and, through NodeParent, as the
        ''' hierarchy parent.
        ''' </summary>
        Private _Parent As TRANSYTDataModel.TRANSYTData.Network
        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.Network
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly Property NodeParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly _Schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so the collection's DataChangedEvent reaches
        ''' PedestrianCrossings_DataChanged below.
        ''' </summary>
        Private WithEvents _PedestrianCrossings As Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)

        <Core.CollectionItem(True, True)> _
        Public ReadOnly Property PedestrianCrossings() As Core.IUniqueIndexed(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)
            Get
                Return _PedestrianCrossings
            End Get
        End Property

        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Network)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema is the child named PedestrianCrossings under the parent's schema, so parentIn
        ''' must already carry its schema. The collection starts empty.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Network, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children.Item("PedestrianCrossings")
            _PedestrianCrossings = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(Me, "PedestrianCrossing")
        End Sub

        ''' <summary>
        ''' Reuses the source's schema objects but copies no crossings. Merge fills them in
        ''' afterwards through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Network, ByVal itemToClone As NetworkPedestrianCrossings)
            _Parent = parentIn
            _Schema = itemToClone.Schema
            _PedestrianCrossings = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(Me, itemToClone._PedestrianCrossings.Schema)
        End Sub

#Region "IDisposable Support"

        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The guard makes a second Dispose call do nothing. The flag is set even when
            ' disposing is False.
            If Not Me.disposedValue Then
                If disposing Then
                    For Each childItem In _PedestrianCrossings 
                        childItem.Dispose()
                    Next
                    _PedestrianCrossings.Clear()
                    _PedestrianCrossings = Nothing
                    _Parent = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        ''' <summary>
        ''' Returns a deep copy of the structure.
        ''' </summary>
        ''' <param name="parentIn"></param>
        ''' <remarks></remarks>
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' The new object is built with its schema first, so that AddChild can then copy the
            ' crossings with the new object as their owner.
            Dim newItem As New NetworkPedestrianCrossings(CType(parentIn, TRANSYTDataModel.TRANSYTData.Network), Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Replaces the contents with deep copies of the given item's crossings.
        ''' </summary>
        ''' <param name="item"></param>
        ''' <remarks></remarks>
        Public Sub AddChild(ByVal item As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' This is an implicit conversion, so a node of any other type fails at run time before
            ' the collection is cleared.
            Dim otherItem As NetworkPedestrianCrossings = item
            ' Clearing first means a repeated call replaces the crossings instead of appending to
            ' them. Each copy comes from the crossing's own Merge with this object as its parent.
            _PedestrianCrossings.Clear()
            For Each childItem In otherItem._PedestrianCrossings 
                _PedestrianCrossings.Add(childItem.Merge(Me))
            Next
        End Sub

        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
            ' Despite its name, this method loads data from the XML node. It replaces the current
            ' crossings with one new crossing per PedestrianCrossing child element, and a node
            ' with no such children leaves the collection empty.
            _PedestrianCrossings.Clear()
            For Each subNode As XmlNode In xmlNode.SelectNodes("PedestrianCrossing")
                Dim subItem As New TRANSYTDataModel.TRANSYTData.PedestrianCrossing(Me, False)
                subItem.WriteXml(subNode)
                _PedestrianCrossings.Add(subItem)
            Next
        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
            ' When the schema is not permitted, nothing is written, not even empty tags. Otherwise
            ' each crossing writes itself between the tags in collection order.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.WriteLine("<PedestrianCrossings>")
                For Each attributeItem In _PedestrianCrossings 
                    attributeItem.WriteText(streamWriter)
                Next
                streamWriter.WriteLine("</PedestrianCrossings>")
            End If
        End Sub

        Private Sub PedestrianCrossings_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _PedestrianCrossings.DataChangedEvent
            ' The original sender is passed on unchanged, so listeners still see which crossing
            ' changed.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
    End Class

End Namespace
