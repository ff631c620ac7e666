' Holds one link's results for a time segment: a reported TimeSegment value plus nine result
' sections, each built with this object as its parent. Every section is exposed twice, once
' through a typed public property and once through a private property that satisfies ILTSResults
' with an interface type, and both return the same instance. Change events from the time segment
' field and all nine sections are caught by PassOnEvents and raised again as this object's
' DataChangedEvent. Merge copies in two steps: the clone constructor builds the structure, then
' AddChild copies the values. WriteXml reads values in from an XML node and WriteText writes them
' out, both visiting the sections in the same fixed order.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYTDataModel.TRANSYTData

    Public Class LinkResults
        Implements IDisposable, IModelObject, IMembershipItem, ITimeSegmentItem, ILTSResults

#Region "Member Variables"

        ''' <summary>
        ''' Back-reference to the owning link, returned by both Parent and Parent2; Dispose sets it
        ''' to Nothing, so Parent returns Nothing after disposal.
        ''' </summary>
        Private _Link As Link
        ''' <summary>
        ''' The "Results" schema child of the link's schema, or the source's schema when cloning;
        ''' WriteText also checks it against the permitted-traffic rules.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' Declared WithEvents so the Handles clause on PassOnEvents follows the field: assigning a
        ''' new object moves the handler onto it, and setting the field to Nothing in Dispose
        ''' removes the handler.
        ''' </summary>
        Private WithEvents _AttTimeSegment As ReportedIntField
        Private WithEvents _VehicleSummary As VehicleSummaryResults
        Private WithEvents _PedestrianSummary As LinkPedestrianSummary
        Private WithEvents _FlowsAndSignals As LinkFlowsAndSignals
        Private WithEvents _StopsAndDelays As LinkStopsAndDelays
        Private WithEvents _QueuesAndBlocking As LinkQueuesAndBlocking
        Private WithEvents _FuelConsumption As LinkFuelResults
        Private WithEvents _JourneyTimes As LinkJourneyTimesResults
        Private WithEvents _Flare As LinkFlareResults
        Private WithEvents _Advanced As LinkAdvancedResults

