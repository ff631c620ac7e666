' Holds a traffic stream's tram settings as one node in the data model: a stationary time, stop
' and delay weightings, a list of per-path entries, an advanced sub-object and an analysis set
' data group. The schema comes from the parent's "Trams" child, and every field is built with this
' object as its owner. Changes raised by any child are passed upward through one DataChangedEvent.
' Merge builds an empty copy with the clone constructor and then fills it through AddChild.
' WriteXml loads the fields from an XML node, and WriteText streams them back out as XML text.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' Through IStopDelayWeights, callers can reach tram settings by interface; PerPath and Advanced
''' are given there under interface types, while the public PerPaths and Advanced return the
''' concrete types.
''' </summary>
Public Class Trams
    Implements IDisposable, IModelObject, IStopDelayWeights

    Private m_parent As TrafficStream
    Private ReadOnly m_Schema As SchemaElement
    ''' <summary>
    ''' These fields are declared WithEvents so RelayDataChanged can handle each child's
    ''' DataChangedEvent; assigning a new object moves the handler to it, and setting the field to
    ''' Nothing in Dispose unhooks it.
    ''' </summary>
    Private WithEvents _StationaryTime As DoubleField
    Private WithEvents _StopWeighting As IntNode
    Private WithEvents _DelayWeighting As IntNode
    Private WithEvents _PerPaths As DataCollection(Of TramsPerPath)
    Private WithEvents _Advanced As TramsAdvanced
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    ''' <summary>
    ''' Set at the end of every Dispose(Boolean) call, so IsDisposed reports True afterwards and a
    ''' second call skips child disposal.
    ''' </summary>
    Private m_disposed As Boolean

    Public ReadOnly Property Parent() As TrafficStream
        Get
            Return m_parent
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property StationaryTime() As DoubleField Implements IStopDelayWeights.StationaryTime
        Get
            Return _StationaryTime
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property StopWeighting() As IntNode Implements IStopDelayWeights.StopWeighting
        Get
            Return _StopWeighting
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property DelayWeighting() As IntNode Implements IStopDelayWeights.DelayWeighting
        Get
            Return _DelayWeighting
        End Get
    End Property

    ''' <summary>
    ''' Returns the same collection as PerPaths, seen as an enumerable of IPathWeight.
    ''' </summary>
    Private ReadOnly Property IStopDelayWeights_PerPath() As ISchemaEnumerable(Of IPathWeight) Implements IStopDelayWeights.PerPath
        Get
            Return _PerPaths
        End Get
    End Property

    <CollectionItem(True, True)>
    Public ReadOnly Property PerPaths() As ISortableList(Of TramsPerPath)
        Get
            Return _PerPaths
        End Get
    End Property

    Private ReadOnly Property IStopDelayWeights_Advanced() As IDispersionAdvanced Implements IStopDelayWeights.Advanced
        Get
            Return _Advanced
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Advanced() As TramsAdvanced
        Get
            Return _Advanced
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IStopDelayWeights.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

#Region "Construction\Destruction"
    ''' <summary>
    ''' Calls the main constructor with SetDefaults True, so the stationary time and both weightings
    ''' get initial values.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' The parent's schema must have a "Trams" child, because it is looked up before any field is
    ''' created; each field then gets its own schema by name from this object. SetDefaults is also
    ''' passed on to TramsAdvanced.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal SetDefaults As Boolean)
        Me.m_parent = parentIn
        Me.m_Schema = Me.m_parent.Schema.Children("Trams")
        '' initialise variables
        Me._StationaryTime = New DoubleField(Me, "StationaryTime")
        Me._StopWeighting = New IntNode(Me, "StopWeighting")
        Me._DelayWeighting = New IntNode(Me, "DelayWeighting")
        Me._PerPaths = New DataCollection(Of TramsPerPath)(Me, "PerPath")
        Me._Advanced = New TramsAdvanced(Me, SetDefaults)
        '' Now create the AnalysisSet Data Group. Note
        '' that this cannot be turned off so create
        '' regardless
        Me._AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
        ' Only the three scalar fields are initialised here; the per-path list starts empty, and
        ' the advanced object handles its own defaults.
        If SetDefaults = True Then
            '' Set up the defaults
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StationaryTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StopWeighting)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DelayWeighting)
        End If
    End Sub

    ''' <summary>
    ''' Clone constructor: it reuses the source's schema objects for each field but copies no
    ''' values; TramsAdvanced is the one child built from the source item itself. Merge follows this
    ''' with AddChild to copy the data.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStream, ByVal itemToClone As Trams)
        Me.m_parent = parentIn
        Me.m_Schema = itemToClone.Schema
        '' initialise variables
        Me._StationaryTime = New DoubleField(Me, itemToClone._StationaryTime.Schema)
        Me._StopWeighting = New IntNode(Me, itemToClone._StopWeighting.Schema)
        Me._DelayWeighting = New IntNode(Me, itemToClone._DelayWeighting.Schema)
        Me._PerPaths = New DataCollection(Of TramsPerPath)(Me, itemToClone._PerPaths.Schema)
        Me._Advanced = New TramsAdvanced(Me, itemToClone._Advanced)
        Me._AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_disposed
        End Get
    End Property

    ''' <summary>
    ''' With disposing True, each child field is disposed and released, and each per-path item is
    ''' disposed before the list is cleared. The child disposal runs only while m_disposed is still
    ''' False, so repeated calls do nothing further.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_disposed Then
            If disposing Then
                '' Get rid of managed resources
                Me._StationaryTime.Dispose()
                Me._StationaryTime = Nothing
                Me._StopWeighting.Dispose()
                Me._StopWeighting = Nothing
                Me._DelayWeighting.Dispose()
                Me._DelayWeighting = Nothing
                '' Dispose of the PerPaths
                For Each ThisItem As TramsPerPath In Me._PerPaths
                    ThisItem.Dispose()
                Next
                Me._PerPaths.Clear()
                Me._PerPaths = Nothing
                '' Dispose of the Advanced
                Me._Advanced.Dispose()
                Me._Advanced = Nothing
                '' Dispose of the AnalysisSet Data Group
                Me._AnalysisSetDataGroup.Dispose()
                Me._AnalysisSetDataGroup = Nothing
                Me.m_parent = Nothing
            End If
        End If
        Me.m_disposed = True
    End Sub

