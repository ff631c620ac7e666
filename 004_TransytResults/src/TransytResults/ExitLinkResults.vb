' Holds the results node of an exit link: a TimeSegment field plus nine result sections, from
' vehicle summary through to advanced, each built by the constructor with this object as its
' parent. Each section is exposed twice, once through a public property of its own type and once
' through a private property that implements ILTSResults with the matching interface type. Merge
' builds a new results object under another exit link in two steps: the clone constructor creates
' the fields and sections, then AddChild copies values into them section by section. WriteXml
' reads values out of an XML node into the field and sections, and WriteText writes them back as a
' Results element. Change events from the field and from every section are raised again as this
' node's own DataChangedEvent.
Imports System.IO
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel
Imports Core
Imports System.Xml
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Implements the membership, time segment and ILTSResults contracts over the same nine sections
''' and one field, so callers using any of these interfaces reach the same objects.
''' </summary>
Public Class ExitLinkResults
    Implements IModelObject, IMembershipItem, ITimeSegmentItem, TRANSYTDataModel.TRANSYTData.ILTSResults
    Implements IDisposable

    ''' <summary>
    ''' Raised for every change reported by the TimeSegment field or any section, so listeners on
    ''' this node hear about changes anywhere beneath it; the sender passed on is the child that
    ''' changed, not this object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Cleared in Dispose, after which both Parent and the IHierarchyNode parent return Nothing.
    ''' </summary>
    Private _Parent As ExitLink

    Public ReadOnly Property Parent() As ExitLink
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Reachable only through IHierarchyNode; it returns the same object as Parent, widened to
    ''' IModelObject.
    ''' </summary>
    Private ReadOnly Property HierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Looked up as the "Results" child of the parent's schema by the defaults constructor, or
    ''' taken over from the source by the clone constructor; WriteText checks it before writing
    ''' anything.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Only stored here; this class never reads it itself.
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

#Region " TimeSegment property : "
    ''' <summary>
    ''' Declared WithEvents so its DataChangedEvent reaches _Data_DataChangedEvent; setting it to
    ''' Nothing in Dispose also detaches that handler, and the same holds for each section field
    ''' below.
    ''' </summary>
    Private WithEvents _AttTimeSegment As ReportedIntField

    <CollectionItem(True, False)>
    Public ReadOnly Property AttTimesegment() As ReportedIntField Implements ITimeSegmentItem.AttTimesegment, TRANSYTDataModel.TRANSYTData.ILTSResults.AttTimesegment
        Get
            Return _AttTimeSegment
        End Get
    End Property
#End Region

#Region " VehicleSummary property : "
    Private WithEvents _VehicleSummary As ExitLinkVehicleSummary
    ''' <summary>
    ''' Returns the same object as the public VehicleSummary property, typed as the interface
    ''' ILTSResults expects; every section below repeats this private/public pairing.
    ''' </summary>
    Private ReadOnly Property Interface_ILTSResults_VehicleSummary As TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary Implements TRANSYTDataModel.TRANSYTData.ILTSResults.VehicleSummary
        Get
            Return _VehicleSummary
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property VehicleSummary() As ExitLinkVehicleSummary
        Get
            Return _VehicleSummary
        End Get
    End Property
#End Region

#Region " PedestrianSummary property : "
    Private WithEvents _PedestrianSummary As ExitLinkPedestrianSummary
    Private ReadOnly Property Interface_ILTSResults_PedestrianSummary As TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary Implements TRANSYTDataModel.TRANSYTData.ILTSResults.PedestrianSummary
        Get
            Return _PedestrianSummary
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property PedestrianSummary() As ExitLinkPedestrianSummary
        Get
            Return _PedestrianSummary
        End Get
    End Property
#End Region

#Region " FlowsAndSignals property : "
    Private WithEvents _FlowsAndSignals As ExitLinkFlowsAndSignals
    Private ReadOnly Property Interface_ILTSResults_FlowsAndSignals As TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals Implements TRANSYTDataModel.TRANSYTData.ILTSResults.FlowsAndSignals
        Get
            Return _FlowsAndSignals
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property FlowsAndSignals() As ExitLinkFlowsAndSignals
        Get
            Return _FlowsAndSignals
        End Get
    End Property
#End Region

#Region " StopsAndDelays property : "
    Private WithEvents _StopsAndDelays As ExitLinkStopsAndDelays
    Private ReadOnly Property Interface_ILTSResults_StopsAndDelays As TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays Implements TRANSYTDataModel.TRANSYTData.ILTSResults.StopsAndDelays
        Get
            Return _StopsAndDelays
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property StopsAndDelays() As ExitLinkStopsAndDelays
        Get
            Return _StopsAndDelays
        End Get
    End Property
