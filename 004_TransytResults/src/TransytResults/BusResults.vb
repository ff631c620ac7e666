' Holds the bus results for one traffic stream: a time-segment value plus nine result sections
' (vehicle and pedestrian summaries, flows and signals, stops and delays, queues and blocking,
' fuel, journey times, flare, advanced). Each section is created with this object as its parent,
' and the class hands load, copy, text-output and dispose calls to each of them in a fixed order.
' Data-change events from the time segment and every section are re-raised from here, so a
' listener on this object hears about changes anywhere below it. Merge builds a copy under a new
' parent by calling the cloning constructor and then AddChild.
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities

Namespace TransytResults
    Public Class BusResults
        Implements IDisposable
        Implements IModelObject
        Implements IMembershipItem
        Implements ITimeSegmentItem
        Implements TRANSYTDataModel.TRANSYTData.ILTSResults

        ''' <summary>
        ''' Raised only by ChildDataChanged, which passes on the child's sender and arguments
        ''' unchanged.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.TrafficStream
            Get
                Return Me._Parent
            End Get
        End Property

        ''' <summary>
        ''' Gives the same parent as Parent, typed as IModelObject for the hierarchy interface.
        ''' </summary>
        Private ReadOnly Property IHierarchyNodeParent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return Me._Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return Me._Schema
            End Get
        End Property

        ''' <summary>
        ''' Starts False.
        ''' </summary>
        Public Property IsInCollection As Boolean = False Implements Core.IMembershipItem.IsInCollection

        ''' <summary>
        ''' Same as calling the two-argument constructor with SetDefaults True.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStream)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Needs a non-null parent whose schema has a "BusResults" child, because the schema lookup
        ''' reads through the parent before any section exists. SetDefaults is passed to every
        ''' section, but this constructor itself gives a default only to the time segment.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStream, ByVal SetDefaults As Boolean)
            MyBase.New
            Me._Parent = parentIn
            ' Every section below is built with Me as its owner, so the schema must be set first.
            Me._Schema = Me._Parent.Schema.Children.Item("BusResults")
            Me._AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
            Me._VehicleSummary = New BusVehicleSummary(Me, SetDefaults)
            Me._PedestrianSummary = New BusPedestrianSummary(Me, SetDefaults)
            Me._FlowsAndSignals = New BusFlowsAndSignals(Me, SetDefaults)
            Me._StopsAndDelays = New StopsAndDelaysResults(Me, SetDefaults)
            Me._QueuesAndBlocking = New QueuesAndBlockingResults(Me, SetDefaults)
            Me._FuelConsumption = New FuelEconomyResults(Me, SetDefaults)
            Me._JourneyTimes = New JourneyTimesResult(Me, SetDefaults)
            Me._Flare = New FlareResult(Me, SetDefaults)
            Me._Advanced = New BusAdvancedResults(Me, SetDefaults)
            ' If SetDefaults is False, the time segment is left with whatever value a fresh field
            ' has until something loads or copies into it.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttTimeSegment)
            End If
        End Sub

        ''' <summary>
        ''' Builds a new object under parentIn with the same structure as itemToClone. The time
        ''' segment gets a fresh field with the same schema, and its value is not copied here. Merge
        ''' fills the values afterwards through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As TrafficStream, ByVal itemToClone As BusResults)
            MyBase.New
            Me._Parent = parentIn
            ' Reuses the source's schema instead of looking it up again under the new parent.
            Me._Schema = itemToClone.Schema
            Me._AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
            Me._VehicleSummary = New BusVehicleSummary(Me, itemToClone._VehicleSummary)
            Me._PedestrianSummary = New BusPedestrianSummary(Me, itemToClone._PedestrianSummary)
            Me._FlowsAndSignals = New BusFlowsAndSignals(Me, itemToClone._FlowsAndSignals)
            Me._StopsAndDelays = New StopsAndDelaysResults(Me, itemToClone._StopsAndDelays)
            Me._QueuesAndBlocking = New QueuesAndBlockingResults(Me, itemToClone._QueuesAndBlocking)
            Me._FuelConsumption = New FuelEconomyResults(Me, itemToClone._FuelConsumption)
            Me._JourneyTimes = New JourneyTimesResult(Me, itemToClone._JourneyTimes)
            Me._Flare = New FlareResult(Me, itemToClone._Flare)
            Me._Advanced = New BusAdvancedResults(Me, itemToClone._Advanced)
        End Sub

#Region "IDisposable Support"
        ''' <summary>
        ''' Set by the first Dispose call, which makes later calls do nothing.
        ''' </summary>
        Private _IsDisposed As Boolean ' To detect redundant calls

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me._IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Each field is disposed and then set to Nothing, so after disposal the public section
        ''' properties return Nothing and Parent is cleared. With disposing False nothing is
        ''' released, but the object is still marked disposed.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me._IsDisposed AndAlso disposing Then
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
                Me._Parent = Nothing
            End If
            ' Set outside the If, so even a call with disposing False stops any later cleanup.
            Me._IsDisposed = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Me.Dispose(True)
            ' Dispose(True) has already released everything, so the finalizer is not needed.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' parentIn must be a TrafficStream, or DirectCast throws InvalidCastException. The result
        ''' is a new object; this one is left unchanged.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' The cloning constructor copies only the structure. The next line copies the values.
            Dim clone2 = New BusResults(DirectCast(parentIn, TrafficStream), Me)
            clone2.AddChild(Me)
            Return clone2
        End Function

        ''' <summary>
        ''' Copies values from another BusResults into this one. The time segment is copied
        ''' directly, and each section runs its own AddChild on its partner. Any other type makes
        ''' DirectCast throw InvalidCastException.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim clone2 = DirectCast(itemToCloneFrom, BusResults)
            Me._AttTimeSegment.CopyFrom(clone2._AttTimeSegment)
            Me._VehicleSummary.AddChild(clone2._VehicleSummary)
            Me._PedestrianSummary.AddChild(clone2._PedestrianSummary)
            Me._FlowsAndSignals.AddChild(clone2._FlowsAndSignals)
            Me._StopsAndDelays.AddChild(clone2._StopsAndDelays)
            Me._QueuesAndBlocking.AddChild(clone2._QueuesAndBlocking)
            Me._FuelConsumption.AddChild(clone2._FuelConsumption)
            Me._JourneyTimes.AddChild(clone2._JourneyTimes)
            Me._Flare.AddChild(clone2._Flare)
            Me._Advanced.AddChild(clone2._Advanced)
        End Sub

        ''' <summary>
        ''' Loads values from itemNode into this object. The time segment comes from the TimeSegment
        ''' attribute and each section from a child element with the same name. A missing attribute
        ''' or element is skipped, so that part keeps its current value.
        ''' </summary>
        Public Sub WriteXml(ByVal itemNode As XmlNode) Implements IModelObject.WriteXml
            Dim attNode As XmlNode
            ' "@" selects the attribute rather than a child element.
            attNode = itemNode.SelectSingleNode("@TimeSegment")
            If attNode Is Nothing Then
            Else
                Me._AttTimeSegment.LoadFromXml(attNode)
            End If
            Dim childNode As XmlNode
            childNode = itemNode.SelectSingleNode("VehicleSummary")
            If childNode Is Nothing Then
            Else
                Me._VehicleSummary.WriteXml(childNode)
            End If
            childNode = itemNode.SelectSingleNode("PedestrianSummary")
            If childNode Is Nothing Then
            Else
                Me._PedestrianSummary.WriteXml(childNode)
            End If
            childNode = itemNode.SelectSingleNode("FlowsAndSignals")
            If childNode Is Nothing Then
            Else
                Me._FlowsAndSignals.WriteXml(childNode)
            End If
            childNode = itemNode.SelectSingleNode("StopsAndDelays")
            If childNode Is Nothing Then
            Else
                Me._StopsAndDelays.WriteXml(childNode)
            End If
            childNode = itemNode.SelectSingleNode("QueuesAndBlocking")
            If childNode Is Nothing Then
            Else
                Me._QueuesAndBlocking.WriteXml(childNode)
            End If
            childNode = itemNode.SelectSingleNode("FuelConsumption")
            If childNode Is Nothing Then
            Else
                Me._FuelConsumption.WriteXml(childNode)
            End If
            childNode = itemNode.SelectSingleNode("JourneyTimes")
            If childNode Is Nothing Then
            Else
                Me._JourneyTimes.WriteXml(childNode)
            End If
            childNode = itemNode.SelectSingleNode("Flare")
            If childNode Is Nothing Then
            Else
                Me._Flare.WriteXml(childNode)
            End If
            childNode = itemNode.SelectSingleNode("Advanced")
            If childNode Is Nothing Then
            Else
                Me._Advanced.WriteXml(childNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes this object as an XML element: the opening tag with the time segment, then each
        ''' section's own text in the same order as in WriteXml, then the closing tag. For example,
        ''' a time segment of 3 gives the opening line &lt;BusResults TimeSegment="3"&gt;, assuming
        ''' ToXmlValue renders the integer as its plain digits.
        ''' </summary>
        Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
            ' If the schema is not permitted for this object, nothing is written, not even the
            ' sections.
            If Not (PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema)) Then
                Return
            End If

            writer.Write("<BusResults")
            ' Chr(34) and the """" literal on the next lines are both one double-quote character,
            ' so they wrap the value.
            writer.Write(" TimeSegment=" & Chr(34))
            writer.Write(Me._AttTimeSegment.ToXmlValue())
            writer.Write("""")
            ' WriteLine puts each section's output on a new line after the opening tag.
            writer.WriteLine(">")
            Me._VehicleSummary.WriteText(writer)
            Me._PedestrianSummary.WriteText(writer)
            Me._FlowsAndSignals.WriteText(writer)
            Me._StopsAndDelays.WriteText(writer)
            Me._QueuesAndBlocking.WriteText(writer)
            Me._FuelConsumption.WriteText(writer)
            Me._JourneyTimes.WriteText(writer)
            Me._Flare.WriteText(writer)
            Me._Advanced.WriteText(writer)
            writer.WriteLine("</BusResults>")
        End Sub

        ''' <summary>
        ''' Not ReadOnly, because Dispose clears it.
        ''' </summary>
        Private _Parent As TrafficStream
        ''' <summary>
        ''' Fixed at construction. The cloning constructor shares the source's schema.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' Handles events from the time segment and all nine sections. It re-raises them with the
        ''' original sender, so listeners can tell which child changed.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal itemSetting As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _VehicleSummary.DataChangedEvent, _PedestrianSummary.DataChangedEvent, _FlowsAndSignals.DataChangedEvent, _StopsAndDelays.DataChangedEvent, _QueuesAndBlocking.DataChangedEvent, _FuelConsumption.DataChangedEvent, _JourneyTimes.DataChangedEvent, _Flare.DataChangedEvent, _Advanced.DataChangedEvent
            RaiseEvent DataChangedEvent(itemSetting, e)
        End Sub

        ''' <summary>
        ''' WithEvents lets ChildDataChanged's Handles clause attach to this field.
        ''' </summary>
        Private WithEvents _AttTimeSegment As ReportedIntField
        ''' <summary>
        ''' One property serves both ITimeSegmentItem and ILTSResults, so both interfaces read the
        ''' same field.
        ''' </summary>
        <CollectionItem(True, False)> Public ReadOnly Property AttTimesegment As ReportedIntField Implements ITimeSegmentItem.AttTimesegment, TRANSYTDataModel.TRANSYTData.ILTSResults.AttTimesegment
            Get
                Return Me._AttTimeSegment
            End Get
        End Property

        Private WithEvents _VehicleSummary As BusVehicleSummary
        ''' <summary>
        ''' Each section has two properties: a private one typed as the ILTSResults interface, and a
        ''' public one typed as the concrete class. Both return the same instance. The same pattern
        ''' repeats for the sections below.
        ''' </summary>
        Private ReadOnly Property ILTSResultsVehicleSummary() As TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary Implements TRANSYTDataModel.TRANSYTData.ILTSResults.VehicleSummary
            Get
                Return Me._VehicleSummary
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing after Dispose.
        ''' </summary>
        <CollectionItem(True, False)> Public ReadOnly Property VehicleSummary As BusVehicleSummary
            Get
                Return Me._VehicleSummary
            End Get
        End Property

        ''' <summary>
        ''' Raises events handled by ChildDataChanged.
        ''' </summary>
        Private WithEvents _PedestrianSummary As BusPedestrianSummary
        Private ReadOnly Property ILTSResultsPedestrianSummary() As TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary Implements TRANSYTDataModel.TRANSYTData.ILTSResults.PedestrianSummary
            Get
                Return Me._PedestrianSummary
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property PedestrianSummary As BusPedestrianSummary
            Get
                Return Me._PedestrianSummary
            End Get
        End Property

        ''' <summary>
        ''' Raises events handled by ChildDataChanged.
        ''' </summary>
        Private WithEvents _FlowsAndSignals As BusFlowsAndSignals
        Private ReadOnly Property ILTSResultsFlowsAndSignals() As TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals Implements TRANSYTDataModel.TRANSYTData.ILTSResults.FlowsAndSignals
            Get
                Return Me._FlowsAndSignals
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property FlowsAndSignals As BusFlowsAndSignals
            Get
                Return Me._FlowsAndSignals
            End Get
        End Property

        ''' <summary>
        ''' Raises events handled by ChildDataChanged.
        ''' </summary>
        Private WithEvents _StopsAndDelays As StopsAndDelaysResults
        Private ReadOnly Property ILTSResultsStopsAndDelays() As TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays Implements TRANSYTDataModel.TRANSYTData.ILTSResults.StopsAndDelays
            Get
                Return Me._StopsAndDelays
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property StopsAndDelays As StopsAndDelaysResults
            Get
                Return Me._StopsAndDelays
            End Get
        End Property

        ''' <summary>
        ''' Raises events handled by ChildDataChanged.
        ''' </summary>
        Private WithEvents _QueuesAndBlocking As QueuesAndBlockingResults
        Private ReadOnly Property ILTSResultsQueuesAndBlocking() As TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking Implements TRANSYTDataModel.TRANSYTData.ILTSResults.QueuesAndBlocking
            Get
                Return Me._QueuesAndBlocking
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property QueuesAndBlocking As QueuesAndBlockingResults
            Get
                Return Me._QueuesAndBlocking
            End Get
        End Property

        ''' <summary>
        ''' Typed as FuelEconomyResults, but exposed through the FuelConsumption interface member
        ''' and read from the FuelConsumption XML element.
        ''' </summary>
        Private WithEvents _FuelConsumption As FuelEconomyResults
        Private ReadOnly Property ILTSResultsFuelConsumption() As TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption Implements TRANSYTDataModel.TRANSYTData.ILTSResults.FuelConsumption
            Get
                Return Me._FuelConsumption
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property FuelConsumption As FuelEconomyResults
            Get
                Return Me._FuelConsumption
            End Get
        End Property

        ''' <summary>
        ''' Raises events handled by ChildDataChanged.
        ''' </summary>
        Private WithEvents _JourneyTimes As JourneyTimesResult
        Private ReadOnly Property ILTSResultsJourneyTimes() As TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes Implements TRANSYTDataModel.TRANSYTData.ILTSResults.JourneyTimes
            Get
                Return Me._JourneyTimes
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property JourneyTimes As JourneyTimesResult
            Get
                Return Me._JourneyTimes
            End Get
        End Property

        ''' <summary>
        ''' Raises events handled by ChildDataChanged.
        ''' </summary>
        Private WithEvents _Flare As FlareResult
        Private ReadOnly Property ILTSResultsFlare() As TRANSYTDataModel.TRANSYTData.IResultsFlare Implements TRANSYTDataModel.TRANSYTData.ILTSResults.Flare
            Get
                Return Me._Flare
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property Flare As FlareResult
            Get
                Return Me._Flare
            End Get
        End Property

        ''' <summary>
        ''' Last section in every fixed order: built last, disposed last, and written last before
        ''' the closing tag.
        ''' </summary>
        Private WithEvents _Advanced As BusAdvancedResults
        Private ReadOnly Property ILTSResultsAdvanced() As TRANSYTDataModel.TRANSYTData.IResultsAdvanced Implements TRANSYTDataModel.TRANSYTData.ILTSResults.Advanced
            Get
                Return Me._Advanced
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property Advanced As BusAdvancedResults
            Get
                Return Me._Advanced
            End Get
        End Property
    End Class
End Namespace