#End Region ' Member Variables

        ''' <summary>
        ''' Raised only from PassOnEvents, passing on the child's own sender and arguments
        ''' unchanged.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Property Accessors"

        Public ReadOnly Property Parent As Link
            Get
                Return _Link
            End Get
        End Property
        ''' <summary>
        ''' Private implementation of IHierarchyNode.Parent; it returns the same link as Parent,
        ''' typed as IModelObject for hierarchy code.
        ''' </summary>
        Private ReadOnly Property Parent2() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Link
            End Get
        End Property
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property
        ''' <summary>
        ''' Starts False and nothing in this class sets it; whoever adds the object to a collection
        ''' is expected to change it.
        ''' </summary>
        Public Property IsInCollection() As Boolean = False Implements IMembershipItem.IsInCollection

        ''' <summary>
        ''' One property satisfies both ITimeSegmentItem and ILTSResults, so either interface reads
        ''' the same field instance.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property AttTimesegment As ReportedIntField Implements ITimeSegmentItem.AttTimesegment, ILTSResults.AttTimesegment
            Get
                Return _AttTimeSegment
            End Get
        End Property

        ''' <summary>
        ''' This and the other private LTS properties return the same objects as their public twins,
        ''' so changes made through ILTSResults show up through the typed properties too.
        ''' </summary>
        Private ReadOnly Property LTSVehicleSummary As IResultsVehicleSummary Implements ILTSResults.VehicleSummary
            Get
                Return _VehicleSummary
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property VehicleSummary As VehicleSummaryResults
            Get
                Return _VehicleSummary
            End Get
        End Property

        Private ReadOnly Property LTSPedestrianSummary As IResultsPedestrianSummary Implements ILTSResults.PedestrianSummary
            Get
                Return _PedestrianSummary
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property PedestrianSummary As LinkPedestrianSummary
            Get
                Return _PedestrianSummary
            End Get
        End Property

        Private ReadOnly Property LTSFlowsAndSignals As IResultsFlowsAndSignals Implements ILTSResults.FlowsAndSignals
            Get
                Return _FlowsAndSignals
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property FlowsAndSignals As LinkFlowsAndSignals
            Get
                Return _FlowsAndSignals
            End Get
        End Property

        Private ReadOnly Property LTSStopsAndDelays As IResultsStopsAndDelays Implements ILTSResults.StopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property StopsAndDelays As LinkStopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property

        Private ReadOnly Property LTSQueuesAndBlocking As IResultsQueuesAndBlocking Implements ILTSResults.QueuesAndBlocking
            Get
                Return _QueuesAndBlocking
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property QueuesAndBlocking As LinkQueuesAndBlocking
            Get
                Return _QueuesAndBlocking
            End Get
        End Property

        Private ReadOnly Property LTSFuelConsumption As IResultsFuelConsumption Implements ILTSResults.FuelConsumption
            Get
                Return _FuelConsumption
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumption As LinkFuelResults
            Get
                Return _FuelConsumption
            End Get
        End Property

        Private ReadOnly Property LTSJourneyTimes As IResultsJourneyTimes Implements ILTSResults.JourneyTimes
            Get
                Return _JourneyTimes
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property JourneyTimes As LinkJourneyTimesResults
            Get
                Return _JourneyTimes
            End Get
        End Property

        Private ReadOnly Property LTSFlare As IResultsFlare Implements ILTSResults.Flare
            Get
                Return _Flare
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property Flare As LinkFlareResults
            Get
                Return _Flare
            End Get
        End Property

        Private ReadOnly Property LTSAdvanced As IResultsAdvanced Implements ILTSResults.Advanced
            Get
                Return _Advanced
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property Advanced As LinkAdvancedResults
            Get
                Return _Advanced
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Convenience overload that always applies default values.
        ''' </summary>
        Public Sub New(parentIn As Link)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Needs the link's schema to have a "Results" child, because the lookup on the next line
        ''' uses that name. SetDefaults is passed to every section; the time segment gets its
        ''' initial value only when it is True, which lets callers that load from XML skip defaults
        ''' they would overwrite.
        ''' </summary>
        Public Sub New(parentIn As Link, SetDefaults As Boolean)
            _Link = parentIn
            _Schema = _Link.Schema.Children.Item("Results")

            ' The field is created before the sections so it exists even if a section's
            ' constructor fails part way through.
            _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")

            Me._VehicleSummary = New VehicleSummaryResults(Me, SetDefaults)
            Me._PedestrianSummary = New LinkPedestrianSummary(Me, SetDefaults)
            Me._FlowsAndSignals = New LinkFlowsAndSignals(Me, SetDefaults)
            Me._StopsAndDelays = New LinkStopsAndDelays(Me, SetDefaults)
            Me._QueuesAndBlocking = New LinkQueuesAndBlocking(Me, SetDefaults)
            Me._FuelConsumption = New LinkFuelResults(Me, SetDefaults)
            Me._JourneyTimes = New LinkJourneyTimesResults(Me, SetDefaults)
            Me._Flare = New LinkFlareResults(Me, SetDefaults)
            Me._Advanced = New LinkAdvancedResults(Me, SetDefaults)
            If (SetDefaults) Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
            End If
        End Sub

        'not virtual empty constructor! - needed for clone
        Public Sub New(parentIn As Link, itemToClone As LinkResults)
            ' Builds the same structure as the source, sharing its schema and the time segment's
            ' schema. The time segment value is not copied here; Merge fills it afterwards through
            ' AddChild.
            _Link = parentIn
            _Schema = itemToClone.Schema
            _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
            Me._VehicleSummary = New VehicleSummaryResults(Me, itemToClone._VehicleSummary)
            Me._PedestrianSummary = New LinkPedestrianSummary(Me, itemToClone._PedestrianSummary)
            Me._FlowsAndSignals = New LinkFlowsAndSignals(Me, itemToClone._FlowsAndSignals)
            Me._StopsAndDelays = New LinkStopsAndDelays(Me, itemToClone._StopsAndDelays)
            Me._QueuesAndBlocking = New LinkQueuesAndBlocking(Me, itemToClone._QueuesAndBlocking)
            Me._FuelConsumption = New LinkFuelResults(Me, itemToClone._FuelConsumption)
            Me._JourneyTimes = New LinkJourneyTimesResults(Me, itemToClone._JourneyTimes)
            Me._Flare = New LinkFlareResults(Me, itemToClone._Flare)
            Me._Advanced = New LinkAdvancedResults(Me, itemToClone._Advanced)
        End Sub

#End Region ' Constructors

#Region "Destructor and Dispose"

        ' IsDisposed tracks whether the object has been disposed.
        Private _IsDisposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me._IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The _IsDisposed check makes repeated calls harmless. Children are disposed and released
        ''' only when disposing is True; otherwise the object is just marked disposed. Setting the
        ''' WithEvents fields to Nothing also removes the PassOnEvents wiring.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Me._IsDisposed Then
                Return
            End If
            If disposing Then
                _AttTimeSegment.Dispose()
                _AttTimeSegment = Nothing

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

                _Link = Nothing

            End If

            _IsDisposed = True
        End Sub

        ''' <summary>
        ''' Runs the managed clean-up path and then tells the garbage collector that no finalization
        ''' is needed for this object.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(True)
            ' Suppress finalization.
            GC.SuppressFinalize(Me)
        End Sub

#End Region 'Destructor and Dispose

