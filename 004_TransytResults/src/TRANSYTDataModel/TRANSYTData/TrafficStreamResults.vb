' Holds one time segment's results for a traffic stream as a node in the model tree: a reported
' time-segment attribute plus nine result groups, each created with this object as its parent.
' Construction either builds fresh groups, optionally giving the time segment its default, or
' builds new groups shaped from another instance. Merge pairs that cloning constructor with
' AddChild so that values are copied in afterwards. WriteXml loads values from an XML node into
' the fields, and WriteText emits a Results element with the time segment and each group's text in
' a fixed order. Change events from every owned field are re-raised as this object's
' DataChangedEvent.
Imports System.IO
Imports System.Xml

Namespace TRANSYTDataModel.TRANSYTData
	Public Class TrafficStreamResults
		Implements IDisposable,
		               Core.IModelObject, Core.IMembershipItem, Core.ITimeSegmentItem, ILTSResults

		''' <summary>
		''' Set by every constructor and cleared by Dispose; it is exposed both as the typed Parent
		''' and, through ParentInterface, as the IHierarchyNode parent.
		''' </summary>
		Private parentStream As TrafficStream

		''' <summary>
		''' Comes from the parent's "Results" schema child in the default path, or from the source
		''' object when cloning; WriteText uses it to decide whether anything is written.
		''' </summary>
		Private ReadOnly schemaElement As SchemaModel.SchemaElement

		''' <summary>
		''' Only stored here; the code that holds this item in a collection sets and reads it.
		''' </summary>
		Private inCollection As Boolean = False

		''' <summary>
		''' Every owned field is declared WithEvents so that the Handles clause on OnDataChanged
		''' follows whatever instance the field holds, including dropping the subscription when
		''' Dispose sets it to Nothing.
		''' </summary>
		Private WithEvents _AttTimeSegment As DataTypes.ReportedIntField
		Private WithEvents _VehicleSummary As TransytResults.TrafficStreamVehicleSummary
		Private WithEvents _PedestrianSummary As TransytResults.TrafficStreamPedestrianSummary
		Private WithEvents _FlowsAndSignals As TransytResults.FlowsAndSignalsSet
		Private WithEvents _StopsAndDelays As TransytResults.TrafficStreamStopsAndDelays
		Private WithEvents _QueuesAndBlocking As TransytResults.TrafficStreamQueuesAndBlocking
		Private WithEvents _FuelConsumption As TransytResults.TrafficStreamFuelResults
		Private WithEvents _JourneyTimes As TransytResults.TrafficStreamJourneyTimesResults
		Private WithEvents _Flare As TransytResults.TrafficStreamFlareResults
		Private WithEvents _Advanced As TransytResults.TrafficStreamAdvancedResults

		Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

		Public ReadOnly Property Parent() As TrafficStream
			Get
				Return parentStream
			End Get
		End Property

		Private ReadOnly Property ParentInterface() As Core.IModelObject Implements Core.IHierarchyNode.Parent
			Get
				Return parentStream
			End Get
		End Property

		Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
			Get
				Return schemaElement
			End Get
		End Property

		Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
			Get
				Return inCollection
			End Get
			Set (value As Boolean)
				inCollection = value
			End Set
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property AttTimesegment() As DataTypes.ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment, ILTSResults.AttTimesegment
			Get
				Return _AttTimeSegment
			End Get
		End Property

		''' <summary>
		''' Each private interface property returns the same instance as its public typed twin, so
		''' ILTSResults callers and typed callers see one shared object.
		''' </summary>
		Private ReadOnly Property ILTSResults_VehicleSummary() As IResultsVehicleSummary Implements ILTSResults.VehicleSummary
			Get
				Return _VehicleSummary
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property VehicleSummary() As TransytResults.TrafficStreamVehicleSummary
			Get
				Return _VehicleSummary
			End Get
		End Property

		Private ReadOnly Property ILTSResults_PedestrianSummary() As IResultsPedestrianSummary Implements ILTSResults.PedestrianSummary
			Get
				Return _PedestrianSummary
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property PedestrianSummary() As TransytResults.TrafficStreamPedestrianSummary
			Get
				Return _PedestrianSummary
			End Get
		End Property

		Private ReadOnly Property ILTSResults_FlowsAndSignals() As IResultsFlowsAndSignals Implements ILTSResults.FlowsAndSignals
			Get
				Return _FlowsAndSignals
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property FlowsAndSignals() As TransytResults.FlowsAndSignalsSet
			Get
				Return _FlowsAndSignals
			End Get
		End Property

		Private ReadOnly Property ILTSResults_StopsAndDelays() As IResultsStopsAndDelays Implements ILTSResults.StopsAndDelays
			Get
				Return _StopsAndDelays
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property StopsAndDelays() As TransytResults.TrafficStreamStopsAndDelays
			Get
				Return _StopsAndDelays
			End Get
		End Property

		Private ReadOnly Property ILTSResults_QueuesAndBlocking() As IResultsQueuesAndBlocking Implements ILTSResults.QueuesAndBlocking
			Get
				Return _QueuesAndBlocking
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property QueuesAndBlocking() As TransytResults.TrafficStreamQueuesAndBlocking
			Get
				Return _QueuesAndBlocking
			End Get
		End Property

		Private ReadOnly Property ILTSResults_FuelConsumption() As IResultsFuelConsumption Implements ILTSResults.FuelConsumption
			Get
				Return _FuelConsumption
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property FuelConsumption() As TransytResults.TrafficStreamFuelResults
			Get
				Return _FuelConsumption
			End Get
		End Property

		Private ReadOnly Property ILTSResults_JourneyTimes() As IResultsJourneyTimes Implements ILTSResults.JourneyTimes
			Get
				Return _JourneyTimes
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property JourneyTimes() As TransytResults.TrafficStreamJourneyTimesResults
			Get
				Return _JourneyTimes
			End Get
		End Property

		Private ReadOnly Property ILTSResults_Flare() As IResultsFlare Implements ILTSResults.Flare
			Get
				Return _Flare
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property Flare() As TransytResults.TrafficStreamFlareResults
			Get
				Return _Flare
			End Get
		End Property

		Private ReadOnly Property ILTSResults_Advanced() As IResultsAdvanced Implements ILTSResults.Advanced
			Get
				Return _Advanced
			End Get
		End Property

		<Core.CollectionItem(True, False)>
		Public ReadOnly Property Advanced() As TransytResults.TrafficStreamAdvancedResults
			Get
				Return _Advanced
			End Get
		End Property

		Public Sub New(parentIn As TrafficStream)
			' Delegates with SetDefaults True, so a plain construction always initialises the time
			' segment.
			MyClass.New(parentIn, True)
		End Sub

		Public Sub New(parentIn As TrafficStream, SetDefaults As Boolean)
			parentStream = parentIn

			' Requires the parent's schema to have a "Results" child; the lookup happens before
			' any field is built.
			schemaElement = parentStream.Schema.Children("Results")

			' The field name "TimeSegment" is the same one WriteXml reads as an attribute and
			' WriteText writes out.
			_AttTimeSegment = New DataTypes.ReportedIntField(Me, "TimeSegment")

			' SetDefaults is passed on so each group decides its own defaults; this constructor
			' does not touch their values.
			_VehicleSummary = New TransytResults.TrafficStreamVehicleSummary(Me, SetDefaults)
			_PedestrianSummary = New TransytResults.TrafficStreamPedestrianSummary(Me, SetDefaults)
			_FlowsAndSignals = New TransytResults.FlowsAndSignalsSet(Me, SetDefaults)
			_StopsAndDelays = New TransytResults.TrafficStreamStopsAndDelays(Me, SetDefaults)
			_QueuesAndBlocking = New TransytResults.TrafficStreamQueuesAndBlocking(Me, SetDefaults)
			_FuelConsumption = New TransytResults.TrafficStreamFuelResults(Me, SetDefaults)
			_JourneyTimes = New TransytResults.TrafficStreamJourneyTimesResults(Me, SetDefaults)
			_Flare = New TransytResults.TrafficStreamFlareResults(Me, SetDefaults)
			_Advanced = New TransytResults.TrafficStreamAdvancedResults(Me, SetDefaults)

			' Only the time segment is initialised here, after all groups exist.
			If SetDefaults Then
				Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimeSegment)
			End If
		End Sub

		''' <summary>
		''' Builds an object under a new parent, shaped like itemToClone, by handing each source
		''' group to the matching group's cloning constructor.
		''' </summary>
		Public Sub New(parentIn As TrafficStream, itemToClone As TrafficStreamResults)
			parentStream = parentIn
			schemaElement = itemToClone.Schema

			' Only the source field's schema is used, so the time segment value is not carried
			' over here; Merge copies it afterwards through AddChild.
			_AttTimeSegment = New DataTypes.ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)

			_VehicleSummary = New TransytResults.TrafficStreamVehicleSummary(Me, itemToClone._VehicleSummary)
			_PedestrianSummary = New TransytResults.TrafficStreamPedestrianSummary(Me, itemToClone._PedestrianSummary)
			_FlowsAndSignals = New TransytResults.FlowsAndSignalsSet(Me, itemToClone._FlowsAndSignals)
			_StopsAndDelays = New TransytResults.TrafficStreamStopsAndDelays(Me, itemToClone._StopsAndDelays)
			_QueuesAndBlocking = New TransytResults.TrafficStreamQueuesAndBlocking(Me, itemToClone._QueuesAndBlocking)
			_FuelConsumption = New TransytResults.TrafficStreamFuelResults(Me, itemToClone._FuelConsumption)
			_JourneyTimes = New TransytResults.TrafficStreamJourneyTimesResults(Me, itemToClone._JourneyTimes)
			_Flare = New TransytResults.TrafficStreamFlareResults(Me, itemToClone._Flare)
			_Advanced = New TransytResults.TrafficStreamAdvancedResults(Me, itemToClone._Advanced)
		End Sub

		Private disposedValue As Boolean ' To detect redundant calls

		Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
			Get
				Return disposedValue
			End Get
		End Property

		' This code added by Visual Basic to correctly implement the disposable pattern.
		Protected Overridable Sub Dispose(disposing As Boolean)
			' The guard makes a second Dispose call do nothing, because disposedValue is already
			' True.
			If Not Me.disposedValue Then
				If disposing Then
					' Each field is disposed and then set to Nothing; clearing a WithEvents field
					' also detaches OnDataChanged from it, so a disposed child can no longer raise
					' events through this object.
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

					' Dropping the parent link means the Parent property returns Nothing once the
					' object is disposed.
					parentStream = Nothing
				End If
			End If
			' Set whether or not disposing was True, so the object counts as disposed after any
			' call.
			Me.disposedValue = True
		End Sub

		' This code added by Visual Basic to correctly implement the disposable pattern.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
			Dispose(True)
			' Tells the runtime that finalisation is no longer needed once cleanup has run.
			GC.SuppressFinalize(Me)
		End Sub

		''' <summary>
		''' Produces a new object under parentIn rather than changing Me: for example, merging
		''' results whose time segment is 2 into another stream gives a clone built from this
		''' object's schemas, then AddChild copies the 2 and each group's contents into it.
		''' </summary>
		Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
			Dim parentItem As TrafficStream = CType(parentIn, TrafficStream)
			Dim cloneItem As New TrafficStreamResults(parentItem, Me)
			cloneItem.AddChild(Me)
			Return cloneItem
		End Function

		Public Sub AddChild(value As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
			' The cast throws InvalidCastException if value is not a TrafficStreamResults.
			Dim ts As TrafficStreamResults = CType(value, TrafficStreamResults)

			' The time segment is copied whole, while each group merges the matching source group
			' through its own AddChild.
			_AttTimeSegment.CopyFrom(ts._AttTimeSegment)

			_VehicleSummary.AddChild(ts._VehicleSummary)
			_PedestrianSummary.AddChild(ts._PedestrianSummary)
			_FlowsAndSignals.AddChild(ts._FlowsAndSignals)
			_StopsAndDelays.AddChild(ts._StopsAndDelays)
			_QueuesAndBlocking.AddChild(ts._QueuesAndBlocking)
			_FuelConsumption.AddChild(ts._FuelConsumption)
			_JourneyTimes.AddChild(ts._JourneyTimes)
			_Flare.AddChild(ts._Flare)
			_Advanced.AddChild(ts._Advanced)
		End Sub

		''' <summary>
		''' Each child node or attribute is looked up by name relative to xmlIn; when one is
		''' missing, that field is skipped and keeps its current value.
		''' </summary>
		Public Sub WriteXml(xmlIn As XmlNode) Implements Core.IModelObject.WriteXml
			Dim currentNode As XmlNode = Nothing

			' The "@" selects the TimeSegment attribute of xmlIn rather than a child element.
			currentNode = xmlIn.SelectSingleNode("@TimeSegment")
			If currentNode IsNot Nothing Then
				_AttTimeSegment.LoadFromXml(currentNode)
			End If

			currentNode = xmlIn.SelectSingleNode("VehicleSummary")
			If currentNode IsNot Nothing Then
				_VehicleSummary.WriteXml(currentNode)
			End If

			currentNode = xmlIn.SelectSingleNode("PedestrianSummary")
			If currentNode IsNot Nothing Then
				_PedestrianSummary.WriteXml(currentNode)
			End If

			currentNode = xmlIn.SelectSingleNode("FlowsAndSignals")
			If currentNode IsNot Nothing Then
				_FlowsAndSignals.WriteXml(currentNode)
			End If

			currentNode = xmlIn.SelectSingleNode("StopsAndDelays")
			If currentNode IsNot Nothing Then
				_StopsAndDelays.WriteXml(currentNode)
			End If

			currentNode = xmlIn.SelectSingleNode("QueuesAndBlocking")
			If currentNode IsNot Nothing Then
				_QueuesAndBlocking.WriteXml(currentNode)
			End If

			currentNode = xmlIn.SelectSingleNode("FuelConsumption")
			If currentNode IsNot Nothing Then
				_FuelConsumption.WriteXml(currentNode)
			End If

			currentNode = xmlIn.SelectSingleNode("JourneyTimes")
			If currentNode IsNot Nothing Then
				_JourneyTimes.WriteXml(currentNode)
			End If

			currentNode = xmlIn.SelectSingleNode("Flare")
			If currentNode IsNot Nothing Then
				_Flare.WriteXml(currentNode)
			End If

			currentNode = xmlIn.SelectSingleNode("Advanced")
			If currentNode IsNot Nothing Then
				_Advanced.WriteXml(currentNode)
			End If
		End Sub

		Public Sub WriteText(writer As StreamWriter) Implements Core.IModelObject.WriteText
			' When the schema is not permitted for this object, nothing at all is written, not
			' even an empty Results element.
			If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, schemaElement) Then
				writer.Write("<Results")

				' If ToXmlValue returns 3, this produces the opening tag <Results TimeSegment="3">
				' followed by a line break.
				writer.Write(" TimeSegment=""")
				writer.Write(_AttTimeSegment.ToXmlValue())
				writer.Write("""")
				writer.WriteLine(">")

				' Groups are written in a fixed order, and their text lies between the opening and
				' closing Results tags.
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
		''' The sender is passed on unchanged, so listeners above this object see which field or
		''' group actually changed.
		''' </summary>
		Private Sub OnDataChanged(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _VehicleSummary.DataChangedEvent, _PedestrianSummary.DataChangedEvent, _FlowsAndSignals.DataChangedEvent, _StopsAndDelays.DataChangedEvent, _QueuesAndBlocking.DataChangedEvent, _FuelConsumption.DataChangedEvent, _JourneyTimes.DataChangedEvent, _Flare.DataChangedEvent, _Advanced.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, e)
		End Sub
	End Class
End Namespace
