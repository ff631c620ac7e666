' Holds the results of one time segment for a feeder path segment as a tree node: a time-segment
' field plus nine result sections, each built by this node with itself as parent. Construction
' builds the sections either fresh, optionally with defaults, or from the matching sections of
' another node. Merge chains the cloning constructor with AddChild so that contents are copied
' section by section. WriteXml loads values from an XML element into the sections, WriteText emits
' them as a Results element, and change events from the field and every section reach listeners
' through one handler.
Imports System.Xml
Imports System.IO

Namespace TransytResults
    ''' <summary>
    ''' Results for one time segment under a FeederPathSegment parent. Each results section is a child object
    ''' whose DataChanged events are forwarded through this node.
    ''' </summary>
    Public Class ResultsNode
        Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.ITimeSegmentItem, TRANSYTDataModel.TRANSYTData.ILTSResults

        ''' <summary>
        ''' Set by both constructors and cleared only in Dispose(True).
        ''' </summary>
        Private m_Parent As FeederPathSegment
        ''' <summary>
        ''' Fixed at construction: taken from the parent schema's "Results" child, or shared with
        ''' the node being cloned; WriteText checks it before emitting anything.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement
        Private m_IsInCollection As Boolean
        ''' <summary>
        ''' The WithEvents fields tie each child's DataChangedEvent to OnChildDataChanged; assigning
        ''' a new object rewires the handler and setting a field to Nothing detaches it.
        ''' </summary>
        Private WithEvents _AttTimeSegment As DataTypes.ReportedIntField
        Private WithEvents _VehicleSummary As FeederPathSegmentVehicleSummary
        Private WithEvents _PedestrianSummary As FeederPathSegmentPedestrianSummary
        Private WithEvents _FlowsAndSignals As FeederPathSegmentFlowsAndSignals
        Private WithEvents _StopsAndDelays As FeederPathSegmentStopsAndDelays
        Private WithEvents _QueuesAndBlocking As FeederPathSegmentQueuesAndBlocking
        Private WithEvents _FuelConsumption As FuelMetrics
        Private WithEvents _JourneyTimes As JourneyTimesResults
        Private WithEvents _Flare As FeederPathSegmentFlareResults
        Private WithEvents _Advanced As FeederPathSegmentAdvancedResults
        ''' <summary>
        ''' Set by Dispose and never reset; keeps a second Dispose call from touching the already
        ''' cleared children.
        ''' </summary>
        Private m_IsDisposed As Boolean

        ''' <summary>
        ''' Raised only by OnChildDataChanged, passing on the original sender and arguments
        ''' unchanged.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As FeederPathSegment
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the FeederPathSegment parent through IHierarchyNode. It returns Nothing after Dispose.
        ''' </summary>
        Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
            Get
                Return m_Schema
            End Get
        End Property

        ''' <summary>
        ''' Both constructors start this False; only the setter changes it afterwards.
        ''' </summary>
        Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return m_IsInCollection
            End Get
            Set(value As Boolean)
                m_IsInCollection = value
            End Set
        End Property

        ''' <summary>
        ''' One field serves both ITimeSegmentItem and ILTSResults, so either interface sees the
        ''' same value.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AttTimesegment As DataTypes.ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment, TRANSYTDataModel.TRANSYTData.ILTSResults.AttTimesegment
            Get
                Return _AttTimeSegment
            End Get
        End Property

        ''' <summary>
        ''' The private ILTSResults properties return the same child objects as the public typed
        ''' properties, only under the interface types, so both routes reach one shared instance.
        ''' </summary>
        Private ReadOnly Property ILTSResults_VehicleSummary As TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary Implements TRANSYTDataModel.TRANSYTData.ILTSResults.VehicleSummary
            Get
                Return _VehicleSummary
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property VehicleSummary As FeederPathSegmentVehicleSummary
            Get
                Return _VehicleSummary
            End Get
        End Property

        Private ReadOnly Property ILTSResults_PedestrianSummary As TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary Implements TRANSYTDataModel.TRANSYTData.ILTSResults.PedestrianSummary
            Get
                Return _PedestrianSummary
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PedestrianSummary As FeederPathSegmentPedestrianSummary
            Get
                Return _PedestrianSummary
            End Get
        End Property

        Private ReadOnly Property ILTSResults_FlowsAndSignals As TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals Implements TRANSYTDataModel.TRANSYTData.ILTSResults.FlowsAndSignals
            Get
                Return _FlowsAndSignals
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FlowsAndSignals As FeederPathSegmentFlowsAndSignals
            Get
                Return _FlowsAndSignals
            End Get
        End Property

        Private ReadOnly Property ILTSResults_StopsAndDelays As TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays Implements TRANSYTDataModel.TRANSYTData.ILTSResults.StopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property StopsAndDelays As FeederPathSegmentStopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property

        Private ReadOnly Property ILTSResults_QueuesAndBlocking As TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking Implements TRANSYTDataModel.TRANSYTData.ILTSResults.QueuesAndBlocking
            Get
                Return _QueuesAndBlocking
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property QueuesAndBlocking As FeederPathSegmentQueuesAndBlocking
            Get
                Return _QueuesAndBlocking
            End Get
        End Property

        Private ReadOnly Property ILTSResults_FuelConsumption As TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption Implements TRANSYTDataModel.TRANSYTData.ILTSResults.FuelConsumption
            Get
                Return _FuelConsumption
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumption As FuelMetrics
            Get
                Return _FuelConsumption
            End Get
        End Property

        Private ReadOnly Property ILTSResults_JourneyTimes As TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes Implements TRANSYTDataModel.TRANSYTData.ILTSResults.JourneyTimes
            Get
                Return _JourneyTimes
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property JourneyTimes As JourneyTimesResults
            Get
                Return _JourneyTimes
            End Get
        End Property

        Private ReadOnly Property ILTSResults_Flare As TRANSYTDataModel.TRANSYTData.IResultsFlare Implements TRANSYTDataModel.TRANSYTData.ILTSResults.Flare
            Get
                Return _Flare
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Flare As FeederPathSegmentFlareResults
            Get
                Return _Flare
            End Get
        End Property

        Private ReadOnly Property ILTSResults_Advanced As TRANSYTDataModel.TRANSYTData.IResultsAdvanced Implements TRANSYTDataModel.TRANSYTData.ILTSResults.Advanced
            Get
                Return _Advanced
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Advanced As FeederPathSegmentAdvancedResults
            Get
                Return _Advanced
            End Get
        End Property

        ''' <summary>
        ''' Passes SetDefaults True, so the time-segment field is initialized and every section
        ''' receives True.
        ''' </summary>
        Public Sub New(parentIn As FeederPathSegment)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(parentIn As FeederPathSegment, SetDefaults As Boolean)
            m_IsInCollection = False
            ' Parent and schema are assigned before any section is built, so a section reading
            ' Me.Parent or Me.Schema while it is constructed finds them set.
            m_Parent = parentIn
            ' The schema is looked up through the parent, so a Nothing parentIn throws
            ' NullReferenceException here.
            m_Schema = m_Parent.Schema.Children("Results")
            ' The field is named "TimeSegment", matching the attribute WriteXml reads and
            ' WriteText writes.
            _AttTimeSegment = New DataTypes.ReportedIntField(CType(Me, Core.IModelObject), "TimeSegment")
            _VehicleSummary = New FeederPathSegmentVehicleSummary(Me, SetDefaults)
            _PedestrianSummary = New FeederPathSegmentPedestrianSummary(Me, SetDefaults)
            _FlowsAndSignals = New FeederPathSegmentFlowsAndSignals(Me, SetDefaults)
            _StopsAndDelays = New FeederPathSegmentStopsAndDelays(Me, SetDefaults)
            _QueuesAndBlocking = New FeederPathSegmentQueuesAndBlocking(Me, SetDefaults)
            _FuelConsumption = New FuelMetrics(Me, SetDefaults)
            _JourneyTimes = New JourneyTimesResults(Me, SetDefaults)
            _Flare = New FeederPathSegmentFlareResults(Me, SetDefaults)
            _Advanced = New FeederPathSegmentAdvancedResults(Me, SetDefaults)
            ' Only the time-segment field is initialized here; each section receives the flag
            ' through its own constructor.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
            End If
        End Sub

        ''' <summary>
        ''' Cloning constructor: reuses the source's schema instead of looking it up again, and
        ''' builds each section from the matching section of itemToClone.
        ''' </summary>
        Public Sub New(parentIn As FeederPathSegment, itemToClone As ResultsNode)
            m_IsInCollection = False
            m_Parent = parentIn
            m_Schema = itemToClone.Schema
            ' Only the schema of the source field is carried over here; its value is copied later
            ' by AddChild, as Merge does.
            _AttTimeSegment = New DataTypes.ReportedIntField(CType(Me, Core.IModelObject), itemToClone._AttTimeSegment.Schema)
            _VehicleSummary = New FeederPathSegmentVehicleSummary(Me, itemToClone._VehicleSummary)
            _PedestrianSummary = New FeederPathSegmentPedestrianSummary(Me, itemToClone._PedestrianSummary)
            _FlowsAndSignals = New FeederPathSegmentFlowsAndSignals(Me, itemToClone._FlowsAndSignals)
            _StopsAndDelays = New FeederPathSegmentStopsAndDelays(Me, itemToClone._StopsAndDelays)
            _QueuesAndBlocking = New FeederPathSegmentQueuesAndBlocking(Me, itemToClone._QueuesAndBlocking)
            _FuelConsumption = New FuelMetrics(Me, itemToClone._FuelConsumption)
            _JourneyTimes = New JourneyTimesResults(Me, itemToClone._JourneyTimes)
            _Flare = New FeederPathSegmentFlareResults(Me, itemToClone._Flare)
            _Advanced = New FeederPathSegmentAdvancedResults(Me, itemToClone._Advanced)
        End Sub

        ''' <summary>
        ''' True after any Dispose call, including one with disposing False, whether or not the
        ''' children were released.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The disposed flag is set even when disposing is False, so a later Dispose(True) skips
        ''' the children entirely.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not m_IsDisposed Then
                If disposing Then
                    ' Each section is disposed before its field is cleared, and clearing a
                    ' WithEvents field also unhooks OnChildDataChanged. Afterwards the section
                    ' properties return Nothing, and WriteText, WriteXml or AddChild would throw
                    ' NullReferenceException.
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
                    m_Parent = Nothing
                End If
            End If
            m_IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the runtime not to finalize this object, since the children were already
            ' released above.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Builds a clone under the new parent, then runs AddChild against this node to bring the
        ''' contents across. newParent must be a FeederPathSegment, or DirectCast throws InvalidCastException.
        ''' </summary>
        Public Function Merge(newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim parentLink As FeederPathSegment = DirectCast(newParent, FeederPathSegment)
            Dim newItem As ResultsNode = New ResultsNode(parentLink, Me)
            ' The clone is built first so its sections exist under parentLink; AddChild then pulls
            ' values from this node into them, including the time segment the cloning constructor
            ' did not copy.
            newItem.AddChild(Me)
            Return newItem
        End Function

        Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' source must be a ResultsNode or DirectCast throws InvalidCastException; each section
            ' then merges from the same-named section of source, in the order WriteText writes
            ' them.
            Dim sourceItem As ResultsNode = DirectCast(source, ResultsNode)
            ' The time segment is a plain field, so it is copied outright rather than merged like
            ' the sections.
            _AttTimeSegment.CopyFrom(sourceItem._AttTimeSegment)
            _VehicleSummary.AddChild(sourceItem._VehicleSummary)
            _PedestrianSummary.AddChild(sourceItem._PedestrianSummary)
            _FlowsAndSignals.AddChild(sourceItem._FlowsAndSignals)
            _StopsAndDelays.AddChild(sourceItem._StopsAndDelays)
            _QueuesAndBlocking.AddChild(sourceItem._QueuesAndBlocking)
            _FuelConsumption.AddChild(sourceItem._FuelConsumption)
            _JourneyTimes.AddChild(sourceItem._JourneyTimes)
            _Flare.AddChild(sourceItem._Flare)
            _Advanced.AddChild(sourceItem._Advanced)
        End Sub

        Public Sub WriteXml(node As XmlNode) Implements Core.IModelObject.WriteXml
            ' Loads values from node into this object: the time segment from its TimeSegment
            ' attribute, hence the "@" path, and each section from a child element of the same
            ' name.
            Dim timeSegmentNode As XmlNode = node.SelectSingleNode("@TimeSegment")
            ' A missing attribute or element is skipped, leaving that part with the value it
            ' already held, so partial XML is accepted.
            If timeSegmentNode IsNot Nothing Then
                _AttTimeSegment.LoadFromXml(timeSegmentNode)
            End If
            ' SelectSingleNode returns only the first matching element, so any later element with
            ' the same name is ignored.
            Dim vehicleSummaryNode As XmlNode = node.SelectSingleNode("VehicleSummary")
            If vehicleSummaryNode IsNot Nothing Then
                _VehicleSummary.WriteXml(vehicleSummaryNode)
            End If
            Dim pedestrianSummaryNode As XmlNode = node.SelectSingleNode("PedestrianSummary")
            If pedestrianSummaryNode IsNot Nothing Then
                _PedestrianSummary.WriteXml(pedestrianSummaryNode)
            End If
            Dim flowsAndSignalsNode As XmlNode = node.SelectSingleNode("FlowsAndSignals")
            If flowsAndSignalsNode IsNot Nothing Then
                _FlowsAndSignals.WriteXml(flowsAndSignalsNode)
            End If
            Dim stopsAndDelaysNode As XmlNode = node.SelectSingleNode("StopsAndDelays")
            If stopsAndDelaysNode IsNot Nothing Then
                _StopsAndDelays.WriteXml(stopsAndDelaysNode)
            End If
            Dim queuesAndBlockingNode As XmlNode = node.SelectSingleNode("QueuesAndBlocking")
            If queuesAndBlockingNode IsNot Nothing Then
                _QueuesAndBlocking.WriteXml(queuesAndBlockingNode)
            End If
            Dim fuelConsumptionNode As XmlNode = node.SelectSingleNode("FuelConsumption")
            If fuelConsumptionNode IsNot Nothing Then
                _FuelConsumption.WriteXml(fuelConsumptionNode)
            End If
            Dim journeyTimesNode As XmlNode = node.SelectSingleNode("JourneyTimes")
            If journeyTimesNode IsNot Nothing Then
                _JourneyTimes.WriteXml(journeyTimesNode)
            End If
            Dim flareNode As XmlNode = node.SelectSingleNode("Flare")
            If flareNode IsNot Nothing Then
                _Flare.WriteXml(flareNode)
            End If
            Dim advancedNode As XmlNode = node.SelectSingleNode("Advanced")
            If advancedNode IsNot Nothing Then
                _Advanced.WriteXml(advancedNode)
            End If
        End Sub

        Public Sub WriteText(writer As StreamWriter) Implements Core.IModelObject.WriteText
            ' When the schema is not permitted nothing is written, not even an empty Results
            ' element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
                ' Example: if the field renders as 3, the output is the line <Results
                ' TimeSegment="3">, then the nine sections in this fixed order, then a closing
                ' </Results> line.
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

        ''' <summary>
        ''' One handler serves all ten event sources; the child's own sender is forwarded, so
        ''' listeners see which section changed rather than this node.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _VehicleSummary.DataChangedEvent, _PedestrianSummary.DataChangedEvent, _FlowsAndSignals.DataChangedEvent, _StopsAndDelays.DataChangedEvent, _QueuesAndBlocking.DataChangedEvent, _FuelConsumption.DataChangedEvent, _JourneyTimes.DataChangedEvent, _Flare.DataChangedEvent, _Advanced.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
    End Class
End Namespace
