' Groups the netcon settings of one path segment lane: a NetconBends list plus five BoolDataItem
' flags named LeftUserMovement, AheadUserMovement, RightUserMovement, AutoSetUserMovements and
' ShowPedDoubleHead. Each child is created with this object as parent and bound to a schema
' element under the lane's "Netcon" schema child. WriteXml reads the Bends element and each flag
' element from a node, WriteText writes them back inside a Netcon element, and Merge copies the
' whole group under a new lane. Change events from the bend list and from every flag are re-raised
' so the lane sees edits to any of them.
Imports System.IO
Imports System.Xml

Namespace TransytResults
Public Class PathSegmentLaneNetcon
  Implements Core.IModelObject, IDisposable, IMovementSettings

#Region " Events "
  ''' <summary>
  ''' Carries the sender of the original change, which may be a flag or something nested inside the
  ''' bend list.
  ''' </summary>
  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region

  Private mParent As PathSegmentLane
  Public ReadOnly Property Parent() As PathSegmentLane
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

  ''' <summary>
  ''' The same instance is returned both as the concrete NetconBends and, for IMovementSettings, as
  ''' IBendCollection.
  ''' </summary>
  Private WithEvents _Bends As NetconBends
  Private ReadOnly Property Bends1() As IBendCollection Implements IMovementSettings.Bends
    Get
      Return _Bends
    End Get
  End Property
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property Bends() As NetconBends
    Get
      Return _Bends
    End Get
  End Property

  Private WithEvents _LeftUserMovement As DataTypes.BoolDataItem
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property LeftUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.LeftUserMovement
    Get
      Return _LeftUserMovement
    End Get
  End Property

  Private WithEvents _AheadUserMovement As DataTypes.BoolDataItem
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property AheadUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.AheadUserMovement
    Get
      Return _AheadUserMovement
    End Get
  End Property

  Private WithEvents _RightUserMovement As DataTypes.BoolDataItem
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property RightUserMovement() As DataTypes.BoolDataItem Implements IMovementSettings.RightUserMovement
    Get
      Return _RightUserMovement
    End Get
  End Property

  Private WithEvents _AutoSetUserMovements As DataTypes.BoolDataItem
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property AutoSetUserMovements() As DataTypes.BoolDataItem Implements IMovementSettings.AutoSetUserMovements
    Get
      Return _AutoSetUserMovements
    End Get
  End Property

  Private WithEvents _ShowPedDoubleHead As DataTypes.BoolDataItem
  <Core.CollectionItem(True, False)> _
  Public ReadOnly Property ShowPedDoubleHead() As DataTypes.BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
    Get
      Return _ShowPedDoubleHead
    End Get
  End Property

#Region " Methods "

