' Holds one bend point of a netcon path as an integer Index field and a Position vector field,
' both owned by the bend and bound to the bend's schema element. Values arrive in one of three
' ways: constructor defaults, WriteXml (which loads the Index attribute and Position element from
' a node), or Merge (which builds an empty twin under another parent and then fills it through
' AddChild). WriteText emits the bend as a Bend element, and change events from both fields are
' re-raised so the owning collection can pass them upward.
Imports System.IO
Imports BendContracts
Imports DataTypes
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class NetconBend
  Implements IBend, IHasIndex, BendContracts.IIndexedBend, Core.IMembershipItem, Core.IModelObject, IDisposable

#Region " Events "
  ''' <summary>
  ''' Raised with the original field as sender, so listeners see which field changed rather than
  ''' this bend.
  ''' </summary>
  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region

  Private mParent As NetconBends
  Public ReadOnly Property Parent() As NetconBends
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
  Private mbInCollection As Boolean = False
  Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
    Get
      Return mbInCollection
    End Get
    Set(ByVal value As Boolean)
      mbInCollection = value
    End Set
  End Property
  Private WithEvents _AttIndex As DataTypes.ResultIntField
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Index() As DataTypes.ResultIntField Implements IHasIndex.Index
    Get
      Return _AttIndex
    End Get
  End Property

  Private WithEvents _Position As Framework.DataModel.Types.MetaVector
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Position() As Framework.DataModel.Types.MetaVector Implements BendContracts.IIndexedBend.Position, IBend.Position
    Get
      Return _Position
    End Get
  End Property


#Region " Methods "

#Region " Constructors "

  Public Sub New(ByVal parentIn As NetconBends)
    Me.New(parentIn, True)
  End Sub

  Public Sub New(ByVal parentIn As NetconBends, ByVal SetDefaults As Boolean)
    mParent = parentIn
    ' The schema is looked up through the parent, so parentIn must not be Nothing.
    mSchema = mParent.Schema.Children("Bend")
    _AttIndex = New DataTypes.ResultIntField(Me, "Index")
    _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")

    ' NetconBends.WriteXml passes False here, so a loaded bend starts without defaults and any
    ' item absent from the XML stays uninitialized.
    If SetDefaults Then
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
    End If

  End Sub

  ''' <summary>
  ''' Creates only empty fields bound to the clone's schemas and copies no values, which is why
  ''' Merge follows this with AddChild.
  ''' </summary>
  Public Sub New(ByVal parentIn As NetconBends, ByVal itemToClone As NetconBend)
    mParent = parentIn
    mSchema = itemToClone.Schema
    _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
    _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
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
  ''' Releases both fields and the parent link once, and later calls skip the body; mbDisposed is
  ''' set even when disposing is False, so a later Dispose(True) releases nothing.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not mbDisposed Then
      If disposing Then
        _AttIndex.Dispose()
        _AttIndex = Nothing
        _Position.Dispose()
        _Position = Nothing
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
    ''' Throws InvalidCastException unless newParent is a NetconBends; the copy gets fresh field
    ''' objects and receives only their values from this bend.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parentBends As NetconBends = CType(newParent, NetconBends)
        Dim copy As New NetconBend(parentBends, Me)

        copy.AddChild(Me)

        Return copy
    End Function

    ''' <summary>
    ''' The source must be a NetconBend or the cast throws; its two values overwrite this bend's,
    ''' and nothing is appended.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim sourceBend As NetconBend = CType(source, NetconBend)
        _AttIndex.CopyFrom(sourceBend._AttIndex)
        _Position.CopyFrom(sourceBend._Position)
    End Sub

    ''' <summary>
    ''' Loads rather than writes: Index comes from an attribute and Position from a child element,
    ''' and an absent one leaves that field as it was.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim childNode As XmlNode

        childNode = node.SelectSingleNode("@Index")
        If Not childNode Is Nothing Then
            _AttIndex.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("Position")
        If Not childNode Is Nothing Then
            _Position.LoadFromXml(childNode)
        End If

    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' A bend whose schema is not permitted writes nothing. Otherwise, if ToXmlValue returns 3,
        ' the first line reads <Bend Index="3">.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
            writer.Write("<Bend")
            writer.Write(" Index=""")
            writer.Write(_AttIndex.ToXmlValue())
            writer.Write("""")
            writer.WriteLine(">")

            Dim xml As String = _Position.SaveToXml()
            ' An empty Position serialisation becomes a self-closing element, so every written
            ' Bend contains a Position element.
            If xml = "" Then
                writer.Write("<Position/>")
            Else
                writer.Write("<Position>" & xml & "</Position>")
            End If

            writer.WriteLine("</Bend>")
        End If
    End Sub

    Private Sub Child_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

End Class
End Namespace