#Region "Clone"

        ''' <summary>
        ''' newParent must be a Link, or DirectCast throws InvalidCastException. The new object gets
        ''' its structure from the clone constructor, and AddChild(Me) then copies this object's
        ''' values into it, so the result is attached to newParent while this object stays
        ''' unchanged.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newChild As New LinkResults(DirectCast(newParent, Link), Me)
            newChild.AddChild(Me)
            Return newChild
        End Function

        Public Sub AddChild(sourceIn As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' The source must be a LinkResults, or the cast throws. Both objects are assumed to
            ' have all nine sections, since each one is used directly without a Nothing check.
            Dim source As LinkResults = DirectCast(sourceIn, LinkResults)

            ' The time segment value is copied directly; each section below then copies its own
            ' data from the matching section of the source.
            _AttTimeSegment.CopyFrom(source._AttTimeSegment)
            Me.VehicleSummary.AddChild(source._VehicleSummary)
            Me.PedestrianSummary.AddChild(source._PedestrianSummary)
            Me.FlowsAndSignals.AddChild(source._FlowsAndSignals)
            Me.StopsAndDelays.AddChild(source._StopsAndDelays)
            Me.QueuesAndBlocking.AddChild(source._QueuesAndBlocking)
            Me.FuelConsumption.AddChild(source._FuelConsumption)
            Me.JourneyTimes.AddChild(source._JourneyTimes)
            Me.Flare.AddChild(source._Flare)
            Me.Advanced.AddChild(source._Advanced)
        End Sub

#End Region 'Clone

#Region "XML"

        ''' <summary>
        ''' Despite its name, this reads data from nodeIn into the existing fields. Any attribute or
        ''' child element that is missing leaves the current value as it is, so defaults set at
        ''' construction remain.
        ''' </summary>
        Public Sub WriteXml(nodeIn As Xml.XmlNode) Implements IModelObject.WriteXml
            Dim node As Xml.XmlNode

            ' "@TimeSegment" selects the attribute, while the section lookups below select child
            ' elements by name.
            node = nodeIn.SelectSingleNode("@TimeSegment")
            If node IsNot Nothing Then
                _AttTimeSegment.LoadFromXml(node)
            End If


            node = nodeIn.SelectSingleNode("VehicleSummary")
            If (node IsNot Nothing) Then
                Me._VehicleSummary.WriteXml(node)
            End If

            node = nodeIn.SelectSingleNode("PedestrianSummary")
            If (node IsNot Nothing) Then
                Me._PedestrianSummary.WriteXml(node)
            End If

            node = nodeIn.SelectSingleNode("FlowsAndSignals")
            If (node IsNot Nothing) Then
                Me._FlowsAndSignals.WriteXml(node)
            End If

            node = nodeIn.SelectSingleNode("StopsAndDelays")
            If (node IsNot Nothing) Then
                Me._StopsAndDelays.WriteXml(node)
            End If

            node = nodeIn.SelectSingleNode("QueuesAndBlocking")
            If (node IsNot Nothing) Then
                Me._QueuesAndBlocking.WriteXml(node)
            End If

            node = nodeIn.SelectSingleNode("FuelConsumption")
            If (node IsNot Nothing) Then
                Me._FuelConsumption.WriteXml(node)
            End If

            node = nodeIn.SelectSingleNode("JourneyTimes")
            If (node IsNot Nothing) Then
                Me._JourneyTimes.WriteXml(node)
            End If

            node = nodeIn.SelectSingleNode("Flare")
            If (node IsNot Nothing) Then
                Me._Flare.WriteXml(node)
            End If

            node = nodeIn.SelectSingleNode("Advanced")
            If (node IsNot Nothing) Then
                Me._Advanced.WriteXml(node)
            End If

        End Sub

        Public Sub WriteText(streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' If the schema is not permitted, nothing is written at all, including the sections,
            ' so the output has no Results element for this link.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Return

            ' For example, if ToXmlValue returns "2", these lines write <Results TimeSegment="2">
            ' followed by a line break.
            streamWriter.Write("<Results")
            streamWriter.Write(" TimeSegment=""")
            streamWriter.Write(_AttTimeSegment.ToXmlValue())
            streamWriter.Write("""")

            streamWriter.WriteLine(">")

            ' Sections are written in the same order WriteXml reads them, and each section decides
            ' what it writes inside Results.
            Me._VehicleSummary.WriteText(streamWriter)
            Me._PedestrianSummary.WriteText(streamWriter)
            Me._FlowsAndSignals.WriteText(streamWriter)
            Me._StopsAndDelays.WriteText(streamWriter)
            Me._QueuesAndBlocking.WriteText(streamWriter)
            Me._FuelConsumption.WriteText(streamWriter)
            Me._JourneyTimes.WriteText(streamWriter)
            Me._Flare.WriteText(streamWriter)
            Me._Advanced.WriteText(streamWriter)

            streamWriter.WriteLine("</Results>")
        End Sub

#End Region 'xml

        ''' <summary>
        ''' One handler serves all ten sources. The sender is the child that raised the event, not
        ''' this object, so listeners can tell which field or section changed.
        ''' </summary>
        Private Sub PassOnEvents(sender As IHierarchyNode, eventArgs As IDataChangeArgs) Handles _
            _AttTimeSegment.DataChangedEvent,
            _VehicleSummary.DataChangedEvent,
            _PedestrianSummary.DataChangedEvent,
            _FlowsAndSignals.DataChangedEvent,
            _StopsAndDelays.DataChangedEvent,
            _QueuesAndBlocking.DataChangedEvent,
            _FuelConsumption.DataChangedEvent,
            _JourneyTimes.DataChangedEvent,
            _Flare.DataChangedEvent,
            _Advanced.DataChangedEvent

            RaiseEvent DataChangedEvent(sender, eventArgs)

        End Sub
    End Class
End Namespace
