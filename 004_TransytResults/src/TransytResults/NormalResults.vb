' Holds one set of normal results under a traffic stream: a reported time segment number plus nine
' result sections (vehicle and pedestrian summaries, flows and signals, stops and delays, queues
' and blocking, fuel, journey times, flare and advanced). Every operation fans out from here to
' the same nine children in a fixed order. The constructors build the children, Merge clones the
' object and then copies values across with AddChild, WriteXml loads values from an XML node,
' WriteText writes the object out as XML text, and Dispose releases the children. Change events
' from the time segment field and each section are re-raised by this object, so listeners higher
' in the hierarchy see them.
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities


Namespace TransytResults

    ''' <summary>
    ''' Each section is exposed twice: once as its concrete type through a public property, and once
    ''' as a results interface through a private ILTSResults implementation.
    ''' </summary>
    Public Class NormalResults
        Implements IDisposable
        Implements IModelObject
        Implements IMembershipItem
        Implements ITimeSegmentItem
        Implements ILTSResults
#Region "Declarations"

        ''' <summary>
        ''' Owning stream. Dispose clears it, so a disposed object no longer refers back up the
        ''' hierarchy.
        ''' </summary>
        Private _Parent As TrafficStream
        ''' <summary>
        ''' Set once in a constructor. It is either looked up from the parent's schema or taken from
        ''' the item being cloned.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement
#End Region

#Region "Parent"
        Public ReadOnly Property Parent As TrafficStream
            Get
                Return _Parent
            End Get
        End Property
        ''' <summary>
        ''' Returns the same owner as Parent, typed as IModelObject for hierarchy-level callers.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property
#End Region

#Region "Scripting"
        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property
        ''' <summary>
        ''' Starts False and is never changed inside this class; only code reaching it through
        ''' IMembershipItem changes it.
        ''' </summary>
        Public Property IsInCollection As Boolean = False Implements IMembershipItem.IsInCollection
#End Region

#Region "Constructors"

        ''' <summary>
        ''' Shortcut that always initialises defaults.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStream)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' SetDefaults decides here only whether the time segment field gets an initial value. Each
        ''' child receives the same flag and applies it itself.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStream, SetDefaults As Boolean)
            MyBase.New()
            _Parent = parentIn
            ' _Parent must be assigned before this line because the schema is found by name in the
            ' parent's schema. The parent schema must therefore contain a NormalResults child.
            _Schema = Parent.Schema.Children("NormalResults")


            'fix up missing link with TimeSegmentDefinition
            _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")


            'Conditional Children
            _VehicleSummary = New NormalVehicleSummary(Me, SetDefaults)
            _PedestrianSummary = New NormalPedestrianSummary(Me, SetDefaults)
            _FlowsAndSignals = New NormalFlowsAndSignals(Me, SetDefaults)
            _StopsAndDelays = New NormalStopsAndDelays(Me, SetDefaults)
            _QueuesAndBlocking = New NormalQueuesAndBlocking(Me, SetDefaults)
            _FuelConsumption = New FuelResults(Me, SetDefaults)
            _JourneyTimes = New NormalJourneyTimesResults(Me, SetDefaults)
            _Flare = New NormalFlareResults(Me, SetDefaults)
            _Advanced = New NormalAdvancedResults(Me, SetDefaults)



            ' When this is False, the time segment field is left exactly as its constructor made
            ' it.
            If SetDefaults Then
                ''Set Defaults
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
            End If
        End Sub
        ''' <summary>
        ''' Builds a structural copy under a new parent. The time segment field is created from the
        ''' source field's schema alone, and each section is built by its own clone constructor.
        ''' Merge follows this with AddChild, which copies the time segment value across.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStream, itemToClone As NormalResults)
            MyBase.New()
            _Parent = parentIn
            _Schema = itemToClone.Schema


            'fix up missing link with TimeSegmentDefinition
            _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)


            _VehicleSummary = New NormalVehicleSummary(Me, itemToClone._VehicleSummary)
            _PedestrianSummary = New NormalPedestrianSummary(Me, itemToClone._PedestrianSummary)
            _FlowsAndSignals = New NormalFlowsAndSignals(Me, itemToClone._FlowsAndSignals)
            _StopsAndDelays = New NormalStopsAndDelays(Me, itemToClone._StopsAndDelays)
            _QueuesAndBlocking = New NormalQueuesAndBlocking(Me, itemToClone._QueuesAndBlocking)
            _FuelConsumption = New FuelResults(Me, itemToClone._FuelConsumption)
            _JourneyTimes = New NormalJourneyTimesResults(Me, itemToClone._JourneyTimes)
            _Flare = New NormalFlareResults(Me, itemToClone._Flare)
            _Advanced = New NormalAdvancedResults(Me, itemToClone._Advanced)

        End Sub

#End Region