#Region " IDisposable Support "
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Produces a deep copy under a new parent: the clone constructor sets up fields with the same
    ''' schemas, then AddChild copies the values. parentIn must be a TrafficStream, or the CType
    ''' throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim TypedParent As TrafficStream = CType(parentIn, TrafficStream)
        Dim NewItem As New Trams(TypedParent, Me)
        NewItem.AddChild(Me)
        Return NewItem
    End Function

    ''' <summary>
    ''' Overwrites this object's data with that of itemToCopy, which must be a Trams. The per-path
    ''' list is replaced, not appended to: if this holds paths A and B and the source holds only C,
    ''' the result holds a copy of C alone.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim TypedItem As Trams = CType(itemToCopy, Trams)
        '' Copy the Stationary Time
        Me._StationaryTime.CopyFrom(TypedItem._StationaryTime)
        '' Copy the Stop Weighting
        Me._StopWeighting.CopyFrom(TypedItem._StopWeighting)
        '' Copy the Delay Weighting
        Me._DelayWeighting.CopyFrom(TypedItem._DelayWeighting)
        '' delete my containing PerPaths
        Me._PerPaths.Clear()
        '' copy them from the passed in Project
        For Each ThisPerPath As TramsPerPath In TypedItem._PerPaths
            ' Merge(Me) makes each copied per-path item a child of this object instead of the
            ' source.
            Me._PerPaths.Add(CType(ThisPerPath.Merge(Me), TramsPerPath))
        Next
        '' Copy the Advanced
        Me._Advanced.AddChild(TypedItem._Advanced)
        '' Copy the AnalysisSet Data Group
        Me._AnalysisSetDataGroup.AddChild(TypedItem._AnalysisSetDataGroup)
    End Sub

