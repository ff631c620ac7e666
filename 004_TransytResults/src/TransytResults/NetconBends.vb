' Keeps the ordered bend points of one netcon in a DataCollection of NetconBend, parented to a
' PathSegmentLaneNetcon and bound to its "Bends" schema child. A default-built list starts with
' two default bends. A list loaded by WriteXml or refilled by AddChild is cleared first, then
' holds exactly the bends read or copied, each parented to this list. WriteText writes the bends
' in collection order between Bends tags, and change events from the collection are re-raised
' upward.
Imports System.IO
Imports Core
Imports BendContracts
Imports DataTypes
Imports System.Xml

Namespace TransytResults
''' <summary>
''' Ordered list of bend points for one PathSegmentLaneNetcon. The same collection is exposed through three
''' interfaces.
''' </summary>
Public Class NetconBends
  Implements IBendCollection, Core.IModelObject, IDisposable, IBendList

#Region " Events "
  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region

  Private mParent As PathSegmentLaneNetcon
  Public ReadOnly Property Parent() As PathSegmentLaneNetcon
    Get
      Return mParent
    End Get
  End Property
  Private Readonly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Return mParent
    End Get
  End Property

  Private ReadOnly mSchema As SchemaModel.SchemaElement
  Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
    Get
      Return mSchema
    End Get
  End Property
  Private WithEvents _Bends As Core.DataCollection(Of NetconBend)
  Private Readonly Property Bend As ISchemaEnumerable(Of IIndexedBend) Implements IBendList.Bend
    Get
      Return _Bends
    End Get
  End Property
  ' added IBend so that could access from TRANSYTData Namespace in Compute class
  ' for testing purposes
  Private ReadOnly Property Bend1 As ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
    Get
      Return _Bends
    End Get
  End Property

  <Core.CollectionItem(True, True)> _
  Public ReadOnly Property Bends() As ISortableList(Of NetconBend)
    Get
      Return _Bends
    End Get
  End Property

#Region " Methods "

#Region " Constructors "

  Public Sub New(ByVal parentIn As PathSegmentLaneNetcon)
    Me.New(parentIn, True)
  End Sub

  Public Sub New(ByVal parentIn As PathSegmentLaneNetcon, ByVal SetDefaults As Boolean)
    mParent = parentIn
    mSchema = mParent.Schema.Children("Bends")
    _Bends = New Core.DataCollection(Of NetconBend)(Me, "Bend")

    If SetDefaults Then
      ' Two bends are added, so a fresh default netcon has two bend points; with SetDefaults False
      ' the list starts empty.
      _Bends.Add(New NetconBend(Me, SetDefaults))
      _Bends.Add(New NetconBend(Me, SetDefaults))
    End If
  End Sub

  Public Sub New(ByVal parentIn As PathSegmentLaneNetcon, ByVal itemToClone As NetconBends)
    mParent = parentIn
    mSchema = itemToClone.Schema
    ' The clone starts with an empty collection on the cloned schema, and Merge fills it through
    ' AddChild.
    _Bends = New Core.DataCollection(Of NetconBend)(Me, itemToClone._Bends.Schema)
  End Sub

#End Region

#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean).
  Private mbDisposed As Boolean
  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return mbDisposed
    End Get
  End Property

  ''' <summary>
  ''' Each bend is disposed before the collection is cleared and dropped; a second call does
  ''' nothing.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not mbDisposed Then
      If disposing Then
        Dim bendItem As NetconBend
        For Each bendItem In _Bends : bendItem.Dispose() : Next
        _Bends.Clear()
        _Bends = Nothing
        mParent = Nothing
      End If
      ' Add code here to release the unmanaged resource.
      ' Add code here to release the unmanaged resource.

    End If
    mbDisposed = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

    ''' <summary>
    ''' newParent must be a PathSegmentLaneNetcon or the cast throws.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parentNetcon As PathSegmentLaneNetcon = CType(newParent, PathSegmentLaneNetcon)
        Dim copy As New NetconBends(parentNetcon, Me)

        copy.AddChild(Me)

        Return copy
    End Function

    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim sourceBends As NetconBends = CType(source, NetconBends)
        ' Clearing first makes this a replacement: a list of three bends filled from a source of
        ' two ends with two. Each source bend is merged with this list as parent, so the copies
        ' are new objects owned here, not shared with the source.
        _Bends.Clear()
        For Each bendItem As NetconBend In sourceBends._Bends
            _Bends.Add(CType(bendItem.Merge(Me), NetconBend))
        Next

    End Sub

    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ' Because the list is cleared before reading, a node with no Bend children leaves an empty
        ' list rather than the two defaults.
        _Bends.Clear()
        Dim childNode As Xml.XmlNode
        Dim newBend As NetconBend

        For Each childNode In node.SelectNodes("Bend")
            ' Bends are created without defaults so only values present in the XML are set, and
            ' document order becomes list order.
            newBend = New NetconBend(Me, False)
            newBend.WriteXml(childNode)
            _Bends.Add(newBend)
        Next
    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' If this check fails, no Bends element is written and the bends' own checks are never
        ' reached.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
            writer.WriteLine("<Bends>")

            Dim bendItem As NetconBend
            For Each bendItem In _Bends
                bendItem.WriteText(writer)
            Next

            writer.WriteLine("</Bends>")
        End If
    End Sub

    Private Sub Bends_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

End Class
End Namespace
