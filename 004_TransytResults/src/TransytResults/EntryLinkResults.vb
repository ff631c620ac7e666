' Represents the results node of one entry link: an integer TimeSegment attribute plus nine child
' result sections, each created with this object as its parent. The constructors build every
' section, either fresh from the parent's "Results" schema or from another instance's schemas, and
' Merge pairs the cloning constructor with AddChild to produce a filled copy under a new parent.
' Change events from the attribute and all sections pass through ChildChanged and are re-raised as
' this object's own DataChangedEvent. WriteXml pulls values in from an existing XML node,
' WriteText streams a Results element out, and Dispose tears down every child and drops the parent
' link.
Imports Core
Imports SchemaModel
Imports Utilities
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class EntryLinkResults
    Implements IDisposable, IModelObject, IMembershipItem, ITimeSegmentItem, ILTSResults

#Region "Constructor, Parent and Schema"

    ''' <summary>
    ''' Chains to the main constructor with SetDefaults True, so a plain construction gets default
    ''' field values.
    ''' </summary>
    Public Sub New(parentIn As EntryLink)
        MyClass.New(parentIn, True)
    End Sub

    Public Sub New(parentIn As EntryLink, SetDefaults As Boolean)
        m_parentEntryLink = parentIn
        ' parentIn must not be Nothing, because its Schema is read straight away to find the
        ' "Results" child schema.
        m_Schema = m_parentEntryLink.Schema.Children("Results")

        ' Every child receives Me, which makes this object its parent and the source its events
        ' bubble up through.
        Me._AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
        Me._VehicleSummary = New EntryLinkVehicleSummary(Me, SetDefaults)
        Me._PedestrianSummary = New EntryLinkPedestrianSummary(Me, SetDefaults)
        Me._FlowsAndSignals = New EntryLinkFlowsAndSignals(Me, SetDefaults)
        Me._StopsAndDelays = New EntryLinkStopsAndDelays(Me, SetDefaults)
        Me._QueuesAndBlocking = New EntryLinkQueuesAndBlocking(Me, SetDefaults)
        Me._FuelConsumption = New EntryLinkFuelResults(Me, SetDefaults)
        Me._JourneyTimes = New EntryLinkJourneyTimesResults(Me, SetDefaults)
        Me._Flare = New EntryLinkFlareResults(Me, SetDefaults)
        Me._Advanced = New EntryLinkAdvancedResults(Me, SetDefaults)

        ' Only the time segment is initialised here; each section gets the same SetDefaults flag
        ' and handles its own defaults.
        If SetDefaults Then

            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)

        End If

    End Sub

    ''' <summary>
    ''' The schema comes from itemToClone, not from parentIn, so the copy keeps the source's schema
    ''' even under a different parent.
    ''' </summary>
    Public Sub New(parentIn As EntryLink, itemToClone As EntryLinkResults)
        m_parentEntryLink = parentIn
        m_Schema = itemToClone.Schema

        ' The time segment gets only the source's schema here; its value is carried over by
        ' AddChild, as Merge does. itemToClone must not be disposed, since Dispose sets these
        ' fields to Nothing and reading them would then fail.
        Me._AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
        Me._VehicleSummary = New EntryLinkVehicleSummary(Me, itemToClone._VehicleSummary)
        Me._PedestrianSummary = New EntryLinkPedestrianSummary(Me, itemToClone._PedestrianSummary)
        Me._FlowsAndSignals = New EntryLinkFlowsAndSignals(Me, itemToClone._FlowsAndSignals)
        Me._StopsAndDelays = New EntryLinkStopsAndDelays(Me, itemToClone._StopsAndDelays)
        Me._QueuesAndBlocking = New EntryLinkQueuesAndBlocking(Me, itemToClone._QueuesAndBlocking)
        Me._FuelConsumption = New EntryLinkFuelResults(Me, itemToClone._FuelConsumption)
        Me._JourneyTimes = New EntryLinkJourneyTimesResults(Me, itemToClone._JourneyTimes)
        Me._Flare = New EntryLinkFlareResults(Me, itemToClone._Flare)
        Me._Advanced = New EntryLinkAdvancedResults(Me, itemToClone._Advanced)

    End Sub

    ''' <summary>
    ''' Set by every constructor and cleared to Nothing by Dispose.
    ''' </summary>
    Private m_parentEntryLink As EntryLink
    Public ReadOnly Property Parent As EntryLink
        Get
            Return m_parentEntryLink
        End Get
    End Property

    ''' <summary>
    ''' Private explicit implementation, so callers through IHierarchyNode get the parent as
    ''' IModelObject while class users get the typed EntryLink.
    ''' </summary>
    Private ReadOnly Property Parent2 As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_parentEntryLink
        End Get
    End Property

    Private ReadOnly m_Schema As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

    ''' <summary>
    ''' Starts False and is not changed anywhere in this class.
    ''' </summary>
    Public Property IsInCollection As Boolean = False Implements IMembershipItem.IsInCollection

