' Represents one give-way conflict record in the results data model: an Index attribute, twelve
' value fields and one data-group node, each a child object built with this instance as its owner.
' The parent object supplies the schema. Field values move three ways: WriteXml loads them from an
' XML node, WriteText writes them out as a Conflict element, and AddChild copies them from another
' instance. Merge chains the cloning constructor and AddChild to rebuild a conflict under a new
' parent. Every child's DataChangedEvent is caught through WithEvents and re-raised from this
' object, and Dispose tears the children down.
Imports System.IO
Imports System.Xml

Namespace TransytResults

  ''' <summary>
  ''' Every field must be listed in the constructors, Dispose, AddChild, WriteXml, WriteText and the
  ''' Handles clause of OnChildDataChanged; a method that leaves out a field silently skips it.
  ''' </summary>
  Public Class FeederPathSegmentGiveWayConflict
    Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, IConflict

    ''' <summary>
    ''' Raised only by OnChildDataChanged. It passes on the child's sender and args unchanged, so
    ''' listeners receive the child node that changed, not this conflict.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

#Region "Member variables"

    ''' <summary>
    ''' Set by every constructor and cleared by Dispose(True). After that, Parent and
    ''' IHierarchyNode_Parent return Nothing.
    ''' </summary>
    Private _parent As FeederPathSegmentGiveWayData
    ''' <summary>
    ''' Fixed at construction. WriteText checks it to decide whether to write anything at all.
    ''' </summary>
    Private ReadOnly _schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Only stored here. Neither this class nor Merge sets it, so a new or merged instance starts
    ''' as False until outside code changes it.
    ''' </summary>
    Private _isInCollection As Boolean = False
    ''' <summary>
    ''' Set by Dispose(disposing) whatever the argument is, and never reset, so a second Dispose
    ''' call skips the child teardown.
    ''' </summary>
    Private _disposed As Boolean

#Region "Indices"

    ''' <summary>
    ''' The index identifying this conflict
    ''' </summary>
    Private WithEvents _AttIndex As DataTypes.ResultIntField

#End Region

#Region "Attributes"

    ''' <summary>
    ''' The description of this Conflict
    ''' </summary>
    Private WithEvents _Description As Framework.DataModel.Types.MetaString

    ''' <summary>
    ''' The type of controlling facility for this conflict
    ''' </summary>
    Private WithEvents _ControllingType As ControllingTypeNode

    ''' <summary>
    ''' The controlling link associated with this conflict
    ''' </summary>
    Private WithEvents _ControllingLink As Framework.DataModel.Types.MetaString

    ''' <summary>
    ''' The controlling traffic stream associated with this conflict
    ''' </summary>
    Private WithEvents _ControllingTrafficStream As Framework.DataModel.Types.MetaString

    ''' <summary>
    ''' The controlling from traffic stream associated with this conflict
    ''' </summary>
    Private WithEvents _ControllingFromTrafficStream As Framework.DataModel.Types.MetaString

    ''' <summary>
    ''' The controlling to traffic stream associated with this conflict
    ''' </summary>
    Private WithEvents _ControllingToTrafficStream As Framework.DataModel.Types.MetaString

    ''' <summary>
    ''' The percentage of opposing vehicles
    ''' </summary>
    Private WithEvents _PercentageOpposing As DataTypes.IntNode

    ''' <summary>
    ''' The slope coefficient associated with the conflict
    ''' </summary>
    Private WithEvents _SlopeCoefficient As DataTypes.DoubleField

    ''' <summary>
    ''' Whether the relevant traffic is visible to upstream signals
    ''' </summary>
    Private WithEvents _UpstreamSignalsVisible As DataTypes.BoolDataItem

    ''' <summary>
    ''' The effective shift between conflicting phases in the stage sequence
    ''' </summary>
    Private WithEvents _ConflictShift As DataTypes.IntNode

    ''' <summary>
    ''' The duration for which the conflict occurs on the controlling facility
    ''' </summary>
    Private WithEvents _ConflictDuration As DataTypes.IntNode