#End Region

#Region " QueuesAndBlocking property : "
    Private WithEvents _QueuesAndBlocking As ExitLinkQueuesAndBlocking
    Private ReadOnly Property Interface_ILTSResults_QueuesAndBlocking As TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking Implements TRANSYTDataModel.TRANSYTData.ILTSResults.QueuesAndBlocking
        Get
            Return _QueuesAndBlocking
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property QueuesAndBlocking() As ExitLinkQueuesAndBlocking
        Get
            Return _QueuesAndBlocking
        End Get
    End Property
#End Region

#Region " FuelConsumption property : "
    Private WithEvents _FuelConsumption As ExitLinkFuelResults
    Private ReadOnly Property Interface_ILTSResults_FuelConsumption As TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption Implements TRANSYTDataModel.TRANSYTData.ILTSResults.FuelConsumption
        Get
            Return _FuelConsumption
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumption() As ExitLinkFuelResults
        Get
            Return _FuelConsumption
        End Get
    End Property
#End Region

#Region " JourneyTimes property : "
    Private WithEvents _JourneyTimes As ExitLinkJourneyTimesResults
    Private ReadOnly Property Interface_ILTSResults_JourneyTimes As TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes Implements TRANSYTDataModel.TRANSYTData.ILTSResults.JourneyTimes
        Get
            Return _JourneyTimes
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property JourneyTimes() As ExitLinkJourneyTimesResults
        Get
            Return _JourneyTimes
        End Get
    End Property
#End Region

#Region " Flare property : "
    Private WithEvents _Flare As ExitLinkFlareResults
    Private ReadOnly Property Interface_ILTSResults_Flare As TRANSYTDataModel.TRANSYTData.IResultsFlare Implements TRANSYTDataModel.TRANSYTData.ILTSResults.Flare
        Get
            Return _Flare
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Flare() As ExitLinkFlareResults
        Get
            Return _Flare
        End Get
    End Property
#End Region

#Region " Advanced property : "
    Private WithEvents _Advanced As ExitLinkAdvancedResults
    Private ReadOnly Property Interface_ILTSResults_Advanced As TRANSYTDataModel.TRANSYTData.IResultsAdvanced Implements TRANSYTDataModel.TRANSYTData.ILTSResults.Advanced
        Get
            Return _Advanced
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Advanced() As ExitLinkAdvancedResults
        Get
            Return _Advanced
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Passes True for SetDefaults, so the TimeSegment field receives its default value.
    ''' </summary>
    Public Sub New(parentIn As ExitLink)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read straight away to find the "Results"
    ''' schema child.
    ''' </summary>
    Public Sub New(parentIn As ExitLink, SetDefaults As Boolean)
        ' Set the parent of this item and identifier :
        _Parent = parentIn
        _Schema = _Parent.Schema.Children("Results")

        ' Initialise a child object for each of the data retrieval modes:
        _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")

        ' SetDefaults is passed on so each section applies or skips its own defaults by the same
        ' choice.
        _VehicleSummary = New ExitLinkVehicleSummary(Me, SetDefaults)
        _PedestrianSummary = New ExitLinkPedestrianSummary(Me, SetDefaults)
        _FlowsAndSignals = New ExitLinkFlowsAndSignals(Me, SetDefaults)
        _StopsAndDelays = New ExitLinkStopsAndDelays(Me, SetDefaults)
        _QueuesAndBlocking = New ExitLinkQueuesAndBlocking(Me, SetDefaults)
        _FuelConsumption = New ExitLinkFuelResults(Me, SetDefaults)
        _JourneyTimes = New ExitLinkJourneyTimesResults(Me, SetDefaults)
        _Flare = New ExitLinkFlareResults(Me, SetDefaults)
        _Advanced = New ExitLinkAdvancedResults(Me, SetDefaults)

        ' With SetDefaults False the TimeSegment field stays as constructed, leaving it to be
        ' filled later, for example by WriteXml or AddChild.
        If SetDefaults Then
            ' Set any attributes with a default value:
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
        End If

    End Sub

    ''' <summary>
    ''' Builds a fresh field and fresh sections owned by this object, matching the source's
    ''' structure; the TimeSegment field is created from the source field's schema, and its value is
    ''' copied later by AddChild, as Merge does.
    ''' </summary>
    Public Sub New(parentIn As ExitLink, itemToClone As ExitLinkResults)
        ' Set the parent of this item and identifier :
        _Parent = parentIn
        ' Reuses the source's schema object instead of looking it up again under the new parent.
        _Schema = itemToClone.Schema

        ' Initialise a child object for each of the data retrieval modes:
        _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)

        _VehicleSummary = New ExitLinkVehicleSummary(Me, itemToClone._VehicleSummary)
        _PedestrianSummary = New ExitLinkPedestrianSummary(Me, itemToClone._PedestrianSummary)
        _FlowsAndSignals = New ExitLinkFlowsAndSignals(Me, itemToClone._FlowsAndSignals)
        _StopsAndDelays = New ExitLinkStopsAndDelays(Me, itemToClone._StopsAndDelays)
        _QueuesAndBlocking = New ExitLinkQueuesAndBlocking(Me, itemToClone._QueuesAndBlocking)
        _FuelConsumption = New ExitLinkFuelResults(Me, itemToClone._FuelConsumption)
        _JourneyTimes = New ExitLinkJourneyTimesResults(Me, itemToClone._JourneyTimes)
        _Flare = New ExitLinkFlareResults(Me, itemToClone._Flare)
        _Advanced = New ExitLinkAdvancedResults(Me, itemToClone._Advanced)
    End Sub

