' Represents one per-path tram record under a Trams parent: an index, a path ID, a stationary
' time, stop and delay weightings and an analysis-set data group, each held as a schema-bound
' field object. A new instance builds its fields from the parent's "PerPath" schema child, while a
' copy takes its field schemas from another instance, and Merge pairs that copying constructor
' with AddChild to carry values across. WriteXml reads field values from an XML node, and
' WriteText writes them back out as a PerPath element when its schema is permitted. A change on
' any field is re-raised as this object's own DataChangedEvent, and Dispose releases every field
' and drops the parent reference.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TransytResults
Imports Framework.DataModel
Imports Framework.DataModel.Types

Namespace TRANSYTDataModel.TRANSYTData
Public Class TramsPerPath
    Implements IDisposable, IModelObject, IHasIndex, IMembershipItem, IPathWeight

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Owning Trams object, exposed both as the typed Parent and, through Parent1, as the
    ''' IHierarchyNode parent; Dispose clears it.
    ''' </summary>
    Private _ParentOfMin As Trams
    Public ReadOnly Property Parent() As Trams
        Get
            Return _ParentOfMin
        End Get
    End Property
    ''' <summary>
    ''' Private implementation of IHierarchyNode.Parent that returns the same reference as Parent,
    ''' so hierarchy code reaches the owner without a second public member.
    ''' </summary>
    Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _ParentOfMin
        End Get
    End Property
    ''' <summary>
    ''' Fixed at construction, either looked up under the parent's schema or taken from the instance
    ''' being copied.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
    ''' <summary>
    ''' Only stored and returned here; setting it is left to whatever holds this item.
    ''' </summary>
    Private _IsInCollection As Boolean = False
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return _IsInCollection
        End Get
        Set(ByVal value As Boolean)
            _IsInCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Each field is declared WithEvents so that OnDataChanged can handle its DataChangedEvent.
    ''' </summary>
    Private WithEvents _AttIndex As ResultIntField
    <CollectionItem(True, False)>
    Public ReadOnly Property Index() As ResultIntField Implements IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    Private WithEvents _PathID As MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property PathID() As MetaString Implements IPathWeight.PathID
        Get
            Return _PathID
        End Get
    End Property

    Private WithEvents _StationaryTime As DoubleField
    <CollectionItem(True, False)>
    Public ReadOnly Property StationaryTime() As DoubleField Implements IPathWeight.StationaryTime
        Get
            Return _StationaryTime
        End Get
    End Property

    Private WithEvents _StopWeighting As IntNode
    <CollectionItem(True, False)>
    Public ReadOnly Property StopWeighting() As IntNode Implements IPathWeight.StopWeighting
        Get
            Return _StopWeighting
        End Get
    End Property

    Private WithEvents _DelayWeighting As IntNode
    <CollectionItem(True, False)>
    Public ReadOnly Property DelayWeighting() As IntNode Implements IPathWeight.DelayWeighting
        Get
            Return _DelayWeighting
        End Get
    End Property

    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IPathWeight.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

    Public Sub New(ByVal parentIn As Trams)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must be non-null and its schema must have a "PerPath" child, or the lookup fails
    ''' before any field exists. Passing False skips value initialisation, which suits callers that
    ''' load values straight afterwards. The AnalysisSetDataGroup is never given an initial value
    ''' here, even when SetDefaults is True.
    ''' </summary>
    Public Sub New(ByVal parentIn As Trams, ByVal SetDefaults As Boolean)
        _ParentOfMin = parentIn
        _Schema = _ParentOfMin.Schema.Children("PerPath")
        _AttIndex = New ResultIntField(Me, "Index")
        _PathID = New MetaString(Me, "PathID")
        _StationaryTime = New DoubleField(Me, "StationaryTime")
        _StopWeighting = New IntNode(Me, "StopWeighting")
        _DelayWeighting = New IntNode(Me, "DelayWeighting")
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PathID)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_StopWeighting)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DelayWeighting)
        End If
    End Sub

    ''' <summary>
    ''' Reuses the source's schemas instead of looking them up under parentIn, so the copy can sit
    ''' under a different Trams. Only empty fields are built here; values are copied afterwards by
    ''' AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As Trams, ByVal itemToClone As TramsPerPath)
        _ParentOfMin = parentIn
        _Schema = itemToClone.Schema
        _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
        _PathID = New MetaString(Me, itemToClone._PathID.Schema)
        _StationaryTime = New DoubleField(Me, itemToClone._StationaryTime.Schema)
        _StopWeighting = New IntNode(Me, itemToClone._StopWeighting.Schema)
        _DelayWeighting = New IntNode(Me, itemToClone._DelayWeighting.Schema)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub

    ''' <summary>
    ''' Builds a shell under the new parent that shares this object's schemas, fills it from this
    ''' object through AddChild and returns it, leaving this instance unchanged. A parentIn that is
    ''' not a Trams makes the cast throw.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim NewTramsPerPath As New TramsPerPath(CType(parentIn, Trams), Me)
        NewTramsPerPath.AddChild(Me)
        Return NewTramsPerPath
    End Function

    ''' <summary>
    ''' ObjectIn must be a TramsPerPath, or the cast throws. The five scalar fields are overwritten
    ''' with CopyFrom, whereas the data group is passed to its own AddChild.
    ''' </summary>
    Public Sub AddChild(ByVal ObjectIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim Source As TramsPerPath = CType(ObjectIn, TramsPerPath)
        _AttIndex.CopyFrom(Source._AttIndex)
        _PathID.CopyFrom(Source._PathID)
        _StationaryTime.CopyFrom(Source._StationaryTime)
        _StopWeighting.CopyFrom(Source._StopWeighting)
        _DelayWeighting.CopyFrom(Source._DelayWeighting)
        _AnalysisSetDataGroup.AddChild(Source._AnalysisSetDataGroup)
    End Sub

    ''' <summary>
    ''' Index is read from an attribute and the other fields from child elements, matching the
    ''' layout WriteText produces. A missing node leaves its field at its current value, so a
    ''' partial node updates only the fields it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim NodeOfLocal As XmlNode

        NodeOfLocal = xmlNode.SelectSingleNode("@Index")
        If Not NodeOfLocal Is Nothing Then _AttIndex.LoadFromXml(NodeOfLocal)

        NodeOfLocal = xmlNode.SelectSingleNode("PathID")
        If Not NodeOfLocal Is Nothing Then _PathID.ReadXml(NodeOfLocal)

        NodeOfLocal = xmlNode.SelectSingleNode("StationaryTime")
        If Not NodeOfLocal Is Nothing Then _StationaryTime.LoadFromXml(NodeOfLocal)

        NodeOfLocal = xmlNode.SelectSingleNode("StopWeighting")
        If Not NodeOfLocal Is Nothing Then _StopWeighting.LoadFromXml(NodeOfLocal)

        NodeOfLocal = xmlNode.SelectSingleNode("DelayWeighting")
        If Not NodeOfLocal Is Nothing Then _DelayWeighting.LoadFromXml(NodeOfLocal)

        NodeOfLocal = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If Not NodeOfLocal Is Nothing Then _AnalysisSetDataGroup.ReadXml(NodeOfLocal)

    End Sub

    ''' <summary>
    ''' Writes nothing at all when PermittedTrafficChecker rejects this schema. Index is always
    ''' written as an attribute. Each child element becomes self-closing when its text is empty. For
    ''' example, a StopWeighting text of "3" gives &lt;StopWeighting&gt;3&lt;/StopWeighting&gt;,
    ''' while an empty text gives &lt;StopWeighting/&gt;.
    ''' </summary>
    Public Sub WriteText(ByVal XMLWriter As StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            Dim ValueAsString As String

            XMLWriter.Write("<PerPath")
            XMLWriter.Write(" Index=""")
            XMLWriter.Write(_AttIndex.ToXmlValue)
            XMLWriter.Write("""")
            ' Only the opening tag and the closing tag end with a newline, so all child elements
            ' land on a single line between them.
            XMLWriter.WriteLine(">")
            ValueAsString = _PathID.GetXmlText
            If ValueAsString = "" Then
                XMLWriter.Write("<PathID/>")
            Else
                XMLWriter.Write("<PathID>" & ValueAsString & "</PathID>")
            End If
            ValueAsString = _StationaryTime.ToXmlValue
            If ValueAsString = "" Then
                XMLWriter.Write("<StationaryTime/>")
            Else
                XMLWriter.Write("<StationaryTime>" & ValueAsString & "</StationaryTime>")
            End If
            ValueAsString = _StopWeighting.SaveToXml
            If ValueAsString = "" Then
                XMLWriter.Write("<StopWeighting/>")
            Else
                XMLWriter.Write("<StopWeighting>" & ValueAsString & "</StopWeighting>")
            End If
            ValueAsString = _DelayWeighting.SaveToXml
            If ValueAsString = "" Then
                XMLWriter.Write("<DelayWeighting/>")
            Else
                XMLWriter.Write("<DelayWeighting>" & ValueAsString & "</DelayWeighting>")
            End If
            ValueAsString = _AnalysisSetDataGroup.GetXmlText
            If ValueAsString = "" Then
                XMLWriter.Write("<AnalysisSetDataGroup/>")
            Else
                XMLWriter.Write("<AnalysisSetDataGroup>" & ValueAsString & "</AnalysisSetDataGroup>")
            End If
            XMLWriter.WriteLine("</PerPath>")
        End If
    End Sub

    ''' <summary>
    ''' Passes the original source and arguments on unchanged, so listeners on this object can still
    ''' tell which field changed.
    ''' </summary>
    Private Sub OnDataChanged(ByVal SourceIn As IHierarchyNode, ByVal ChangeEventArgsIn As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _PathID.DataChangedEvent, _StationaryTime.DataChangedEvent, _StopWeighting.DataChangedEvent, _DelayWeighting.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(SourceIn, ChangeEventArgsIn)
    End Sub

    ' This part is for Cleanup Support
    Private _HasBeenDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IMembershipItem.IsDisposed
        Get
            Return _HasBeenDisposed
        End Get
    End Property

    ''' <summary>
    ''' Fields are disposed and cleared only when disposing is True. The flag is set either way, so
    ''' any later call does nothing, including one that would have released the fields.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _HasBeenDisposed Then
            If disposing Then
                _AttIndex.Dispose()
                _AttIndex = Nothing
                _PathID.Dispose()
                _PathID = Nothing
                _StationaryTime.Dispose()
                _StationaryTime = Nothing
                _StopWeighting.Dispose()
                _StopWeighting = Nothing
                _DelayWeighting.Dispose()
                _DelayWeighting = Nothing
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing
                _ParentOfMin = Nothing
            End If
        End If
        _HasBeenDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Called after Dispose(True) has run, so a finalizer never repeats the cleanup.
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