#End Region

#Region "DataGroups"

    ''' <summary>
    ''' The analysis set data group of this conflict
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem

#End Region

#End Region

    ''' <summary>
    ''' Returns the parent given to the constructor, or Nothing once the object is disposed.
    ''' </summary>
    Public ReadOnly Property Parent As FeederPathSegmentGiveWayData
      Get
        Return _parent
      End Get
    End Property

    ''' <summary>
    ''' Explicit interface form of Parent. It returns the same object through the IModelObject type
    ''' the hierarchy interface expects.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
      Get
        Return _parent
      End Get
    End Property

    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
      Get
        Return _schema
      End Get
    End Property

    ''' <summary>
    ''' Plain flag storage. Setting it has no other effect inside this class.
    ''' </summary>
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
      Get
        Return _isInCollection
      End Get
      Set(value As Boolean)
        _isInCollection = value
      End Set
    End Property

    ''' <summary>
    ''' Like every field getter here, returns the child node itself, not a copy, so callers change
    ''' the live value. After Dispose it returns Nothing.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
      Get
        Return _AttIndex
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString Implements IConflict.Description
      Get
        Return _Description
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingType As ControllingTypeNode Implements IConflict.ControllingType
      Get
        Return _ControllingType
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingLink As Framework.DataModel.Types.MetaString Implements IConflict.ControllingLink
      Get
        Return _ControllingLink
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingTrafficStream As Framework.DataModel.Types.MetaString Implements IConflict.ControllingTrafficStream
      Get
        Return _ControllingTrafficStream
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingFromTrafficStream As Framework.DataModel.Types.MetaString Implements IConflict.ControllingFromTrafficStream
      Get
        Return _ControllingFromTrafficStream
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingToTrafficStream As Framework.DataModel.Types.MetaString Implements IConflict.ControllingToTrafficStream
      Get
        Return _ControllingToTrafficStream
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PercentageOpposing As DataTypes.IntNode Implements IConflict.PercentageOpposing
      Get
        Return _PercentageOpposing
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SlopeCoefficient As DataTypes.DoubleField Implements IConflict.SlopeCoefficient
      Get
        Return _SlopeCoefficient
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UpstreamSignalsVisible As DataTypes.BoolDataItem Implements IConflict.UpstreamSignalsVisible
      Get
        Return _UpstreamSignalsVisible
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConflictShift As DataTypes.IntNode Implements IConflict.ConflictShift
      Get
        Return _ConflictShift
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConflictDuration As DataTypes.IntNode Implements IConflict.ConflictDuration
      Get
        Return _ConflictDuration
      End Get
    End Property

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements IConflict.AnalysisSetDataGroup
      Get
        Return _AnalysisSetDataGroup
      End Get
    End Property

    ''' <summary>
    ''' Same as calling the two-argument constructor with SetDefaults True, so every field except
    ''' AnalysisSetDataGroup is initialised.
    ''' </summary>
    Public Sub New(parentIn As FeederPathSegmentGiveWayData)
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds each child by schema name under this instance. The parent must already be set up,
    ''' because its schema is read at once.
    ''' </summary>
    Public Sub New(parentIn As FeederPathSegmentGiveWayData, SetDefaults As Boolean)
      _parent = parentIn
      ' The parent's schema must have a child named "Conflict". Every field below then looks up
      ' its own schema by name under this owner.
      _schema = _parent.Schema.Children("Conflict")
      ' Assigning to a WithEvents field also connects its DataChangedEvent to OnChildDataChanged,
      ' so this must happen before any change should reach listeners.
      _AttIndex = New DataTypes.ResultIntField(Me, "Index")
      _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
      _ControllingType = New ControllingTypeNode(Me, "ControllingType")
      _ControllingLink = New Framework.DataModel.Types.MetaString(Me, "ControllingLink")
      _ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingTrafficStream")
      _ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingFromTrafficStream")
      _ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingToTrafficStream")
      _PercentageOpposing = New DataTypes.IntNode(Me, "PercentageOpposing")
      _SlopeCoefficient = New DataTypes.DoubleField(Me, "SlopeCoefficient")
      _UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, "UpstreamSignalsVisible")
      _ConflictShift = New DataTypes.IntNode(Me, "ConflictShift")
      _ConflictDuration = New DataTypes.IntNode(Me, "ConflictDuration")
      _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
      ' With SetDefaults False the fields keep their initial state, for example when values will
      ' be loaded next. AnalysisSetDataGroup is never passed to InitializeFieldValue.
      If SetDefaults Then
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingType)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingLink)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingTrafficStream)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingFromTrafficStream)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingToTrafficStream)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOpposing)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SlopeCoefficient)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UpstreamSignalsVisible)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConflictShift)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConflictDuration)
      End If
    End Sub

    ''' <summary>
    ''' Copies only the schemas of itemToClone and its children. No field values are copied and
    ''' InitializeFieldValue is not called, so callers such as Merge follow up with AddChild to fill
    ''' the values.
    ''' </summary>
    Public Sub New(parentIn As FeederPathSegmentGiveWayData, itemToClone As FeederPathSegmentGiveWayConflict)
      _parent = parentIn
      ' Takes the schema from the item being cloned rather than from parentIn.Schema. The new
      ' parent's schema therefore need not contain a "Conflict" child.
      _schema = itemToClone.Schema
      _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
      _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
      _ControllingType = New ControllingTypeNode(Me, itemToClone._ControllingType.Schema)
      _ControllingLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingLink.Schema)
      _ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
      _ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingFromTrafficStream.Schema)
      _ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingToTrafficStream.Schema)
      _PercentageOpposing = New DataTypes.IntNode(Me, itemToClone._PercentageOpposing.Schema)
      _SlopeCoefficient = New DataTypes.DoubleField(Me, itemToClone._SlopeCoefficient.Schema)
      _UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, itemToClone._UpstreamSignalsVisible.Schema)
      _ConflictShift = New DataTypes.IntNode(Me, itemToClone._ConflictShift.Schema)
      _ConflictDuration = New DataTypes.IntNode(Me, itemToClone._ConflictDuration.Schema)
      _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub

    ''' <summary>
    ''' True after any Dispose call, including Dispose(False).
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
      Get
        Return _disposed
      End Get
    End Property

    ''' <summary>
    ''' With disposing True, each child is disposed and then released, and the parent link is
    ''' dropped. With False, only the flag is set.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
      ' Guards against disposing the children twice. Without it, a second call would call Dispose
      ' on fields that are already Nothing.
      If Not _disposed Then
        If disposing Then
          ' Setting a WithEvents field to Nothing also disconnects its handler, so a disposed
          ' child can no longer raise DataChangedEvent through this object.
          _AttIndex.Dispose()
          _AttIndex = Nothing
          _Description.Dispose()
          _Description = Nothing
          _ControllingType.Dispose()
          _ControllingType = Nothing
          _ControllingLink.Dispose()
          _ControllingLink = Nothing
          _ControllingTrafficStream.Dispose()
          _ControllingTrafficStream = Nothing
          _ControllingFromTrafficStream.Dispose()
          _ControllingFromTrafficStream = Nothing
          _ControllingToTrafficStream.Dispose()
          _ControllingToTrafficStream = Nothing
          _PercentageOpposing.Dispose()
          _PercentageOpposing = Nothing
          _SlopeCoefficient.Dispose()
          _SlopeCoefficient = Nothing
          _UpstreamSignalsVisible.Dispose()
          _UpstreamSignalsVisible = Nothing
          _ConflictShift.Dispose()
          _ConflictShift = Nothing
          _ConflictDuration.Dispose()
          _ConflictDuration = Nothing
          _AnalysisSetDataGroup.Dispose()
          _AnalysisSetDataGroup = Nothing
          ' Cleared last, after the children, so Parent reads Nothing once disposal is finished.
          _parent = Nothing
        End If
      End If
      ' Runs outside both If blocks, so the object counts as disposed even when disposing was
      ' False.
      _disposed = True
    End Sub

    ''' <summary>
    ''' Does the full teardown. GC.SuppressFinalize then tells the runtime to skip finalization for
    ''' this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' newParentItem must be a FeederPathSegmentGiveWayData, or CType throws InvalidCastException. Returns a new
    ''' conflict under that parent, and this instance is left unchanged.
    ''' </summary>
    Public Function Merge(newParentItem As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
      ' The new item gets this instance's schemas through the cloning constructor and its values
      ' through AddChild(Me). Nothing here adds it to newParent's collections, and its
      ' IsInCollection starts False.
      Dim newParent As FeederPathSegmentGiveWayData = CType(newParentItem, FeederPathSegmentGiveWayData)
      Dim newItem As New FeederPathSegmentGiveWayConflict(newParent, Me)
      newItem.AddChild(Me)
      Return newItem
    End Function

    ''' <summary>
    ''' sourceNode must be a FeederPathSegmentGiveWayConflict, or CType throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(sourceNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
      ' Overwrites this instance's values with the source's, field by field. The data group goes
      ' through AddChild instead of CopyFrom, so its effect depends on SimpleDataItem.AddChild. A
      ' disposed source or target throws, because its fields are Nothing.
      Dim source As FeederPathSegmentGiveWayConflict = CType(sourceNode, FeederPathSegmentGiveWayConflict)
      _AttIndex.CopyFrom(source._AttIndex)
      _Description.CopyFrom(source._Description)
      _ControllingType.CopyFrom(source._ControllingType)
      _ControllingLink.CopyFrom(source._ControllingLink)
      _ControllingTrafficStream.CopyFrom(source._ControllingTrafficStream)
      _ControllingFromTrafficStream.CopyFrom(source._ControllingFromTrafficStream)
      _ControllingToTrafficStream.CopyFrom(source._ControllingToTrafficStream)
      _PercentageOpposing.CopyFrom(source._PercentageOpposing)
      _SlopeCoefficient.CopyFrom(source._SlopeCoefficient)
      _UpstreamSignalsVisible.CopyFrom(source._UpstreamSignalsVisible)
      _ConflictShift.CopyFrom(source._ConflictShift)
      _ConflictDuration.CopyFrom(source._ConflictDuration)
      _AnalysisSetDataGroup.AddChild(source._AnalysisSetDataGroup)
    End Sub

    ''' <summary>
    ''' Reads values out of node into the fields, which is the reverse of WriteText. A missing
    ''' element or attribute leaves that field as it was, such as its default from construction.
    ''' </summary>
    Public Sub WriteXml(node As XmlNode) Implements Core.IModelObject.WriteXml
      ' The Index is read from an attribute, which matches WriteText writing it as Index="...". A
      ' child element called Index would be ignored.
      Dim indexNode As XmlNode = node.SelectSingleNode("@Index")
      If indexNode IsNot Nothing Then
        _AttIndex.LoadFromXml(indexNode)
      End If
      ' Each lookup is a relative name, so it finds only direct child elements of node. Element
      ' order does not matter, and if a name appears twice only the first is read.
      Dim descriptionNode As XmlNode = node.SelectSingleNode("Description")
      If descriptionNode IsNot Nothing Then
        _Description.ReadXml(descriptionNode)
      End If
      ' The load method differs by field type: LoadFromXml for ResultIntField,
      ' ControllingTypeNode, IntNode and DoubleField, ReadXml for the others. Each must match the
      ' write method used for the same field in WriteText.
      Dim controllingTypeNode As XmlNode = node.SelectSingleNode("ControllingType")
      If controllingTypeNode IsNot Nothing Then
        _ControllingType.LoadFromXml(controllingTypeNode)
      End If
      Dim controllingLinkNode As XmlNode = node.SelectSingleNode("ControllingLink")
      If controllingLinkNode IsNot Nothing Then
        _ControllingLink.ReadXml(controllingLinkNode)
      End If
      Dim controllingTrafficStreamNode As XmlNode = node.SelectSingleNode("ControllingTrafficStream")
      If controllingTrafficStreamNode IsNot Nothing Then
        _ControllingTrafficStream.ReadXml(controllingTrafficStreamNode)
      End If
      Dim controllingFromTrafficStreamNode As XmlNode = node.SelectSingleNode("ControllingFromTrafficStream")
      If controllingFromTrafficStreamNode IsNot Nothing Then
        _ControllingFromTrafficStream.ReadXml(controllingFromTrafficStreamNode)
      End If
      Dim controllingToTrafficStreamNode As XmlNode = node.SelectSingleNode("ControllingToTrafficStream")
      If controllingToTrafficStreamNode IsNot Nothing Then
        _ControllingToTrafficStream.ReadXml(controllingToTrafficStreamNode)
      End If
      Dim percentageOpposingNode As XmlNode = node.SelectSingleNode("PercentageOpposing")
      If percentageOpposingNode IsNot Nothing Then
        _PercentageOpposing.LoadFromXml(percentageOpposingNode)
      End If
      Dim slopeCoefficientNode As XmlNode = node.SelectSingleNode("SlopeCoefficient")
      If slopeCoefficientNode IsNot Nothing Then
        _SlopeCoefficient.LoadFromXml(slopeCoefficientNode)
      End If
      Dim upstreamSignalsVisibleNode As XmlNode = node.SelectSingleNode("UpstreamSignalsVisible")
      If upstreamSignalsVisibleNode IsNot Nothing Then
        _UpstreamSignalsVisible.ReadXml(upstreamSignalsVisibleNode)
      End If
      Dim conflictShiftNode As XmlNode = node.SelectSingleNode("ConflictShift")
      If conflictShiftNode IsNot Nothing Then
        _ConflictShift.LoadFromXml(conflictShiftNode)
      End If
      Dim conflictDurationNode As XmlNode = node.SelectSingleNode("ConflictDuration")
      If conflictDurationNode IsNot Nothing Then
        _ConflictDuration.LoadFromXml(conflictDurationNode)
      End If
      ' The data group is read the same way as the other elements, but its XML may hold nested
      ' content handled by SimpleDataItem.ReadXml.
      Dim analysisSetDataGroupNode As XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
      If analysisSetDataGroupNode IsNot Nothing Then
        _AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)
      End If
    End Sub

    ''' <summary>
    ''' Writes a Conflict element only when PermittedTrafficChecker allows this object's schema.
    ''' Otherwise nothing at all is written, not even an empty element. Field values are inserted
    ''' exactly as each field method returns them.
    ''' </summary>
    Public Sub WriteText(writer As StreamWriter) Implements Core.IModelObject.WriteText
      If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
        ' Example: if ToXmlValue returns 3, the writer emits <Conflict Index="3">, then a line
        ' break. All child elements then follow on one line.
        writer.Write("<Conflict")
        writer.Write(" Index=""")
        writer.Write(_AttIndex.ToXmlValue())
        writer.Write("""")
        writer.WriteLine(">")
        Dim value As String = _Description.GetXmlText()
        ' An empty result becomes a self-closing tag. For example, an empty description writes
        ' <Description/> rather than <Description></Description>, and WriteXml still finds the
        ' element by name.
        If value = "" Then
          writer.Write("<Description/>")
        Else
          writer.Write("<Description>" & value & "</Description>")
        End If
        ' The write method differs by field type: SaveToXml, GetXmlText, ToXmlValue or WriteXml.
        ' Each pairs with the load method used for that field in WriteXml, so changing one side
        ' means changing the other.
        value = _ControllingType.SaveToXml()
        If value = "" Then
          writer.Write("<ControllingType/>")
        Else
          writer.Write("<ControllingType>" & value & "</ControllingType>")
        End If
        value = _ControllingLink.GetXmlText()
        If value = "" Then
          writer.Write("<ControllingLink/>")
        Else
          writer.Write("<ControllingLink>" & value & "</ControllingLink>")
        End If
        value = _ControllingTrafficStream.GetXmlText()
        If value = "" Then
          writer.Write("<ControllingTrafficStream/>")
        Else
          writer.Write("<ControllingTrafficStream>" & value & "</ControllingTrafficStream>")
        End If
        value = _ControllingFromTrafficStream.GetXmlText()
        If value = "" Then
          writer.Write("<ControllingFromTrafficStream/>")
        Else
          writer.Write("<ControllingFromTrafficStream>" & value & "</ControllingFromTrafficStream>")
        End If
        value = _ControllingToTrafficStream.GetXmlText()
        If value = "" Then
          writer.Write("<ControllingToTrafficStream/>")
        Else
          writer.Write("<ControllingToTrafficStream>" & value & "</ControllingToTrafficStream>")
        End If
        value = _PercentageOpposing.SaveToXml()
        If value = "" Then
          writer.Write("<PercentageOpposing/>")
        Else
          writer.Write("<PercentageOpposing>" & value & "</PercentageOpposing>")
        End If
        value = _SlopeCoefficient.ToXmlValue()
        If value = "" Then
          writer.Write("<SlopeCoefficient/>")
        Else
          writer.Write("<SlopeCoefficient>" & value & "</SlopeCoefficient>")
        End If
        ' Here WriteXml on the BoolDataItem returns a string to embed, unlike this class's own
        ' WriteXml, which reads from a node.
        value = _UpstreamSignalsVisible.WriteXml()
        If value = "" Then
          writer.Write("<UpstreamSignalsVisible/>")
        Else
          writer.Write("<UpstreamSignalsVisible>" & value & "</UpstreamSignalsVisible>")
        End If
        value = _ConflictShift.SaveToXml()
        If value = "" Then
          writer.Write("<ConflictShift/>")
        Else
          writer.Write("<ConflictShift>" & value & "</ConflictShift>")
        End If
        value = _ConflictDuration.SaveToXml()
        If value = "" Then
          writer.Write("<ConflictDuration/>")
        Else
          writer.Write("<ConflictDuration>" & value & "</ConflictDuration>")
        End If
        ' The data group's text goes inside its element as one string, so any nested markup it
        ' returns appears as it is.
        value = _AnalysisSetDataGroup.GetXmlText()
        If value = "" Then
          writer.Write("<AnalysisSetDataGroup/>")
        Else
          writer.Write("<AnalysisSetDataGroup>" & value & "</AnalysisSetDataGroup>")
        End If
        ' WriteLine ends the record, so each permitted conflict takes two lines: the opening tag,
        ' then the child elements and closing tag.
        writer.WriteLine("</Conflict>")
      End If
    End Sub

    ''' <summary>
    ''' One handler serves all thirteen child nodes. It forwards each event unchanged, so a change
    ''' to any field reaches listeners of this conflict until Dispose disconnects the field.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As Core.IHierarchyNode, args As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _ControllingLink.DataChangedEvent, _ControllingTrafficStream.DataChangedEvent, _ControllingFromTrafficStream.DataChangedEvent, _ControllingToTrafficStream.DataChangedEvent, _PercentageOpposing.DataChangedEvent, _SlopeCoefficient.DataChangedEvent, _UpstreamSignalsVisible.DataChangedEvent, _ConflictShift.DataChangedEvent, _ConflictDuration.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, args)
    End Sub

  End Class
End Namespace