#End Region 'Constructor, Parent and Schema

#Region "Item Dispose"

    'Create a public event that is raised for changes in lower level classes.
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ' This Sub responds to DataChangedEvent events of the child items and then
    ' raises a DataChangedEvent in its own right. 
    Private Sub ChildChanged _
        (sender As IHierarchyNode, e As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _VehicleSummary.DataChangedEvent, _PedestrianSummary.DataChangedEvent, _FlowsAndSignals.DataChangedEvent, _StopsAndDelays.DataChangedEvent, _QueuesAndBlocking.DataChangedEvent, _FuelConsumption.DataChangedEvent, _JourneyTimes.DataChangedEvent, _Flare.DataChangedEvent, _Advanced.DataChangedEvent
        ' The original sender is passed on unchanged, so a listener higher up sees the leaf field
        ' or section that changed, not this node.
        RaiseEvent DataChangedEvent(sender, e)

    End Sub

#Region "IDisposable"

    ' Flag for already disposed
    Private m_Disposed As Boolean

    ' Deep disposal is done based on actual type flag
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_Disposed
        End Get
    End Property

    ''' <summary>
    ''' Each child is disposed and then set to Nothing; because the fields are WithEvents, clearing
    ''' them also unhooks ChildChanged, so a disposed child can no longer raise events through this
    ''' node.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)

        ' Multiple calls are ok.
        If m_Disposed Then Return
        ' Deep disposal is redundant when resursing in from Dispose(true)
        If disposing Then

            Me._AttTimeSegment.Dispose()
            Me._AttTimeSegment = Nothing

            Me._VehicleSummary.Dispose()
            Me._VehicleSummary = Nothing

            Me._PedestrianSummary.Dispose()
            Me._PedestrianSummary = Nothing

            Me._FlowsAndSignals.Dispose()
            Me._FlowsAndSignals = Nothing

            Me._StopsAndDelays.Dispose()
            Me._StopsAndDelays = Nothing

            Me._QueuesAndBlocking.Dispose()
            Me._QueuesAndBlocking = Nothing

            Me._FuelConsumption.Dispose()
            Me._FuelConsumption = Nothing

            Me._JourneyTimes.Dispose()
            Me._JourneyTimes = Nothing

            Me._Flare.Dispose()
            Me._Flare = Nothing

            Me._Advanced.Dispose()
            Me._Advanced = Nothing

            ' Set references to Nothing here
            m_parentEntryLink = Nothing
        End If

        ' The flag is set on both paths, so a second call returns at once and never touches the
        ' fields already set to Nothing.
        m_Disposed = True
    End Sub

    ' Implement disposal by user call of Dispose 
    ' (ie not by the garbage collector)
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing True runs the deep disposal of all children and the parent reference.
        Dispose(True)
        ' Do not call the Destructor as this is already 
        ' been handled deterministically.
        GC.SuppressFinalize(Me)
    End Sub

#End Region 'IDisposable

#End Region 'Item Dispose