#Region "Dispose logic"
        'IDisposable
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Once the object is disposed, repeated calls skip the whole release block.
            If Not Me._IsDisposed Then
                ' With disposing False, only the flag below is set; the field and the sections are
                ' left alone.
                If disposing Then
                    'in case Dispose() is called multiple times in error
                    'We disconnect everything
                    _AttTimeSegment.Dispose()
                    ' Because these are WithEvents fields, setting them to Nothing also detaches
                    ' children_DataChanged from their events.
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

                    ' Clearing the parent last leaves the object detached from the hierarchy in
                    ' both directions.
                    _Parent = Nothing
                End If
            End If
            ' This is set outside both checks, so any call, with either argument, marks the object
            ' as disposed.
            Me._IsDisposed = True
        End Sub
        Private _IsDisposed As Boolean = False
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me._IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The public entry point always runs the full release path.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Me.Dispose(True)
            ' Tells the garbage collector that finalization is not needed for this object.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "IStreamable"

        ''' <summary>
        ''' The cast throws InvalidCastException if parentIn is not a TrafficStream. The clone
        ''' constructor supplies the structure under the new parent, and AddChild(Me) then pours
        ''' this object's values into it.
        ''' </summary>
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentStream = CType(parentIn, TrafficStream)
            Dim newItem As New NormalResults(parentStream, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Copies values from another NormalResults into this one: the time segment through
        ''' CopyFrom, and each section through its own AddChild. The cast fails for any other type.
        ''' Every section of the other object is read, so it must not have been disposed.
        ''' </summary>
        Public Sub AddChild(other As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim otherObject = CType(other, NormalResults)
            'fix up missing link with TimeSegmentDefinition
            _AttTimeSegment.CopyFrom(otherObject._AttTimeSegment)


            _VehicleSummary.AddChild(otherObject._VehicleSummary)
            _PedestrianSummary.AddChild(otherObject._PedestrianSummary)
            _FlowsAndSignals.AddChild(otherObject._FlowsAndSignals)
            _StopsAndDelays.AddChild(otherObject._StopsAndDelays)
            _QueuesAndBlocking.AddChild(otherObject._QueuesAndBlocking)
            _FuelConsumption.AddChild(otherObject._FuelConsumption)
            _JourneyTimes.AddChild(otherObject._JourneyTimes)
            _Flare.AddChild(otherObject._Flare)
            _Advanced.AddChild(otherObject._Advanced)

        End Sub

        ''' <summary>
        ''' Reads values from the given node into this object rather than writing to the node. Only
        ''' parts that are present are loaded; missing parts keep their current values. For example,
        ''' a node holding a TimeSegment attribute and only a Flare element updates the time segment
        ''' and the flare results, and leaves the other eight sections untouched.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            Dim subNode As XmlNode
            'fix up missing link with TimeSegmentDefinition
            subNode = node.SelectSingleNode("@TimeSegment")
            If Not subNode Is Nothing Then _AttTimeSegment.LoadFromXml(subNode)


            'Conditional Children
            subNode = node.SelectSingleNode("VehicleSummary")
            If Not subNode Is Nothing Then _VehicleSummary.WriteXml(subNode)

            subNode = node.SelectSingleNode("PedestrianSummary")
            If Not subNode Is Nothing Then _PedestrianSummary.WriteXml(subNode)

            subNode = node.SelectSingleNode("FlowsAndSignals")
            If Not subNode Is Nothing Then _FlowsAndSignals.WriteXml(subNode)

            subNode = node.SelectSingleNode("StopsAndDelays")
            If Not subNode Is Nothing Then _StopsAndDelays.WriteXml(subNode)

            subNode = node.SelectSingleNode("QueuesAndBlocking")
            If Not subNode Is Nothing Then _QueuesAndBlocking.WriteXml(subNode)

            subNode = node.SelectSingleNode("FuelConsumption")
            If Not subNode Is Nothing Then _FuelConsumption.WriteXml(subNode)

            subNode = node.SelectSingleNode("JourneyTimes")
            If Not subNode Is Nothing Then _JourneyTimes.WriteXml(subNode)

            subNode = node.SelectSingleNode("Flare")
            If Not subNode Is Nothing Then _Flare.WriteXml(subNode)

            subNode = node.SelectSingleNode("Advanced")
            If Not subNode Is Nothing Then _Advanced.WriteXml(subNode)


            ''END OF CHILDREN
        End Sub
        ''' <summary>
        ''' Writes nothing at all, not even the tags, when the checker rejects this object's schema.
        ''' Otherwise it writes an opening NormalResults tag with its TimeSegment attribute, then
        ''' each section's own text, then the closing tag. For example, if ToXmlValue returns 2, the
        ''' first line written is the opening tag carrying TimeSegment="2".
        ''' </summary>
        Public Sub WriteText(streamWriter As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.Write("<NormalResults")
                ' The value is inserted as ToXmlValue returns it, wrapped in double quotes.
                streamWriter.Write(" TimeSegment=""" & _AttTimeSegment.ToXmlValue() & """")
                'fix up missing link with TimeSegmentDefinition

                streamWriter.WriteLine(">")

                ' The order of these calls fixes the order of the section elements in the output.
                ' Each section decides for itself whether it writes anything.
                _VehicleSummary.WriteText(streamWriter)
                _PedestrianSummary.WriteText(streamWriter)
                _FlowsAndSignals.WriteText(streamWriter)
                _StopsAndDelays.WriteText(streamWriter)
                _QueuesAndBlocking.WriteText(streamWriter)
                _FuelConsumption.WriteText(streamWriter)
                _JourneyTimes.WriteText(streamWriter)
                _Flare.WriteText(streamWriter)
                _Advanced.WriteText(streamWriter)
                ''END OF CHILDREN
                streamWriter.WriteLine("</NormalResults>")
            End If
        End Sub

#End Region

#Region "Events"
        ''' <summary>
        ''' Raised only from children_DataChanged, to relay changes made in the field or the
        ''' sections.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region "Children"
        ''' <summary>
        ''' Declared WithEvents so that the Handles clause on children_DataChanged can subscribe to
        ''' its change event.
        ''' </summary>
        Private WithEvents _AttTimeSegment As ReportedIntField
        ''' <summary>
        ''' The public property and both interface views return the same field instance.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property AttTimesegment As ReportedIntField Implements ITimeSegmentItem.AttTimesegment, ILTSResults.AttTimesegment
            Get
                Return _AttTimeSegment
            End Get
        End Property

        Private WithEvents _VehicleSummary As NormalVehicleSummary
        ''' <summary>
        ''' Interface view for ILTSResults callers. It returns the same instance as the public
        ''' VehicleSummary property.
        ''' </summary>
        Private ReadOnly Property ILTSResults_VehicleSummary As IResultsVehicleSummary Implements ILTSResults.VehicleSummary
            Get
                Return _VehicleSummary
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property VehicleSummary As NormalVehicleSummary
            Get
                Return _VehicleSummary
            End Get
        End Property
        ''' <summary>
        ''' As with the vehicle summary, the private property gives the interface view of the same
        ''' child object.
        ''' </summary>
        Private WithEvents _PedestrianSummary As NormalPedestrianSummary
        Private ReadOnly Property ILTSResults_PedestrianSummary As IResultsPedestrianSummary Implements ILTSResults.PedestrianSummary
            Get
                Return _PedestrianSummary
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property PedestrianSummary As NormalPedestrianSummary
            Get
                Return _PedestrianSummary
            End Get
        End Property
        Private WithEvents _FlowsAndSignals As NormalFlowsAndSignals
        Private ReadOnly Property ILTSResults_FlowsAndSignals As IResultsFlowsAndSignals Implements ILTSResults.FlowsAndSignals
            Get
                Return _FlowsAndSignals
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property FlowsAndSignals As NormalFlowsAndSignals
            Get
                Return _FlowsAndSignals
            End Get
        End Property
        Private WithEvents _StopsAndDelays As NormalStopsAndDelays
        Private ReadOnly Property ILTSResults_StopsAndDelays As IResultsStopsAndDelays Implements ILTSResults.StopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property StopsAndDelays As NormalStopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property
        Private WithEvents _QueuesAndBlocking As NormalQueuesAndBlocking
        Private ReadOnly Property ILTSResults_QueuesAndBlocking As IResultsQueuesAndBlocking Implements ILTSResults.QueuesAndBlocking
            Get
                Return _QueuesAndBlocking
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property QueuesAndBlocking As NormalQueuesAndBlocking
            Get
                Return _QueuesAndBlocking
            End Get
        End Property
        ''' <summary>
        ''' Fuel results use the FuelResults type rather than a Normal-prefixed class, but they are
        ''' wired in the same way as the other sections.
        ''' </summary>
        Private WithEvents _FuelConsumption As FuelResults
        Private ReadOnly Property ILTSResults_FuelConsumption As IResultsFuelConsumption Implements ILTSResults.FuelConsumption
            Get
                Return _FuelConsumption
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property FuelConsumption As FuelResults
            Get
                Return _FuelConsumption
            End Get
        End Property
        Private WithEvents _JourneyTimes As NormalJourneyTimesResults
        Private ReadOnly Property ILTSResults_JourneyTimes As IResultsJourneyTimes Implements ILTSResults.JourneyTimes
            Get
                Return _JourneyTimes
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property JourneyTimes As NormalJourneyTimesResults
            Get
                Return _JourneyTimes
            End Get
        End Property
        Private WithEvents _Flare As NormalFlareResults
        Private ReadOnly Property ILTSResults_Flare As IResultsFlare Implements ILTSResults.Flare
            Get
                Return _Flare
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property Flare As NormalFlareResults
            Get
                Return _Flare
            End Get
        End Property
        Private WithEvents _Advanced As NormalAdvancedResults
        Private ReadOnly Property ILTSResults_Advanced As IResultsAdvanced Implements ILTSResults.Advanced
            Get
                Return _Advanced
            End Get
        End Property
        <CollectionItem(True, False)> Public ReadOnly Property Advanced As NormalAdvancedResults
            Get
                Return _Advanced
            End Get
        End Property

        ''' <summary>
        ''' One handler serves the time segment field and all nine sections. It subscribes through
        ''' the WithEvents fields, so it stops receiving events once Dispose sets them to Nothing.
        ''' </summary>
        Private Sub children_DataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _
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


            ' The original sender and arguments are passed on unchanged, so a listener higher up
            ' can tell which child changed.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

#End Region


    End Class

End Namespace
