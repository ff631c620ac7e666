' Holds the drawn geometry of one path segment source: a list of bends, a UFS number, and four
' Bezier vectors for the start and end positions and projections. PathSegmentSourceNetcon sits
' under a PathSegmentsPathSegmentSourcesSource and owns a BendCollection plus five field objects,
' each built against a child of its own schema. It loads them from a Netcon XML node, writes them
' back as a <Netcon> element, and deep-copies them through Merge followed by AddChild. Change
' events from every owned object, the bend collection included, are re-raised from this object
' unchanged.
Option Explicit On
Option Strict On

Namespace TransytResults

Public Class PathSegmentSourceNetcon
  Implements IDisposable, Core.IModelObject, ILinkGeometry

  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
  Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource
    Get
      Return parentField
    End Get
  End Property
  Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Return parentField
    End Get
  End Property
  Private parentField As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource
  ''' <summary>
  ''' Like the other fields, _Bends is declared WithEvents, so bend changes pass through the shared
  ''' handler at the end of the class.
  ''' </summary>
  Private WithEvents _Bends As BendCollection
  Private ReadOnly Property ILinkGeometry_Bends As IBendCollection Implements ILinkGeometry.Bends
    Get
      Return _Bends
    End Get
  End Property
  ''' <summary>
  ''' Bends is exposed twice, once typed here and once as IBendCollection for ILinkGeometry, and
  ''' both return the same instance.
  ''' </summary>
  <Core.CollectionItem(True, False)> Public ReadOnly Property Bends As BendCollection
    Get
      Return _Bends
    End Get
  End Property
  Private WithEvents _UFS As DataTypes.DoubleField
  <Core.CollectionItem(True, False)> Public ReadOnly Property UFS As DataTypes.DoubleField Implements ILinkGeometry.UFS
    Get
      Return _UFS
    End Get
  End Property
  Private WithEvents _BezierStrPos As Framework.DataModel.Types.MetaVector
  <Core.CollectionItem(True, False)> Public ReadOnly Property BezierStrPos As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrPos
    Get
      Return _BezierStrPos
    End Get
  End Property
  Private WithEvents _BezierStrProjection As Framework.DataModel.Types.MetaVector
  <Core.CollectionItem(True, False)> Public ReadOnly Property BezierStrProjection As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrProjection
    Get
      Return _BezierStrProjection
    End Get
  End Property
  Private WithEvents _BezierEndPos As Framework.DataModel.Types.MetaVector
  <Core.CollectionItem(True, False)> Public ReadOnly Property BezierEndPos As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndPos
    Get
      Return _BezierEndPos
    End Get
  End Property
  Private WithEvents _BezierEndProjection As Framework.DataModel.Types.MetaVector
  <Core.CollectionItem(True, False)> Public ReadOnly Property BezierEndProjection As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndProjection
    Get
      Return _BezierEndProjection
    End Get
  End Property
  Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource)
    Me.New(parentIn, True)
  End Sub

  Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource, SetDefaults As Boolean)
    parentField = parentIn
    schemaField = parentField.Schema.Children("Netcon")
    ' SetDefaults is passed down, so a defaulted Netcon starts with two defaulted bends, while one
    ' built for loading starts with none.
    _Bends = New BendCollection(Me, SetDefaults)
    _UFS = New DataTypes.DoubleField(Me, "UFS")
    _BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, "BezierStrPos")
    _BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierStrProjection")
    _BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, "BezierEndPos")
    _BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierEndProjection")
    ' Only the five scalar and vector fields are initialized here; the bends got their defaults
    ' from the BendCollection constructor.
    If SetDefaults Then
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UFS)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierStrPos)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierStrProjection)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierEndPos)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierEndProjection)
    End If
  End Sub

  ''' <summary>
  ''' Builds an empty copy that uses the source's schemas. The bend list is empty and no values are
  ''' set until AddChild runs, which Merge does next.
  ''' </summary>
  Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource, itemToClone As PathSegmentSourceNetcon)
    parentField = parentIn
    schemaField = itemToClone.Schema
    _Bends = New BendCollection(Me, itemToClone._Bends)
    _UFS = New DataTypes.DoubleField(Me, itemToClone._UFS.Schema)
    _BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrPos.Schema)
    _BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrProjection.Schema)
    _BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndPos.Schema)
    _BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndProjection.Schema)
  End Sub

  Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
    Get
      Return schemaField
    End Get
  End Property

  Private ReadOnly schemaField As SchemaModel.SchemaElement

  Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return isDisposedField
    End Get
  End Property
  Private isDisposedField As Boolean = False
  ''' <summary>
  ''' The bend collection is disposed first, and it disposes each of its bends; each field is
  ''' disposed after it. Once disposed, the field getters and Parent return Nothing.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not isDisposedField Then
      If disposing Then
        _Bends.Dispose()
        _Bends = Nothing
        _UFS.Dispose()
        _UFS = Nothing
        _BezierStrPos.Dispose()
        _BezierStrPos = Nothing
        _BezierStrProjection.Dispose()
        _BezierStrProjection = Nothing
        _BezierEndPos.Dispose()
        _BezierEndPos = Nothing
        _BezierEndProjection.Dispose()
        _BezierEndProjection = Nothing
        parentField = Nothing
      End If
    End If
    isDisposedField = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
  ''' <summary>
  ''' For example, merging a Netcon with three bends and UFS 1.5 under another source yields a new
  ''' object with three new bend objects and its own UFS field holding 1.5, while the original keeps
  ''' its own objects. The cast throws if parentIn has the wrong type.
  ''' </summary>
  Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim newParent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource = DirectCast(parentIn, TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource)
    Dim copy As PathSegmentSourceNetcon = New PathSegmentSourceNetcon(newParent, Me)
    copy.AddChild(Me)
    Return copy
  End Function

  ''' <summary>
  ''' This replaces the values rather than adding to them. Every field is overwritten from source,
  ''' and the bend list is cleared and rebuilt. source must be a PathSegmentSourceNetcon.
  ''' </summary>
  Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    Dim typedSource As PathSegmentSourceNetcon = DirectCast(source, PathSegmentSourceNetcon)
    ' Delegating to BendCollection.AddChild makes each source bend a new object owned by this
    ' Netcon's collection; the five fields then copy values into their existing objects.
    _Bends.AddChild(typedSource._Bends)
    _UFS.CopyFrom(typedSource._UFS)
    _BezierStrPos.CopyFrom(typedSource._BezierStrPos)
    _BezierStrProjection.CopyFrom(typedSource._BezierStrProjection)
    _BezierEndPos.CopyFrom(typedSource._BezierEndPos)
    _BezierEndProjection.CopyFrom(typedSource._BezierEndProjection)
  End Sub

  ''' <summary>
  ''' Despite its name, this method loads values. A missing child element leaves that field
  ''' unchanged, so a Netcon without a Bends element keeps its current bends, such as the two
  ''' defaults. A Bends element with no Bend children clears them instead.
  ''' </summary>
  Public Sub WriteXml(node As Xml.XmlNode) Implements Core.IModelObject.WriteXml
    ' Bends
    Dim bendsNode As Xml.XmlNode = node.SelectSingleNode("Bends")
    If Not bendsNode Is Nothing Then
      _Bends.WriteXml(bendsNode)
    End If
    ' UFS
    Dim uFSNode As Xml.XmlNode = node.SelectSingleNode("UFS")
    If Not uFSNode Is Nothing Then
      _UFS.LoadFromXml(uFSNode)
    End If
    ' BezierStrPos
    Dim bezierStrPosNode As Xml.XmlNode = node.SelectSingleNode("BezierStrPos")
    If Not bezierStrPosNode Is Nothing Then
      _BezierStrPos.LoadFromXml(bezierStrPosNode)
    End If
    ' BezierStrProjection
    Dim bezierStrProjectionNode As Xml.XmlNode = node.SelectSingleNode("BezierStrProjection")
    If Not bezierStrProjectionNode Is Nothing Then
      _BezierStrProjection.LoadFromXml(bezierStrProjectionNode)
    End If
    ' BezierEndPos
    Dim bezierEndPosNode As Xml.XmlNode = node.SelectSingleNode("BezierEndPos")
    If Not bezierEndPosNode Is Nothing Then
      _BezierEndPos.LoadFromXml(bezierEndPosNode)
    End If
    ' BezierEndProjection
    Dim bezierEndProjectionNode As Xml.XmlNode = node.SelectSingleNode("BezierEndProjection")
    If Not bezierEndProjectionNode Is Nothing Then
      _BezierEndProjection.LoadFromXml(bezierEndProjectionNode)
    End If
  End Sub

  Public Sub WriteText(writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
    ' If the schema is not permitted, nothing is written, including the bends. Otherwise the
    ' elements follow a fixed order: Bends, UFS, then the start and end positions and projections.
    ' An empty value is written as a self-closing tag, such as <UFS/>.
    If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaField) Then
      writer.WriteLine("<Netcon>")
      ' BendCollection runs its own permission check, so a permitted Netcon can still leave out
      ' the Bends element.
      _Bends.WriteText(writer)
      ' UFS text comes from ToXmlValue while the vectors use SaveToXml; in both cases the returned
      ' text is inserted between the tags as given.
      Dim uFSContent As String = _UFS.ToXmlValue()
      If uFSContent = "" Then
        writer.Write("<UFS/>")
      Else
        writer.Write("<UFS>" & uFSContent & "</UFS>")
      End If
      Dim bezierStrPosContent As String = _BezierStrPos.SaveToXml()
      If bezierStrPosContent = "" Then
        writer.Write("<BezierStrPos/>")
      Else
        writer.Write("<BezierStrPos>" & bezierStrPosContent & "</BezierStrPos>")
      End If
      Dim bezierStrProjectionContent As String = _BezierStrProjection.SaveToXml()
      If bezierStrProjectionContent = "" Then
        writer.Write("<BezierStrProjection/>")
      Else
        writer.Write("<BezierStrProjection>" & bezierStrProjectionContent & "</BezierStrProjection>")
      End If
      Dim bezierEndPosContent As String = _BezierEndPos.SaveToXml()
      If bezierEndPosContent = "" Then
        writer.Write("<BezierEndPos/>")
      Else
        writer.Write("<BezierEndPos>" & bezierEndPosContent & "</BezierEndPos>")
      End If
      Dim bezierEndProjectionContent As String = _BezierEndProjection.SaveToXml()
      If bezierEndProjectionContent = "" Then
        writer.Write("<BezierEndProjection/>")
      Else
        writer.Write("<BezierEndProjection>" & bezierEndProjectionContent & "</BezierEndProjection>")
      End If
      writer.WriteLine("</Netcon>")
    End If
  End Sub
  ''' <summary>
  ''' One handler serves all six owned objects and passes the sender and arguments through
  ''' unchanged, so the sender still identifies the object that changed.
  ''' </summary>
  Private Sub objectBase_DataChangedEvent(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _Bends.DataChangedEvent, _UFS.DataChangedEvent, _BezierStrPos.DataChangedEvent, _BezierStrProjection.DataChangedEvent, _BezierEndPos.DataChangedEvent, _BezierEndProjection.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
  End Sub
End Class

End Namespace
