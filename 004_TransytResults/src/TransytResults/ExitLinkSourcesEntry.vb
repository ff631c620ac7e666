' Represents one entry of an exit-link sources collection as six child data nodes: source traffic
' type, cruise time, cruise and free-running speeds, stationary time and an analysis-set group,
' owned by an ExitLinkSources parent. The first two constructors take the "Entry" schema from the
' parent and can give the value fields defaults. The cloning constructor only reuses another
' entry's schemas, so Merge pairs it with AddChild to carry the values across. WriteXml fills the
' children from same-named XML nodes, and WriteText emits an <Entry> element. Change events from
' every child are re-raised as this entry's own event.
Imports System.IO
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class ExitLinkSourcesEntry
  Implements IDisposable
  Implements IModelObject
  Implements IEntry

  Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

  ''' <summary>
  ''' Set by every constructor and cleared on Dispose, so it is Nothing after disposal.
  ''' </summary>
  Private _parent As ExitLinkSources
  Private ReadOnly _schema As SchemaElement
  ''' <summary>
  ''' The children are declared WithEvents so that OnChildDataChanged can handle their change
  ''' events.
  ''' </summary>
  Private WithEvents _SourceTrafficType As MetaEnumerationSourceTrafficType
  Private WithEvents _CruiseTime As DoubleField
  Private WithEvents _CruiseSpeed As SpeedNode
  Private WithEvents _FreeRunningSpeed As SpeedNode
  Private WithEvents _StationaryTime As DoubleField
  Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
  Private _isDisposed As Boolean

  Public ReadOnly Property Parent As ExitLinkSources
    Get
      Return _parent
    End Get
  End Property

  Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
    Get
      Return _parent
    End Get
  End Property

  Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
    Get
      Return _schema
    End Get
  End Property

  <CollectionItem(True, False)>
  Public ReadOnly Property SourceTrafficType As MetaEnumerationSourceTrafficType Implements IEntry.SourceTrafficType
    Get
      Return _SourceTrafficType
    End Get
  End Property

  <CollectionItem(True, False)>
  Public ReadOnly Property CruiseTime As DoubleField Implements IEntry.CruiseTime
    Get
      Return _CruiseTime
    End Get
  End Property

  <CollectionItem(True, False)>
  Public ReadOnly Property CruiseSpeed As SpeedNode Implements IEntry.CruiseSpeed
    Get
      Return _CruiseSpeed
    End Get
  End Property

  <CollectionItem(True, False)>
  Public ReadOnly Property FreeRunningSpeed As SpeedNode Implements IEntry.FreeRunningSpeed
    Get
      Return _FreeRunningSpeed
    End Get
  End Property

  <CollectionItem(True, False)>
  Public ReadOnly Property StationaryTime As DoubleField Implements IEntry.StationaryTime
    Get
      Return _StationaryTime
    End Get
  End Property

  <CollectionItem(True, False)>
  Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem Implements IEntry.AnalysisSetDataGroup
    Get
      Return _AnalysisSetDataGroup
    End Get
  End Property

  Public Sub New(ByVal parentIn As ExitLinkSources)
    ' A plain construction always applies default field values.
    Me.New(parentIn, True)
  End Sub

  Public Sub New(ByVal parentIn As ExitLinkSources, ByVal SetDefaults As Boolean)
    _parent = parentIn
    ' The parent must be non-null and its schema must have an "Entry" child, because the schema
    ' lookup runs before anything else.
    _schema = _parent.Schema.Children("Entry")
    ' Each child receives this entry as its owner together with its element name.
    _SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
    _CruiseTime = New DoubleField(Me, "CruiseTime")
    _CruiseSpeed = New SpeedNode(Me, "CruiseSpeed")
    _FreeRunningSpeed = New SpeedNode(Me, "FreeRunningSpeed")
    _StationaryTime = New DoubleField(Me, "StationaryTime")
    _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

    'Set default values 
    If SetDefaults Then
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficType)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseTime)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseSpeed)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_FreeRunningSpeed)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
    End If
  End Sub

  ''' <summary>
  ''' Copies the schemas only, not the values, so the result holds fresh children until AddChild or
  ''' another load fills them.
  ''' </summary>
  Public Sub New(ByVal parentIn As ExitLinkSources, ByVal itemToClone As ExitLinkSourcesEntry)
    _parent = parentIn
    _schema = itemToClone.Schema
    _SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
    _CruiseTime = New DoubleField(Me, itemToClone._CruiseTime.Schema)
    _CruiseSpeed = New SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
    _FreeRunningSpeed = New SpeedNode(Me, itemToClone._FreeRunningSpeed.Schema)
    _StationaryTime = New DoubleField(Me, itemToClone._StationaryTime.Schema)
    _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
  End Sub

  Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
    Get
      Return _isDisposed
    End Get
  End Property

  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    ' The guard makes repeated calls harmless. When disposing is False, the children and the
    ' parent link are not released.
    If False = _isDisposed Then
      If True = disposing Then
        _SourceTrafficType.Dispose()
        _SourceTrafficType = Nothing
        _CruiseTime.Dispose()
        _CruiseTime = Nothing
        _CruiseSpeed.Dispose()
        _CruiseSpeed = Nothing
        _FreeRunningSpeed.Dispose()
        _FreeRunningSpeed = Nothing
        _StationaryTime.Dispose()
        _StationaryTime = Nothing
        _AnalysisSetDataGroup.Dispose()
        _AnalysisSetDataGroup = Nothing
        _parent = Nothing
      End If
    End If
    ' The flag is set even on the non-disposing path.
    _isDisposed = True
  End Sub

  Public Overloads Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    ' Tells the runtime not to finalize this object, because cleanup has already run.
    GC.SuppressFinalize(Me)
  End Sub

  Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
    ' CType throws InvalidCastException if newParent is not an ExitLinkSources. The new entry
    ' takes its schemas from this one, not from newParent.
    Dim item As ExitLinkSourcesEntry = New ExitLinkSourcesEntry(CType(newParent, ExitLinkSources), Me)
    ' Copies this entry's values into the new one, which becomes the merged result under
    ' newParent.
    item.AddChild(Me)
    Return item
  End Function

  Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
    ' The source must be a ExitLinkSourcesEntry, or the cast throws.
    Dim other As ExitLinkSourcesEntry = CType(source, ExitLinkSourcesEntry)
    _SourceTrafficType.CopyFrom(other._SourceTrafficType)
    _CruiseTime.CopyFrom(other._CruiseTime)
    _CruiseSpeed.CopyFrom(other._CruiseSpeed)
    _FreeRunningSpeed.CopyFrom(other._FreeRunningSpeed)
    _StationaryTime.CopyFrom(other._StationaryTime)
    ' The analysis-set group is combined through AddChild, while the other five fields use
    ' CopyFrom.
    _AnalysisSetDataGroup.AddChild(other._AnalysisSetDataGroup)
  End Sub

  ''' <summary>
  ''' SelectSingleNode with a bare name matches a direct child element. Any field whose node is
  ''' missing keeps its current value, so a partial XML element updates only the fields it contains.
  ''' </summary>
  Public Sub WriteXml(ByVal parentNode As XmlNode) Implements IModelObject.WriteXml
    Dim xmlNode = parentNode.SelectSingleNode("SourceTrafficType")
    If Nothing IsNot xmlNode Then _SourceTrafficType.LoadFromXml(xmlNode)
    Dim xmlNode1 = parentNode.SelectSingleNode("CruiseTime")
    If Nothing IsNot xmlNode1 Then _CruiseTime.LoadFromXml(xmlNode1)
    Dim xmlNode2 = parentNode.SelectSingleNode("CruiseSpeed")
    If Nothing IsNot xmlNode2 Then _CruiseSpeed.LoadFromXml(xmlNode2)
    Dim xmlNode3 = parentNode.SelectSingleNode("FreeRunningSpeed")
    If Nothing IsNot xmlNode3 Then _FreeRunningSpeed.LoadFromXml(xmlNode3)
    Dim xmlNode4 = parentNode.SelectSingleNode("StationaryTime")
    If Nothing IsNot xmlNode4 Then _StationaryTime.LoadFromXml(xmlNode4)
    Dim xmlNode5 = parentNode.SelectSingleNode("AnalysisSetDataGroup")
    If Nothing IsNot xmlNode5 Then _AnalysisSetDataGroup.ReadXml(xmlNode5)
  End Sub

  ''' <summary>
  ''' When PermittedTrafficChecker rejects this schema, nothing at all is written, not even an empty
  ''' &lt;Entry&gt;.
  ''' </summary>
  Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
    If True = PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
      writer.WriteLine("<Entry>")
      ' The source traffic type is serialised with SaveToXml, the numeric fields with ToXmlValue
      ' and the group with GetXmlText. Each result is concatenated as-is between its tags.
      Dim str = _SourceTrafficType.SaveToXml()
      ' An empty result gives a self-closing tag. For example, an empty cruise time writes
      ' "<CruiseTime/>", while "12.5" writes "<CruiseTime>12.5</CruiseTime>".
      If "" = str Then
        writer.Write("<SourceTrafficType/>")
      Else
        writer.Write("<SourceTrafficType>" & str & "</SourceTrafficType>")
      End If
      str = _CruiseTime.ToXmlValue()
      If "" = str Then
        writer.Write("<CruiseTime/>")
      Else
        writer.Write("<CruiseTime>" & str & "</CruiseTime>")
      End If
      str = _CruiseSpeed.ToXmlValue()
      If "" = str Then
        writer.Write("<CruiseSpeed/>")
      Else
        writer.Write("<CruiseSpeed>" & str & "</CruiseSpeed>")
      End If
      str = _FreeRunningSpeed.ToXmlValue()
      If "" = str Then
        writer.Write("<FreeRunningSpeed/>")
      Else
        writer.Write("<FreeRunningSpeed>" & str & "</FreeRunningSpeed>")
      End If
      str = _StationaryTime.ToXmlValue()
      If "" = str Then
        writer.Write("<StationaryTime/>")
      Else
        writer.Write("<StationaryTime>" & str & "</StationaryTime>")
      End If
      str = _AnalysisSetDataGroup.GetXmlText()
      If "" = str Then
        writer.Write("<AnalysisSetDataGroup/>")
      Else
        writer.Write("<AnalysisSetDataGroup>" & str & "</AnalysisSetDataGroup>")
      End If
      ' The child elements are written with Write, so they all sit on one line between the <Entry>
      ' and </Entry> lines.
      writer.WriteLine("</Entry>")
    End If
  End Sub

  Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _SourceTrafficType.DataChangedEvent,
                                                                                                      _CruiseTime.DataChangedEvent,
                                                                                                      _CruiseSpeed.DataChangedEvent,
                                                                                                      _FreeRunningSpeed.DataChangedEvent,
                                                                                                      _StationaryTime.DataChangedEvent,
                                                                                                      _AnalysisSetDataGroup.DataChangedEvent
    ' The original sender is passed through, so listeners see which child changed rather than this
    ' entry.
    RaiseEvent DataChangedEvent(sender, args)
  End Sub
End Class
End Namespace