#Region " Constructors "

  Public Sub New(ByVal parentIn As PathSegmentLane)
    Me.New(parentIn, True)
  End Sub

  Public Sub New(ByVal parentIn As PathSegmentLane, ByVal SetDefaults As Boolean)
    mParent = parentIn
    ' The schema is looked up through the parent, so parentIn must not be Nothing.
    mSchema = mParent.Schema.Children("Netcon")
    ' SetDefaults is passed through, so a default netcon starts with two bends and one built for
    ' loading starts with none.
    _Bends = New NetconBends(Me, SetDefaults)
    _LeftUserMovement = New DataTypes.BoolDataItem(Me, "LeftUserMovement")
    _AheadUserMovement = New DataTypes.BoolDataItem(Me, "AheadUserMovement")
    _RightUserMovement = New DataTypes.BoolDataItem(Me, "RightUserMovement")
    _AutoSetUserMovements = New DataTypes.BoolDataItem(Me, "AutoSetUserMovements")
    _ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, "ShowPedDoubleHead")

    ' Bends get their defaults inside NetconBends, so only the five flags are initialized here.
    If SetDefaults Then
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LeftUserMovement)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AheadUserMovement)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RightUserMovement)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoSetUserMovements)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowPedDoubleHead)
    End If

  End Sub

  Public Sub New(ByVal parentIn As PathSegmentLane, ByVal itemToClone As PathSegmentLaneNetcon)
    mParent = parentIn
    mSchema = itemToClone.Schema
    ' After this constructor the bend list is empty and the flags hold no copied values until
    ' AddChild runs.
    _Bends = New NetconBends(Me, itemToClone._Bends)
    _LeftUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)
    _AheadUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)
    _RightUserMovement = New DataTypes.BoolDataItem(Me, itemToClone._RightUserMovement.Schema)
    _AutoSetUserMovements = New DataTypes.BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)
    _ShowPedDoubleHead = New DataTypes.BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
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
  ''' Disposes the bend list, which disposes its bends, and then each flag; a second call does
  ''' nothing, and mbDisposed is set even on a False call.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not mbDisposed Then
      If disposing Then
        _Bends.Dispose()
        _Bends = Nothing
        _LeftUserMovement.Dispose()
        _LeftUserMovement = Nothing
        _AheadUserMovement.Dispose()
        _AheadUserMovement = Nothing
        _RightUserMovement.Dispose()
        _RightUserMovement = Nothing
        _AutoSetUserMovements.Dispose()
        _AutoSetUserMovements = Nothing
        _ShowPedDoubleHead.Dispose()
        _ShowPedDoubleHead = Nothing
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
    ''' newParent must be a PathSegmentLane, or the cast throws InvalidCastException. The copy gets its own
    ''' bend list, each bend merged from this object's bends.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parentLane As PathSegmentLane = CType(newParent, PathSegmentLane)
        Dim copy As New PathSegmentLaneNetcon(parentLane, Me)

        ' The cloning constructor creates only empty children on the same schemas, so this call is
        ' what moves the bends and flag values into the copy.
        copy.AddChild(Me)

        Return copy
    End Function

    ''' <summary>
    ''' source must be a PathSegmentLaneNetcon. This replaces the whole bend list with copies of the source's
    ''' bends and takes all five flags from it.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim sourceNetcon As PathSegmentLaneNetcon = CType(source, PathSegmentLaneNetcon)
        ' Bends go first, and each copied bend is parented to this object's list rather than the
        ' source's.
        _Bends.AddChild(sourceNetcon._Bends)
        _LeftUserMovement.CopyFrom(sourceNetcon._LeftUserMovement)
        _AheadUserMovement.CopyFrom(sourceNetcon._AheadUserMovement)
        _RightUserMovement.CopyFrom(sourceNetcon._RightUserMovement)
        _AutoSetUserMovements.CopyFrom(sourceNetcon._AutoSetUserMovements)
        _ShowPedDoubleHead.CopyFrom(sourceNetcon._ShowPedDoubleHead)
    End Sub

    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim childNode As XmlNode
        ' This local hides the Bends property for the rest of the method, so the list is reached
        ' through _Bends.
        Dim Bends As XmlNode = node.SelectSingleNode("Bends")
        ' A missing Bends element leaves the current list untouched, while a present but empty one
        ' clears it; a default netcon loaded from a node without Bends keeps its two default
        ' bends.
        If Not Bends Is Nothing Then
            _Bends.WriteXml(Bends)
        End If


        ' Each flag is read only if its element exists, so a missing element leaves that flag at
        ' its current or default value.
        childNode = node.SelectSingleNode("LeftUserMovement")
        If Not childNode Is Nothing Then
            _LeftUserMovement.ReadXml(childNode)
        End If


        childNode = node.SelectSingleNode("AheadUserMovement")
        If Not childNode Is Nothing Then
            _AheadUserMovement.ReadXml(childNode)
        End If


        childNode = node.SelectSingleNode("RightUserMovement")
        If Not childNode Is Nothing Then
            _RightUserMovement.ReadXml(childNode)
        End If


        childNode = node.SelectSingleNode("AutoSetUserMovements")
        If Not childNode Is Nothing Then
            _AutoSetUserMovements.ReadXml(childNode)
        End If


        childNode = node.SelectSingleNode("ShowPedDoubleHead")
        If Not childNode Is Nothing Then
            _ShowPedDoubleHead.ReadXml(childNode)
        End If

    End Sub

    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When this check fails nothing is written, not even the bends. When it passes, the Bends
        ' element still depends on NetconBends' own check, so a Netcon element can be written
        ' without Bends.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
            writer.WriteLine("<Netcon>")

            _Bends.WriteText(writer)

            ' The flags follow the bends in a fixed order (left, ahead, right,
            ' AutoSetUserMovements, ShowPedDoubleHead), and an empty serialisation is written as a
            ' self-closing tag.
            Dim xml As String = _LeftUserMovement.WriteXml()
            If xml = "" Then
                writer.Write("<LeftUserMovement/>")
            Else
                writer.Write("<LeftUserMovement>" & xml & "</LeftUserMovement>")
            End If


            xml = _AheadUserMovement.WriteXml()
            If xml = "" Then
                writer.Write("<AheadUserMovement/>")
            Else
                writer.Write("<AheadUserMovement>" & xml & "</AheadUserMovement>")
            End If


            xml = _RightUserMovement.WriteXml()
            If xml = "" Then
                writer.Write("<RightUserMovement/>")
            Else
                writer.Write("<RightUserMovement>" & xml & "</RightUserMovement>")
            End If


            xml = _AutoSetUserMovements.WriteXml()
            If xml = "" Then
                writer.Write("<AutoSetUserMovements/>")
            Else
                writer.Write("<AutoSetUserMovements>" & xml & "</AutoSetUserMovements>")
            End If


            xml = _ShowPedDoubleHead.WriteXml()
            If xml = "" Then
                writer.Write("<ShowPedDoubleHead/>")
            Else
                writer.Write("<ShowPedDoubleHead>" & xml & "</ShowPedDoubleHead>")
            End If

            ' The flag elements are written without line breaks, so they share one line that ends
            ' with the closing Netcon tag.
            writer.WriteLine("</Netcon>")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all six children and passes their sender on unchanged.
    ''' </summary>
    Private Sub Child_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region

End Class
End Namespace
