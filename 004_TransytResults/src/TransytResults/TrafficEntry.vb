' Models one traffic entry inside a SourceSet as six data items: a source traffic type, a cruise
' time, a cruise speed, a free running speed, a stationary time and an analysis set data group,
' each bound to a schema element. An entry is built either fresh from the parent's "Entry" schema,
' optionally with default values, or as an empty clone that reuses another entry's schema objects;
' Merge pairs the clone constructor with AddChild to copy the values across. WriteXml loads field
' values from existing XML nodes, while WriteText streams the entry out as XML text. Change events
' from every child item are forwarded through this entry's own DataChangedEvent.
Namespace TransytResults
Public Class TrafficEntry
    Implements System.IDisposable
    Implements Core.IModelObject
    Implements IEntry
    ''' <summary>
    ''' Passes SetDefaults as True, so a new entry always starts with the five scalar fields
    ''' initialised.
    ''' </summary>
    Public Sub New(ByVal parentIn As SourceSet)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' m_Parent must be assigned before m_Schema, because the schema is looked up among the
    ''' parent's schema children under the key "Entry". Pass SetDefaults as False when values will
    ''' be loaded straight afterwards, for example through WriteXml.
    ''' </summary>
    Public Sub New(ByVal parentIn As SourceSet, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        m_Schema = m_Parent.Schema.Children("Entry")
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
        _CruiseTime = New DataTypes.DoubleField(Me, "CruiseTime")
        _CruiseSpeed = New DataTypes.SpeedNode(Me, "CruiseSpeed")
        _FreeRunningSpeed = New DataTypes.SpeedNode(Me, "FreeRunningSpeed")
        _StationaryTime = New DataTypes.DoubleField(Me, "StationaryTime")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        ' The analysis set data group is never passed to InitializeFieldValue, so it starts with
        ' whatever its own constructor gives it.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficType)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseTime)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseSpeed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FreeRunningSpeed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
        End If
    End Sub
    ''' <summary>
    ''' Builds an entry with the same schemas as itemToClone but copies no values. AddChild does the
    ''' copying, which is how Merge uses it. The parent comes from parentIn, so the clone can sit
    ''' under a different SourceSet.
    ''' </summary>
    Public Sub New(ByVal parentIn As SourceSet, ByVal itemToClone As TrafficEntry)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
        _CruiseTime = New DataTypes.DoubleField(Me, itemToClone._CruiseTime.Schema)
        _CruiseSpeed = New DataTypes.SpeedNode(Me, itemToClone._CruiseSpeed.Schema)
        _FreeRunningSpeed = New DataTypes.SpeedNode(Me, itemToClone._FreeRunningSpeed.Schema)
        _StationaryTime = New DataTypes.DoubleField(Me, itemToClone._StationaryTime.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub
#Region "Properties"

    Private m_Parent As SourceSet
    Public ReadOnly Property Parent() As SourceSet
        Get
            Return m_Parent
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface implementation, so code that holds the entry only as an IHierarchyNode
    ''' still reaches the same parent reference.
    ''' </summary>
    Private ReadOnly Property Parent_Interface() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property
    ''' <summary>
    ''' Each child item is declared WithEvents so the Handles clause on HandleDataChangedEvent
    ''' subscribes to it. Assigning a new instance moves the subscription to it, and setting the
    ''' field to Nothing in Dispose drops it.
    ''' </summary>
    Private WithEvents _SourceTrafficType As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property SourceTrafficType() As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType Implements IEntry.SourceTrafficType
        Get
            Return _SourceTrafficType
        End Get
    End Property
    Private WithEvents _CruiseTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CruiseTime() As DataTypes.DoubleField Implements IEntry.CruiseTime
        Get
            Return _CruiseTime
        End Get
    End Property
    Private WithEvents _CruiseSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CruiseSpeed() As DataTypes.SpeedNode Implements IEntry.CruiseSpeed
        Get
            Return _CruiseSpeed
        End Get
    End Property
    Private WithEvents _FreeRunningSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FreeRunningSpeed() As DataTypes.SpeedNode Implements IEntry.FreeRunningSpeed
        Get
            Return _FreeRunningSpeed
        End Get
    End Property
    Private WithEvents _StationaryTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property StationaryTime() As DataTypes.DoubleField Implements IEntry.StationaryTime
        Get
            Return _StationaryTime
        End Get
    End Property
    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements IEntry.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
#End Region
#Region "IDisposable Support"
    ''' <summary>
    ''' Set by Dispose whether disposing is True or False.
    ''' </summary>
    Private m_Disposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return m_Disposed
        End Get
    End Property
    ''' <summary>
    ''' The m_Disposed guard makes repeat calls do nothing. When disposing is False, no child item
    ''' is released and only the flag is set. Once disposed, the child fields are Nothing, so the
    ''' other members would fail with NullReferenceException.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_Disposed Then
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
        m_Disposed = True
    End Sub
    ''' <summary>
    ''' Releases all child items and the parent link, then tells the garbage collector not to run a
    ''' finalizer for this object.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' parentIn must be a SourceSet, or DirectCast throws InvalidCastException. The result is a new
    ''' entry under parentIn with this entry's schemas and values, while this entry itself is left
    ''' unchanged.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim Result As New TrafficEntry(DirectCast(parentIn, SourceSet), Me)
        Result.AddChild(Me)
        Return Result
    End Function
    ''' <summary>
    ''' sourceItem must be a TrafficEntry. The five scalar fields are overwritten from it through
    ''' CopyFrom, but the analysis set data group is merged through its own AddChild.
    ''' </summary>
    Public Sub AddChild(ByVal sourceItem As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim myType As TrafficEntry = DirectCast(sourceItem, TrafficEntry)
        _SourceTrafficType.CopyFrom(myType._SourceTrafficType)
        _CruiseTime.CopyFrom(myType._CruiseTime)
        _CruiseSpeed.CopyFrom(myType._CruiseSpeed)
        _FreeRunningSpeed.CopyFrom(myType._FreeRunningSpeed)
        _StationaryTime.CopyFrom(myType._StationaryTime)
        _AnalysisSetDataGroup.AddChild(myType._AnalysisSetDataGroup)
    End Sub
    ''' <summary>
    ''' Despite its name, this reads rather than writes. It looks up each field's element by name as
    ''' a direct child of xmlNode and loads it into the matching field. If an element is missing,
    ''' that field keeps its current value, so partial XML updates only the fields it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim childNode As System.Xml.XmlNode
        childNode = xmlNode.SelectSingleNode("SourceTrafficType")
        If Not (childNode Is Nothing) Then _SourceTrafficType.LoadFromXml(childNode)
        childNode = xmlNode.SelectSingleNode("CruiseTime")
        If Not (childNode Is Nothing) Then _CruiseTime.LoadFromXml(childNode)
        childNode = xmlNode.SelectSingleNode("CruiseSpeed")
        If Not (childNode Is Nothing) Then _CruiseSpeed.LoadFromXml(childNode)
        childNode = xmlNode.SelectSingleNode("FreeRunningSpeed")
        If Not (childNode Is Nothing) Then _FreeRunningSpeed.LoadFromXml(childNode)
        childNode = xmlNode.SelectSingleNode("StationaryTime")
        If Not (childNode Is Nothing) Then _StationaryTime.LoadFromXml(childNode)
        childNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If Not (childNode Is Nothing) Then _AnalysisSetDataGroup.ReadXml(childNode)
    End Sub
    ''' <summary>
    ''' Writes nothing at all unless PermittedTrafficChecker accepts this entry's schema. The Entry
    ''' tags are written with WriteLine, so each sits on its own line, and all six fields are
    ''' written with Write on one line between them.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            streamWriter.WriteLine("<" & "Entry" & ">")
            Dim myString As String
            ' The source traffic type is serialised with SaveToXml, the numeric and speed fields
            ' with ToXmlValue, and the data group with GetXmlText. An empty string from any of
            ' them produces a self-closing tag.
            myString = _SourceTrafficType.SaveToXml()
            If myString = "" Then
                streamWriter.Write("<" & "SourceTrafficType" & "/>")
            Else
                streamWriter.Write("<" & "SourceTrafficType" & ">" & myString & "</" & "SourceTrafficType" & ">")
            End If
            ' For example, an empty cruise time is written as "<CruiseTime/>", while a value of
            ' 12.5 is written as "<CruiseTime>12.5</CruiseTime>".
            myString = _CruiseTime.ToXmlValue()
            If myString = "" Then
                streamWriter.Write("<" & "CruiseTime" & "/>")
            Else
                streamWriter.Write("<" & "CruiseTime" & ">" & myString & "</" & "CruiseTime" & ">")
            End If
            myString = _CruiseSpeed.ToXmlValue()
            If myString = "" Then
                streamWriter.Write("<" & "CruiseSpeed" & "/>")
            Else
                streamWriter.Write("<" & "CruiseSpeed" & ">" & myString & "</" & "CruiseSpeed" & ">")
            End If
            myString = _FreeRunningSpeed.ToXmlValue()
            If myString = "" Then
                streamWriter.Write("<" & "FreeRunningSpeed" & "/>")
            Else
                streamWriter.Write("<" & "FreeRunningSpeed" & ">" & myString & "</" & "FreeRunningSpeed" & ">")
            End If
            myString = _StationaryTime.ToXmlValue()
            If myString = "" Then
                streamWriter.Write("<" & "StationaryTime" & "/>")
            Else
                streamWriter.Write("<" & "StationaryTime" & ">" & myString & "</" & "StationaryTime" & ">")
            End If
            myString = _AnalysisSetDataGroup.GetXmlText()
            If myString = "" Then
                streamWriter.Write("<" & "AnalysisSetDataGroup" & "/>")
            Else
                streamWriter.Write("<" & "AnalysisSetDataGroup" & ">" & myString & "</" & "AnalysisSetDataGroup" & ">")
            End If
            streamWriter.WriteLine("</" & "Entry" & ">")
        End If
    End Sub
#End Region
#Region "Events"
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' One handler serves all six child items. It forwards the original sender, so listeners
    ''' receive the child item that changed rather than this entry.
    ''' </summary>
    Private Sub HandleDataChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _SourceTrafficType.DataChangedEvent, _CruiseTime.DataChangedEvent, _CruiseSpeed.DataChangedEvent, _FreeRunningSpeed.DataChangedEvent, _StationaryTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region
End Class
End Namespace
