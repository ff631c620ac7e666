' Owns the list of lanes for one exit link in the results model. It holds them in a
' UniqueIdCollection, whose change events OnLanesDataChanged re-raises, and reads or writes them
' as a Lanes element with one Lane child per lane. The default constructor seeds a single lane.
' Copying builds an empty collection with the source's schema, and AddChild then fills it with
' merged copies of the source lanes.
Option Strict Off
Option Explicit On

Imports Core
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData


Namespace TransytResults
Public Class ExitLinkLanes
    Implements IModelObject, IHierarchyNode, IDisposable, ILaneOwner

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _parent As ExitLink
    Public ReadOnly Property Parent() As ExitLink
        Get
            Return _parent
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    Private ReadOnly _schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return _schema
        End Get
    End Property

    ''' <summary>
    ''' The sender passed on is whatever the collection reports, not this object.
    ''' </summary>
    Private Sub OnLanesDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Lanes.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Held as the concrete collection, but exposed twice: as ISchemaEnumerable(Of ILane) for
    ''' ILaneOwner and as IUniqueIndexed(Of ExitLinkLane) through Lanes.
    ''' </summary>
    Private WithEvents _Lanes As UniqueIdCollection(Of ExitLinkLane)
    Private ReadOnly Property ILaneOwner_Lane() As ISchemaEnumerable(Of ILane) Implements ILaneOwner.Lane
        Get
            Return _Lanes
        End Get
    End Property

    <CollectionItem(True, True)> ReadOnly Property Lanes() As IUniqueIndexed(Of ExitLinkLane)
        Get
            Return _Lanes
        End Get
    End Property

    Public Sub New(ByVal parentIn As ExitLink)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As ExitLink, ByVal SetDefaults As Boolean)
        MyBase.New()

        _parent = parentIn
        _schema = _parent.Schema.Children.Item("Lanes")

        _Lanes = New UniqueIdCollection(Of ExitLinkLane)(Me, "Lane")
        ' With defaults on, one default lane is created and added, so a new exit link starts with
        ' a single lane. With SetDefaults False the collection starts empty, ready for WriteXml.
        If SetDefaults Then
            _Lanes.Add(New ExitLinkLane(Me, SetDefaults))
        End If
    End Sub

    Public Sub New(ByVal parentIn As ExitLink, ByVal itemToClone As ExitLinkLanes)
        MyBase.New()

        _parent = parentIn
        _schema = itemToClone.Schema

        ' The cloned collection starts empty, and Merge fills it through AddChild.
        _Lanes = New UniqueIdCollection(Of ExitLinkLane)(Me, itemToClone._Lanes.Schema)
    End Sub

    Private _isDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return (_isDisposed)
        End Get
    End Property

    ''' <summary>
    ''' Each lane is disposed before the collection is cleared and released. As with the flare, only
    ''' the first call does any work.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not (_isDisposed) Then
            If (disposing) Then
                For Each lane As ExitLinkLane In _Lanes
                    lane.Dispose()
                Next

                _Lanes.Clear()
                _Lanes = Nothing

                _parent = Nothing

            End If
        End If
        _isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
        ' parentObject is converted implicitly to ExitLink, so any other type throws
        ' InvalidCastException.
        Dim parentLink As ExitLink = parentObject
        Dim clone As ExitLinkLanes = New ExitLinkLanes(parentLink, Me)
        DirectCast(clone, IHierarchyNode).AddChild(Me)
        Return (clone)
    End Function

    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim sourceLanes As ExitLinkLanes = source
        ' Clearing first makes this a replacement rather than an append. For example, merging a
        ' two-lane source into a three-lane target leaves two lanes. Each source lane's Merge
        ' builds a copy whose parent is this object, and that copy is what gets added; the source
        ' lanes stay where they are.
        _Lanes.Clear()
        For Each lane As ExitLinkLane In sourceLanes._Lanes
            _Lanes.Add(lane.Merge(Me))
        Next
    End Sub

    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements IModelObject.WriteXml
        ' Existing lanes are removed before loading, so a node with no Lane children leaves the
        ' collection empty rather than keeping the default lane.
        _Lanes.Clear()
        For Each laneNode As System.Xml.XmlNode In node.SelectNodes("Lane")
            Dim lane As ExitLinkLane = New ExitLinkLane(Me, False)
            lane.WriteXml(laneNode)
            _Lanes.Add(lane)
        Next
    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' A rejected schema suppresses the whole Lanes element, including every lane inside it.
        If (PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False) Then Exit Sub
        writer.WriteLine("<Lanes>")
        For Each lane As ExitLinkLane In _Lanes
            lane.WriteText(writer)
        Next
        writer.WriteLine("</Lanes>")
    End Sub

End Class
End Namespace