#Region "Persistence"
    ''' <summary>
    ''' Reads this object's state from xmlNodeIn. Each scalar element is optional, and a missing one
    ''' leaves the current value untouched. The per-path list is always cleared and rebuilt from
    ''' every PerPath element found, so a node with none leaves the list empty.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNodeIn As System.Xml.XmlNode) Implements IModelObject.WriteXml
        '' Read the Stationary Time
        Dim StationaryTimeNode As XmlNode = xmlNodeIn.SelectSingleNode("StationaryTime")
        If Not StationaryTimeNode Is Nothing Then Me._StationaryTime.LoadFromXml(StationaryTimeNode)
        '' Read the Stop Weighting
        Dim StopWeightingNode As XmlNode = xmlNodeIn.SelectSingleNode("StopWeighting")
        If Not StopWeightingNode Is Nothing Then Me._StopWeighting.LoadFromXml(StopWeightingNode)
        '' Read the Delay Weighting
        Dim DelayWeightingNode As XmlNode = xmlNodeIn.SelectSingleNode("DelayWeighting")
        If Not DelayWeightingNode Is Nothing Then Me._DelayWeighting.LoadFromXml(DelayWeightingNode)
        '' Firstly, delete any children I may have
        Me._PerPaths.Clear()
        '' Now read in my children
        For Each ChildNode As XmlNode In xmlNodeIn.SelectNodes("PerPath")
            ' Created with SetDefaults False because its values are loaded from the XML node
            ' straight afterwards.
            Dim NewThing As New TramsPerPath(Me, False)
            NewThing.WriteXml(ChildNode)
            Me._PerPaths.Add(NewThing)
        Next
        '' Read the Advanced
        Dim AdvancedNode As XmlNode = xmlNodeIn.SelectSingleNode("Advanced")
        If Not AdvancedNode Is Nothing Then Me._Advanced.WriteXml(AdvancedNode)
        '' Read the AnalysisSet Data Group
        Dim AnalysisSetDataGroupNode As XmlNode = xmlNodeIn.SelectSingleNode("AnalysisSetDataGroup")
        If Not AnalysisSetDataGroupNode Is Nothing Then Me._AnalysisSetDataGroup.ReadXml(AnalysisSetDataGroupNode)
    End Sub

    Public Sub WriteText(ByVal streamWriterIn As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' Nothing is written, not even the Trams element, when PermittedTrafficChecker rejects
        ' this schema for this object.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) Then
            streamWriterIn.WriteLine("<Trams>")
            '' Write the Stationary Time
            Dim PropertyData As String = Me._StationaryTime.ToXmlValue()
            ' An empty value is written as a self-closing element, so the element is still present
            ' for the next load.
            If PropertyData = "" Then
                streamWriterIn.Write("<StationaryTime/>")
            Else
                streamWriterIn.Write("<StationaryTime>" & PropertyData & "</StationaryTime>")
            End If
            '' Write the Stop Weighting
            PropertyData = Me._StopWeighting.SaveToXml()
            If PropertyData = "" Then
                streamWriterIn.Write("<StopWeighting/>")
            Else
                streamWriterIn.Write("<StopWeighting>" & PropertyData & "</StopWeighting>")
            End If
            '' Write the Delay Weighting
            PropertyData = Me._DelayWeighting.SaveToXml()
            If PropertyData = "" Then
                streamWriterIn.Write("<DelayWeighting/>")
            Else
                streamWriterIn.Write("<DelayWeighting>" & PropertyData & "</DelayWeighting>")
            End If
            '' write my Children
            For Each ThisChild As TramsPerPath In Me._PerPaths
                ThisChild.WriteText(streamWriterIn)
            Next
            '' Write the Advanced
            Me._Advanced.WriteText(streamWriterIn)
            '' Write the AnalysisSet Data Group
            PropertyData = Me._AnalysisSetDataGroup.GetXmlText()
            If PropertyData = "" Then
                streamWriterIn.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriterIn.Write("<AnalysisSetDataGroup>" & PropertyData & "</AnalysisSetDataGroup>")
            End If
            streamWriterIn.WriteLine("</Trams>")
        End If
    End Sub

#End Region

#Region "Data Changed notification"
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' One handler serves all six children and passes the original sender and arguments on
    ''' unchanged, so listeners higher up see which child changed, not this object.
    ''' </summary>
    Private Sub RelayDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _StationaryTime.DataChangedEvent, _StopWeighting.DataChangedEvent, _DelayWeighting.DataChangedEvent, _PerPaths.DataChangedEvent, _Advanced.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

    ''' <summary>
    ''' Returns the first per-path entry whose PathID value equals pathId, or Nothing when none
    ''' matches; with duplicate IDs, the earliest in list order wins.
    ''' </summary>
    Public Function FindPerPath(ByVal pathId As String) As TramsPerPath
        Return PerPaths.Where(Function(ThisPerPath As TramsPerPath) ThisPerPath.PathID.Value = pathId).FirstOrDefault()
    End Function

End Class
End Namespace