#Region " IDisposable Support "

    Private _IsDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me._IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' The _IsDisposed check makes a second call do nothing; when disposing is False no children
    ''' are touched and only the flag is set.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._IsDisposed Then
            If disposing Then
                ' Each child is disposed and then set to Nothing, in the same order the
                ' constructors create them, which also detaches its WithEvents handler.
                _AttTimeSegment.Dispose()
                _AttTimeSegment = Nothing
                _VehicleSummary.Dispose()
                _VehicleSummary = Nothing

                _PedestrianSummary.Dispose()
                _PedestrianSummary = Nothing

                _FlowsAndSignals.Dispose()
                _FlowsAndSignals = Nothing

                _StopsAndDelays.Dispose()
                _StopsAndDelays = Nothing

                _QueuesAndBlocking.Dispose()
                _QueuesAndBlocking = Nothing

                _FuelConsumption.Dispose()
                _FuelConsumption = Nothing

                _JourneyTimes.Dispose()
                _JourneyTimes = Nothing

                _Flare.Dispose()
                _Flare = Nothing

                _Advanced.Dispose()
                _Advanced = Nothing

                ' Drops the reference to the parent; the parent itself is not disposed here.
                _Parent = Nothing

            End If

            Me._IsDisposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' Dispose(True) has already released the children, so finalization of this object is
        ' skipped.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' parentIn must be an ExitLink, or CType throws InvalidCastException; this object is left
    ''' unchanged and a separate copy is returned that is attached to the new parent.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) _
    As IModelObject _
    Implements IModelObject.Merge
        Dim newParent As ExitLink = CType(parentIn, ExitLink)
        ' The clone constructor must run first: AddChild only copies values into sections that
        ' already exist.
        Dim cloneResults As New ExitLinkResults(newParent, Me)

        ' Clone all user data links from OldResults to the NewResults object and set internal links between the two.
        cloneResults.AddChild(Me)
        Return cloneResults
    End Function

    ''' <summary>
    ''' itemToCloneIn must be a ExitLinkResults, or CType throws. Values are copied into sections
    ''' this object already owns, so the constructor must have created them first.
    ''' </summary>
    Public Sub AddChild(itemToCloneIn As IHierarchyNode) _
    Implements IHierarchyNode.AddChild
        Dim OldResults As ExitLinkResults = CType(itemToCloneIn, ExitLinkResults)
        ' The TimeSegment value is copied as a single field, while each section copies its own
        ' contents through its own AddChild, so the copy reaches down through every section's
        ' children.
        _AttTimeSegment.CopyFrom(OldResults._AttTimeSegment)
        _VehicleSummary.AddChild(OldResults._VehicleSummary)

        _PedestrianSummary.AddChild(OldResults._PedestrianSummary)

        _FlowsAndSignals.AddChild(OldResults._FlowsAndSignals)

        _StopsAndDelays.AddChild(OldResults._StopsAndDelays)

        _QueuesAndBlocking.AddChild(OldResults._QueuesAndBlocking)

        _FuelConsumption.AddChild(OldResults._FuelConsumption)

        _JourneyTimes.AddChild(OldResults._JourneyTimes)

        _Flare.AddChild(OldResults._Flare)

        _Advanced.AddChild(OldResults._Advanced)
    End Sub

    ''' <summary>
    ''' Despite writing nothing, this reads values in: the TimeSegment attribute and each section
    ''' element are looked up by name directly under XmlNode, and any that are missing are skipped,
    ''' leaving the current value or section contents as they were.
    ''' </summary>
    Public Sub WriteXml(ByVal XmlNode As XmlNode) _
   Implements IModelObject.WriteXml

        Dim usNode As XmlNode

        ' The "@" prefix selects the TimeSegment attribute of XmlNode rather than a child element.
        usNode = XmlNode.SelectSingleNode("@TimeSegment")
        If usNode IsNot Nothing Then _AttTimeSegment.LoadFromXml(usNode)

        ' Each section gets only its own child element and reads the rest itself; an element such
        ' as Flare that is absent does not stop the later sections from loading.
        usNode = XmlNode.SelectSingleNode("VehicleSummary")
        If Not usNode Is Nothing Then _VehicleSummary.WriteXml(usNode)

        usNode = XmlNode.SelectSingleNode("PedestrianSummary")
        If Not usNode Is Nothing Then _PedestrianSummary.WriteXml(usNode)

        usNode = XmlNode.SelectSingleNode("FlowsAndSignals")
        If Not usNode Is Nothing Then _FlowsAndSignals.WriteXml(usNode)

        usNode = XmlNode.SelectSingleNode("StopsAndDelays")
        If Not usNode Is Nothing Then _StopsAndDelays.WriteXml(usNode)

        usNode = XmlNode.SelectSingleNode("QueuesAndBlocking")
        If Not usNode Is Nothing Then _QueuesAndBlocking.WriteXml(usNode)

        usNode = XmlNode.SelectSingleNode("FuelConsumption")
        If Not usNode Is Nothing Then _FuelConsumption.WriteXml(usNode)

        usNode = XmlNode.SelectSingleNode("JourneyTimes")
        If Not usNode Is Nothing Then _JourneyTimes.WriteXml(usNode)

        usNode = XmlNode.SelectSingleNode("Flare")
        If Not usNode Is Nothing Then _Flare.WriteXml(usNode)

        usNode = XmlNode.SelectSingleNode("Advanced")
        If Not usNode Is Nothing Then _Advanced.WriteXml(usNode)

    End Sub

    ''' <summary>
    ''' Writes the results as text markup, with the start tag, the sections and the end tag in that
    ''' order, or writes nothing when the schema check fails.
    ''' </summary>
    Public Sub WriteText(streamWriterIn As StreamWriter) _
   Implements IModelObject.WriteText

        Dim startTag As String

        ' When the schema is not permitted, the whole element is left out: neither the start tag
        ' nor the end tag is written and no section is written.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            Return
        End If

        startTag = "Results"
        streamWriterIn.Write("<" & startTag)
        ' For a time segment value of 3 this gives the start tag <Results TimeSegment="3">, closed
        ' by the Write of the quote and the WriteLine of ">".
        streamWriterIn.Write(" TimeSegment=""" & _AttTimeSegment.ToXmlValue())
        streamWriterIn.Write("""")
        streamWriterIn.WriteLine(">")

        ' Sections are written in constructor order, and each writes its own element, which may be
        ' empty or left out depending on that section's own checks.
        _VehicleSummary.WriteText(streamWriterIn)
        _PedestrianSummary.WriteText(streamWriterIn)
        _FlowsAndSignals.WriteText(streamWriterIn)
        _StopsAndDelays.WriteText(streamWriterIn)
        _QueuesAndBlocking.WriteText(streamWriterIn)
        _FuelConsumption.WriteText(streamWriterIn)
        _JourneyTimes.WriteText(streamWriterIn)
        _Flare.WriteText(streamWriterIn)
        _Advanced.WriteText(streamWriterIn)

        streamWriterIn.WriteLine("</Results>")

    End Sub

    ''' <summary>
    ''' One handler serves the TimeSegment field and all nine sections; it passes the original
    ''' sender and arguments on unchanged.
    ''' </summary>
    Private Sub _Data_DataChangedEvent(sender As IHierarchyNode, e As IDataChangeArgs) _
    Handles _AttTimeSegment.DataChangedEvent, _VehicleSummary.DataChangedEvent, _PedestrianSummary.DataChangedEvent, _FlowsAndSignals.DataChangedEvent, _StopsAndDelays.DataChangedEvent, _QueuesAndBlocking.DataChangedEvent, _FuelConsumption.DataChangedEvent, _JourneyTimes.DataChangedEvent, _Flare.DataChangedEvent, _Advanced.DataChangedEvent

        RaiseEvent DataChangedEvent(sender, e)

    End Sub

End Class
End Namespace