#Region "IEquality - Shallow Clone, CopyFrom and IsEqualTo"

    ''' <summary>
    ''' parentIn must be an EntryLink, or DirectCast throws InvalidCastException. The cloning
    ''' constructor builds the new tree's structure and AddChild then copies this object's values
    ''' into it; this instance is only read.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        Dim newItem As New EntryLinkResults(DirectCast(parentIn, EntryLink), Me)

        newItem.AddChild(Me)

        Return newItem

    End Function

    Public Sub AddChild(fromItem As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' DirectCast throws InvalidCastException when fromItem is not a EntryLinkResults, and a
        ' null fromItem fails at the first copy.
        Dim itemToCopy As EntryLinkResults = DirectCast(fromItem, EntryLinkResults)

        ' The attribute value is copied straight across, while each section forwards to its own
        ' AddChild, which repeats the copy further down its tree.
        _AttTimeSegment.CopyFrom(itemToCopy._AttTimeSegment)
        _VehicleSummary.AddChild(itemToCopy._VehicleSummary)
        _PedestrianSummary.AddChild(itemToCopy._PedestrianSummary)
        _FlowsAndSignals.AddChild(itemToCopy._FlowsAndSignals)
        _StopsAndDelays.AddChild(itemToCopy._StopsAndDelays)
        _QueuesAndBlocking.AddChild(itemToCopy._QueuesAndBlocking)
        _FuelConsumption.AddChild(itemToCopy._FuelConsumption)
        _JourneyTimes.AddChild(itemToCopy._JourneyTimes)
        _Flare.AddChild(itemToCopy._Flare)
        _Advanced.AddChild(itemToCopy._Advanced)

    End Sub

#End Region 'IEquality - Shallow Clone, CopyFrom and IsEqualTo

#Region "IXMLAble - Read, Write, WriteSchema"

    Public Sub WriteXml(nodePassed As System.Xml.XmlNode) Implements IModelObject.WriteXml

        Dim singleAttributeNode As System.Xml.XmlNode
        singleAttributeNode = nodePassed.SelectSingleNode("@TimeSegment")
        If singleAttributeNode IsNot Nothing Then
            _AttTimeSegment.LoadFromXml(singleAttributeNode)
        End If

        Dim singleChildNode As System.Xml.XmlNode
        singleChildNode = nodePassed.SelectSingleNode("VehicleSummary")
        If singleChildNode IsNot Nothing Then
            _VehicleSummary.WriteXml(singleChildNode)
        End If
        singleChildNode = nodePassed.SelectSingleNode("PedestrianSummary")
        If singleChildNode IsNot Nothing Then
            _PedestrianSummary.WriteXml(singleChildNode)
        End If
        singleChildNode = nodePassed.SelectSingleNode("FlowsAndSignals")
        If singleChildNode IsNot Nothing Then
            _FlowsAndSignals.WriteXml(singleChildNode)
        End If
        singleChildNode = nodePassed.SelectSingleNode("StopsAndDelays")
        If singleChildNode IsNot Nothing Then
            _StopsAndDelays.WriteXml(singleChildNode)
        End If
        singleChildNode = nodePassed.SelectSingleNode("QueuesAndBlocking")
        If singleChildNode IsNot Nothing Then
            _QueuesAndBlocking.WriteXml(singleChildNode)
        End If
        singleChildNode = nodePassed.SelectSingleNode("FuelConsumption")
        If singleChildNode IsNot Nothing Then
            _FuelConsumption.WriteXml(singleChildNode)
        End If
        singleChildNode = nodePassed.SelectSingleNode("JourneyTimes")
        If singleChildNode IsNot Nothing Then
            _JourneyTimes.WriteXml(singleChildNode)
        End If
        singleChildNode = nodePassed.SelectSingleNode("Flare")
        If singleChildNode IsNot Nothing Then
            _Flare.WriteXml(singleChildNode)
        End If
        singleChildNode = nodePassed.SelectSingleNode("Advanced")
        If singleChildNode IsNot Nothing Then
            _Advanced.WriteXml(singleChildNode)
        End If

    End Sub

    Public Sub WriteText(writer As System.IO.StreamWriter) Implements IModelObject.WriteText

        ' When the schema is not permitted, nothing is written at all, not even an empty Results
        ' element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then

            ' Produces an opening tag such as <Results TimeSegment="3"> on its own line, then the
            ' sections in the same fixed order WriteXml uses, then the closing tag.
            writer.Write("<Results")
            writer.Write(" TimeSegment=""")
            writer.Write(_AttTimeSegment.ToXmlValue())
            writer.Write("""")
            writer.WriteLine(">")

            _VehicleSummary.WriteText(writer)
            _PedestrianSummary.WriteText(writer)
            _FlowsAndSignals.WriteText(writer)
            _StopsAndDelays.WriteText(writer)
            _QueuesAndBlocking.WriteText(writer)
            _FuelConsumption.WriteText(writer)
            _JourneyTimes.WriteText(writer)
            _Flare.WriteText(writer)
            _Advanced.WriteText(writer)

            writer.WriteLine("</Results>")

        End If

    End Sub

#End Region 'IXMLAble - Read, Write, WriteSchema

#Region "Attribute Object"

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on ChildChanged can listen to it; the same holds
    ''' for every section field below.
    ''' </summary>
    Private WithEvents _AttTimeSegment As ReportedIntField
    ''' <summary>
    ''' The single field backs the time segment property of both ITimeSegmentItem and ILTSResults.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property AttTimesegment As ReportedIntField Implements ITimeSegmentItem.AttTimesegment, ILTSResults.AttTimesegment
        Get
            Return _AttTimeSegment
        End Get
    End Property


#End Region 'Attribute Object


#Region "Element Objects"

    Private WithEvents _VehicleSummary As EntryLinkVehicleSummary
    ''' <summary>
    ''' Private interface implementation that returns the concrete section as its ILTSResults
    ''' interface type; the public property below returns the same object typed as the concrete
    ''' class. Every section that follows uses this pairing.
    ''' </summary>
    Private ReadOnly Property ILTSResults_VehicleSummary() As IResultsVehicleSummary Implements ILTSResults.VehicleSummary
        Get
            Return _VehicleSummary
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property VehicleSummary As EntryLinkVehicleSummary
        Get
            Return _VehicleSummary
        End Get
    End Property

    ''' <summary>
    ''' Set by the constructors and cleared by Dispose, so reading it after disposal yields Nothing.
    ''' </summary>
    Private WithEvents _PedestrianSummary As EntryLinkPedestrianSummary
    Private ReadOnly Property ILTSResults_PedestrianSummary() As IResultsPedestrianSummary Implements ILTSResults.PedestrianSummary
        Get
            Return _PedestrianSummary
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property PedestrianSummary As EntryLinkPedestrianSummary
        Get
            Return _PedestrianSummary
        End Get
    End Property

    Private WithEvents _FlowsAndSignals As EntryLinkFlowsAndSignals
    Private ReadOnly Property ILTSResults_FlowsAndSignals() As IResultsFlowsAndSignals Implements ILTSResults.FlowsAndSignals
        Get
            Return _FlowsAndSignals
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property FlowsAndSignals As EntryLinkFlowsAndSignals
        Get
            Return _FlowsAndSignals
        End Get
    End Property

    ''' <summary>
    ''' As with the other sections, AddChild, WriteXml, WriteText and Dispose all reach this field,
    ''' so a section added to the class has to be wired into each of them and into the Handles list.
    ''' </summary>
    Private WithEvents _StopsAndDelays As EntryLinkStopsAndDelays
    Private ReadOnly Property ILTSResults_StopsAndDelays() As IResultsStopsAndDelays Implements ILTSResults.StopsAndDelays
        Get
            Return _StopsAndDelays
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property StopsAndDelays As EntryLinkStopsAndDelays
        Get
            Return _StopsAndDelays
        End Get
    End Property

    Private WithEvents _QueuesAndBlocking As EntryLinkQueuesAndBlocking
    Private ReadOnly Property ILTSResults_QueuesAndBlocking() As IResultsQueuesAndBlocking Implements ILTSResults.QueuesAndBlocking
        Get
            Return _QueuesAndBlocking
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property QueuesAndBlocking As EntryLinkQueuesAndBlocking
        Get
            Return _QueuesAndBlocking
        End Get
    End Property

    ''' <summary>
    ''' The public property returns EntryLinkFuelResults, while ILTSResults sees it as
    ''' IResultsFuelConsumption.
    ''' </summary>
    Private WithEvents _FuelConsumption As EntryLinkFuelResults
    Private ReadOnly Property ILTSResults_FuelConsumption() As IResultsFuelConsumption Implements ILTSResults.FuelConsumption
        Get
            Return _FuelConsumption
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property FuelConsumption As EntryLinkFuelResults
        Get
            Return _FuelConsumption
        End Get
    End Property

    Private WithEvents _JourneyTimes As EntryLinkJourneyTimesResults
    Private ReadOnly Property ILTSResults_JourneyTimes() As IResultsJourneyTimes Implements ILTSResults.JourneyTimes
        Get
            Return _JourneyTimes
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property JourneyTimes As EntryLinkJourneyTimesResults
        Get
            Return _JourneyTimes
        End Get
    End Property

    ''' <summary>
    ''' Read from the "Flare" child element by WriteXml and written eighth by WriteText.
    ''' </summary>
    Private WithEvents _Flare As EntryLinkFlareResults
    Private ReadOnly Property ILTSResults_Flare() As IResultsFlare Implements ILTSResults.Flare
        Get
            Return _Flare
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property Flare As EntryLinkFlareResults
        Get
            Return _Flare
        End Get
    End Property

    ''' <summary>
    ''' The last section in every fixed sequence: construction, cloning, copying, reading, writing
    ''' and disposal.
    ''' </summary>
    Private WithEvents _Advanced As EntryLinkAdvancedResults
    Private ReadOnly Property ILTSResults_Advanced() As IResultsAdvanced Implements ILTSResults.Advanced
        Get
            Return _Advanced
        End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property Advanced As EntryLinkAdvancedResults
        Get
            Return _Advanced
        End Get
    End Property

#End Region 'Element Objects

End Class

End Namespace
