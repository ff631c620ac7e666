' Holds the entry settings of a link's sources as six child fields, all created under the schema
' child "Entry" of the owning LinkSources and all sharing one handler that forwards their change
' events to the parent. Merge creates a clone shell that shares the same schema elements, and
' AddChild then copies each value across. WriteXml loads each field from a child node of the same
' name when one is present. WriteText writes all fields as one Entry element, but only when the
' permission check passes. The analysis-set data group is handled through different calls from the
' five value fields: it is never defaulted, it is copied with AddChild, it is read with ReadXml,
' and it is written with GetXmlText.
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

Public Class LinkSourcesEntry
  Implements IDisposable, IModelObject, IEntry

  Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

  ''' <summary>
  ''' Owning LinkSources; it supplies this entry's schema and is released in Dispose.
  ''' </summary>
  Private m_Parent As LinkSources
  Public ReadOnly Property Parent As LinkSources
    Get
      Return m_Parent
    End Get
  End Property

  Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
    Get
      Return m_Parent
    End Get
  End Property

  Private ReadOnly m_Schema As SchemaElement
  Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
    Get
      Return m_Schema
    End Get
  End Property

  ''' <summary>
  ''' Each of the six fields is declared WithEvents so that its DataChangedEvent reaches
  ''' Child_DataChanged; the Nothing assignments in Dispose detach these handlers.
  ''' </summary>
  Private WithEvents _SourceTrafficType As MetaEnumerationSourceTrafficType
  <CollectionItem(True, False)>
  Public ReadOnly Property SourceTrafficType() As MetaEnumerationSourceTrafficType Implements IEntry.SourceTrafficType
    Get
      Return _SourceTrafficType
    End Get
  End Property

  Private WithEvents _CruiseTime As DoubleField
  <CollectionItem(True, False)>
  Public ReadOnly Property CruiseTime() As DoubleField Implements IEntry.CruiseTime
    Get
      Return _CruiseTime
    End Get
  End Property

  Private WithEvents _CruiseSpeed As SpeedNode
  <CollectionItem(True, False)>
  Public ReadOnly Property CruiseSpeed() As SpeedNode Implements IEntry.CruiseSpeed
    Get
      Return _CruiseSpeed
    End Get
  End Property

  Private WithEvents _FreeRunningSpeed As SpeedNode
  <CollectionItem(True, False)>
  Public ReadOnly Property FreeRunningSpeed() As SpeedNode Implements IEntry.FreeRunningSpeed
    Get
      Return _FreeRunningSpeed
    End Get
  End Property

  Private WithEvents _StationaryTime As DoubleField
  <CollectionItem(True, False)>
  Public ReadOnly Property StationaryTime() As DoubleField Implements IEntry.StationaryTime
    Get
      Return _StationaryTime
    End Get
  End Property

  ''' <summary>
  ''' Unlike the other fields, this one is not passed to InitializeFieldValue in the constructor, so
  ''' it keeps whatever state its own constructor gives it.
  ''' </summary>
  Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
  <CollectionItem(True, False)>
  Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IEntry.AnalysisSetDataGroup
    Get
      Return _AnalysisSetDataGroup
    End Get
  End Property

#Region " Construction "

  Public Sub New(ByVal parentIn As LinkSources)
    Me.New(parentIn, True)
  End Sub

  ''' <summary>
  ''' Each field is created with this entry as its parent and with a name identical to the XML tag
  ''' that WriteXml reads and WriteText writes.
  ''' </summary>
  Public Sub New(ByVal parentIn As LinkSources, ByVal SetDefaults As Boolean)
    m_Parent = parentIn
    ' Relies on the parent's schema being set first; the LinkSources constructor assigns its
    ' schema before it creates the entry.
    m_Schema = m_Parent.Schema.Children("Entry")
    _SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
    _CruiseTime = New DoubleField(Me, "CruiseTime")
    _CruiseSpeed = New SpeedNode(Me, "CruiseSpeed")
    _FreeRunningSpeed = New SpeedNode(Me, "FreeRunningSpeed")
    _StationaryTime = New DoubleField(Me, "StationaryTime")
    _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
    ' When SetDefaults is False, InitializeFieldValue is skipped for every field, which leaves
    ' each field as constructed; callers that then load XML take their values from the file alone.
    If SetDefaults Then
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficType)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseTime)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseSpeed)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_FreeRunningSpeed)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
    End If
  End Sub

  ''' <summary>
  ''' Clone constructor: each new field reuses the schema element of the matching field in
  ''' itemToClone but takes none of its values; Merge copies those values next.
  ''' </summary>
  Public Sub New(ByVal parentIn As LinkSources, ByVal itemToClone As LinkSourcesEntry)
    m_Parent = parentIn
    m_Schema = itemToClone.Schema
    _SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
    _CruiseTime = New DoubleField(Me, itemToClone._CruiseTime.Schema)
    _CruiseSpeed = New SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
    _FreeRunningSpeed = New SpeedNode(Me, itemToClone._FreeRunningSpeed.Schema)
    _StationaryTime = New DoubleField(Me, itemToClone._StationaryTime.Schema)
    _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
  End Sub

#End Region

#Region " IDisposable "

  Private m_IsDisposed As Boolean
  Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
    Get
      Return m_IsDisposed
    End Get
  End Property

  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' The guard makes repeated calls harmless; fields are released only on the first call made
    ' with disposing True.
    If Not m_IsDisposed Then
      If disposing Then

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

        m_Parent = Nothing

      End If
    End If
    m_IsDisposed = True
  End Sub
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#Region " Clone method "

  ''' <summary>
  ''' Two steps are needed because the clone constructor copies only schemas; AddChild then carries
  ''' over the values of all six fields.
  ''' </summary>
  Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
    Dim parent As LinkSources = parentIn
    Dim clone As New LinkSourcesEntry(parent, Me)
    clone.AddChild(Me)
    Return clone
  End Function

  Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
    ' This is an implicit narrowing conversion, so it throws an InvalidCastException if itemIn is
    ' not a LinkSourcesEntry.
    Dim itemToCopy As LinkSourcesEntry = itemIn

    _SourceTrafficType.CopyFrom(itemToCopy._SourceTrafficType)
    _CruiseTime.CopyFrom(itemToCopy._CruiseTime)
    _CruiseSpeed.CopyFrom(itemToCopy._CruiseSpeed)
    _FreeRunningSpeed.CopyFrom(itemToCopy._FreeRunningSpeed)
    _StationaryTime.CopyFrom(itemToCopy._StationaryTime)
    ' The data group is copied with AddChild instead of CopyFrom, matching the way it is read and
    ' written separately below.
    _AnalysisSetDataGroup.AddChild(itemToCopy._AnalysisSetDataGroup)

  End Sub

#End Region

#Region " Read/Write XML Methods "

  ''' <summary>
  ''' Each field is loaded only if its child node exists, so partial XML overrides just the fields
  ''' it contains and leaves the rest unchanged.
  ''' </summary>
  Public Sub WriteXml(ByVal xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml

    Dim xmlChildNode As XmlNode = Nothing

    ' Read SourceTrafficType
    xmlChildNode = xmlNode.SelectSingleNode("SourceTrafficType")
    If (Not xmlChildNode Is Nothing) Then
      _SourceTrafficType.LoadFromXml(xmlChildNode)
    End If

    ' Read CruiseTime
    xmlChildNode = xmlNode.SelectSingleNode("CruiseTime")
    If (Not xmlChildNode Is Nothing) Then
      _CruiseTime.LoadFromXml(xmlChildNode)
    End If

    ' Read CruiseSpeed
    xmlChildNode = xmlNode.SelectSingleNode("CruiseSpeed")
    If (Not xmlChildNode Is Nothing) Then
      _CruiseSpeed.LoadFromXml(xmlChildNode)
    End If

    ' Read FreeRunningSpeed
    xmlChildNode = xmlNode.SelectSingleNode("FreeRunningSpeed")
    If (Not xmlChildNode Is Nothing) Then
      _FreeRunningSpeed.LoadFromXml(xmlChildNode)
    End If

    ' Read StationaryTime
    xmlChildNode = xmlNode.SelectSingleNode("StationaryTime")
    If (Not xmlChildNode Is Nothing) Then
      _StationaryTime.LoadFromXml(xmlChildNode)
    End If

    ' Read AnalysisSetDataGroup
    xmlChildNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
    If (Not xmlChildNode Is Nothing) Then
      _AnalysisSetDataGroup.ReadXml(xmlChildNode)
    End If

  End Sub

  ''' <summary>
  ''' Output layout: "&lt;Entry&gt;" ends its own line, then all six field elements are written with
  ''' no line breaks between them, and "&lt;/Entry&gt;" closes that same line.
  ''' </summary>
  Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

    Dim strValue As String

    ' Begin with the current element
    If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then

      ' Write start of current element
      streamWriter.WriteLine("<Entry>")

      ' Write SourceTrafficType
      strValue = _SourceTrafficType.SaveToXml()
      If (strValue = "") Then
        streamWriter.Write("<SourceTrafficType/>")
      Else
        streamWriter.Write("<SourceTrafficType>" & strValue & "</SourceTrafficType>")
      End If

      ' Write CruiseTime
      strValue = _CruiseTime.ToXmlValue()
      ' Each field follows the same rule: an empty string gives a self-closing tag, so an empty
      ' cruise time writes <CruiseTime/>, and a value of 12.5 writes
      ' <CruiseTime>12.5</CruiseTime>.
      If (strValue = "") Then
        streamWriter.Write("<CruiseTime/>")
      Else
        streamWriter.Write("<CruiseTime>" & strValue & "</CruiseTime>")
      End If

      ' Write CruiseSpeed
      strValue = _CruiseSpeed.ToXmlValue()
      If (strValue = "") Then
        streamWriter.Write("<CruiseSpeed/>")
      Else
        streamWriter.Write("<CruiseSpeed>" & strValue & "</CruiseSpeed>")
      End If

      ' Write FreeRunningSpeed
      strValue = _FreeRunningSpeed.ToXmlValue()
      If (strValue = "") Then
        streamWriter.Write("<FreeRunningSpeed/>")
      Else
        streamWriter.Write("<FreeRunningSpeed>" & strValue & "</FreeRunningSpeed>")
      End If

      ' Write StationaryTime
      strValue = _StationaryTime.ToXmlValue()
      If (strValue = "") Then
        streamWriter.Write("<StationaryTime/>")
      Else
        streamWriter.Write("<StationaryTime>" & strValue & "</StationaryTime>")
      End If

      ' Write AnalysisSetDataGroup
      strValue = _AnalysisSetDataGroup.GetXmlText()
      If (strValue = "") Then
        streamWriter.Write("<AnalysisSetDataGroup/>")
      Else
        streamWriter.Write("<AnalysisSetDataGroup>" & strValue & "</AnalysisSetDataGroup>")
      End If

      ' Write end of current element
      streamWriter.WriteLine("</Entry>")

    End If

  End Sub

#End Region

#Region " Event handlers "

  ''' <summary>
  ''' A single handler covers all six fields and passes the original sender upward, so LinkSources
  ''' and the listeners above it can tell which field changed.
  ''' </summary>
  Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _SourceTrafficType.DataChangedEvent, _CruiseTime.DataChangedEvent, _CruiseSpeed.DataChangedEvent, _FreeRunningSpeed.DataChangedEvent, _StationaryTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
  End Sub

#End Region

End Class

End Namespace
