' Holds the entry values for a path segment's Sources: a traffic type, cruise time, cruise and
' free-running speeds, stationary time and an analysis-set data group, each a field node tied to a
' child of this node's schema. The constructors either create the fields, optionally with
' defaults, or mirror another entry's field schemas without values. Merge pairs the mirror
' constructor with AddChild to produce a filled copy under a new parent. WriteXml loads fields
' from matching child elements, WriteText writes them back as tagged text, and every field's
' change event is relayed upward through this object's DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData
Imports Utilities

Namespace TransytResults

    Public Class SourceEntry
        Implements IDisposable, IModelObject, IEntry

        Private _parent As PathSegmentsPathSegmentSources
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' Each field is declared WithEvents so OnChildDataChanged receives its DataChangedEvent
        ''' through the Handles clause, without explicit AddHandler calls.
        ''' </summary>
        Private WithEvents _SourceTrafficType As MetaEnumerationSourceTrafficType
        Private WithEvents _CruiseTime As DoubleField
        Private WithEvents _CruiseSpeed As SpeedNode
        Private WithEvents _FreeRunningSpeed As SpeedNode
        Private WithEvents _StationaryTime As DoubleField
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        Private _disposed As Boolean

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As PathSegmentsPathSegmentSources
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

        Public Sub New(ByVal parentIn As PathSegmentsPathSegmentSources)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As PathSegmentsPathSegmentSources, ByVal SetDefaults As Boolean)
            _parent = parentIn
            ' The parent's schema must be set before this runs, which is why
            ' PathSegmentsPathSegmentSources assigns its own _schema before creating its entry.
            _schema = _parent.Schema.Children("Entry")
            _SourceTrafficType = New MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
            _CruiseTime = New DoubleField(Me, "CruiseTime")
            _CruiseSpeed = New SpeedNode(Me, "CruiseSpeed")
            _FreeRunningSpeed = New SpeedNode(Me, "FreeRunningSpeed")
            _StationaryTime = New DoubleField(Me, "StationaryTime")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            ' Only five fields get initial values here; AnalysisSetDataGroup is left as
            ' constructed either way. With SetDefaults False the fields keep what their
            ' constructors give until WriteXml or AddChild sets them.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficType)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseTime)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseSpeed)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FreeRunningSpeed)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
            End If
        End Sub

        ''' <summary>
        ''' Mirrors the other entry's schemas field by field but copies no values; Merge calls
        ''' AddChild afterwards to bring the values across.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentsPathSegmentSources, ByVal itemToClone As SourceEntry)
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
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes all six fields and drops the parent link. The flag is set even on the disposing
        ''' False path, so repeated calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _disposed Then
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
                    _parent = Nothing
                End If
            End If
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Throws InvalidCastException if parentObject is not a PathSegmentsPathSegmentSources. The
        ''' copy shares no field objects with this entry: every field is new and gets its value
        ''' through AddChild.
        ''' </summary>
        Public Function Merge(ByVal parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As PathSegmentsPathSegmentSources = DirectCast(parentObject, PathSegmentsPathSegmentSources)
            Dim copy As New SourceEntry(newParent, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' The five simple fields are overwritten with CopyFrom, while the data group goes through
        ''' SimpleDataItem's own AddChild instead of a plain copy.
        ''' </summary>
        Public Sub AddChild(ByVal node As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As SourceEntry = DirectCast(node, SourceEntry)
            _SourceTrafficType.CopyFrom(other._SourceTrafficType)
            _CruiseTime.CopyFrom(other._CruiseTime)
            _CruiseSpeed.CopyFrom(other._CruiseSpeed)
            _FreeRunningSpeed.CopyFrom(other._FreeRunningSpeed)
            _StationaryTime.CopyFrom(other._StationaryTime)
            _AnalysisSetDataGroup.AddChild(other._AnalysisSetDataGroup)
        End Sub

        ''' <summary>
        ''' Each field is loaded only when its element exists. An absent element leaves the field at
        ''' its current value, so an entry built with defaults keeps them for anything the XML
        ''' omits. The data group is read with ReadXml rather than LoadFromXml.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            Dim sourceTrafficTypeNode As XmlNode = node.SelectSingleNode("SourceTrafficType")
            If sourceTrafficTypeNode IsNot Nothing Then
                _SourceTrafficType.LoadFromXml(sourceTrafficTypeNode)
            End If
            Dim cruiseTimeNode As XmlNode = node.SelectSingleNode("CruiseTime")
            If cruiseTimeNode IsNot Nothing Then
                _CruiseTime.LoadFromXml(cruiseTimeNode)
            End If
            Dim cruiseSpeedNode As XmlNode = node.SelectSingleNode("CruiseSpeed")
            If cruiseSpeedNode IsNot Nothing Then
                _CruiseSpeed.LoadFromXml(cruiseSpeedNode)
            End If
            Dim freeRunningSpeedNode As XmlNode = node.SelectSingleNode("FreeRunningSpeed")
            If freeRunningSpeedNode IsNot Nothing Then
                _FreeRunningSpeed.LoadFromXml(freeRunningSpeedNode)
            End If
            Dim stationaryTimeNode As XmlNode = node.SelectSingleNode("StationaryTime")
            If stationaryTimeNode IsNot Nothing Then
                _StationaryTime.LoadFromXml(stationaryTimeNode)
            End If
            Dim analysisSetDataGroupNode As XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If analysisSetDataGroupNode IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)
            End If
        End Sub

        ''' <summary>
        ''' Fields are written in a fixed order with Write rather than WriteLine, so they all land
        ''' on one line that ends with the closing Entry tag. An empty value becomes a self-closing
        ''' element. For example, if CruiseTime's ToXmlValue returned an empty string, a bare
        ''' self-closing CruiseTime element is written; if it returned 12.5, the text 12.5 appears
        ''' between opening and closing CruiseTime tags.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            ' When the check fails nothing is written for this entry; the parent's WriteText also
            ' skips the entry entirely if its own check fails.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<Entry>")
                ' SourceTrafficType's text comes from SaveToXml through its StringNodeBase type,
                ' while the other fields use ToXmlValue or, for the data group, GetXmlText.
                Dim xmlValue As String = CType(_SourceTrafficType, DataTypes.StringNodeBase).SaveToXml()
                If xmlValue = "" Then
                    writer.Write("<SourceTrafficType/>")
                Else
                    writer.Write("<SourceTrafficType>" & xmlValue & "</SourceTrafficType>")
                End If
                xmlValue = _CruiseTime.ToXmlValue()
                If xmlValue = "" Then
                    writer.Write("<CruiseTime/>")
                Else
                    writer.Write("<CruiseTime>" & xmlValue & "</CruiseTime>")
                End If
                xmlValue = _CruiseSpeed.ToXmlValue()
                If xmlValue = "" Then
                    writer.Write("<CruiseSpeed/>")
                Else
                    writer.Write("<CruiseSpeed>" & xmlValue & "</CruiseSpeed>")
                End If
                xmlValue = _FreeRunningSpeed.ToXmlValue()
                If xmlValue = "" Then
                    writer.Write("<FreeRunningSpeed/>")
                Else
                    writer.Write("<FreeRunningSpeed>" & xmlValue & "</FreeRunningSpeed>")
                End If
                xmlValue = _StationaryTime.ToXmlValue()
                If xmlValue = "" Then
                    writer.Write("<StationaryTime/>")
                Else
                    writer.Write("<StationaryTime>" & xmlValue & "</StationaryTime>")
                End If
                ' Whatever GetXmlText returns is placed unchanged between the AnalysisSetDataGroup
                ' tags.
                xmlValue = _AnalysisSetDataGroup.GetXmlText()
                If xmlValue = "" Then
                    writer.Write("<AnalysisSetDataGroup/>")
                Else
                    writer.Write("<AnalysisSetDataGroup>" & xmlValue & "</AnalysisSetDataGroup>")
                End If
                writer.WriteLine("</Entry>")
            End If
        End Sub

        ''' <summary>
        ''' Relays each field's change with the original sender, and the parent relays this event
        ''' again. A change in CruiseSpeed, for example, reaches listeners of
        ''' PathSegmentsPathSegmentSources with CruiseSpeed still as the sender.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _SourceTrafficType.DataChangedEvent, _CruiseTime.DataChangedEvent, _CruiseSpeed.DataChangedEvent, _FreeRunningSpeed.DataChangedEvent, _StationaryTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

End Namespace
