' Holds the pedestrian summary results of a network results object as nine child value objects,
' each tied to a schema element under the parent's "PedestrianSummary" schema. The constructors
' create the children. Their values come from defaults, from matching XML child nodes in WriteXml,
' or from another instance through AddChild. Merge pairs the cloning constructor with AddChild to
' produce a copy under a new parent, and WriteText serializes the values when the schema
' permission check passes. Change events from any child are re-raised here, and Dispose releases
' every child and drops the parent link.
Imports System.IO
Imports System.Xml
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData

	Public Class NetworkResultsPedestrianSummary
		Implements IDisposable, IModelObject, IResultsPedestrianSummary
		
		''' <summary>
		''' Raised whenever any of the nine children raises its own change event; see OnDataChanged
		''' for how the forwarding works.
		''' </summary>
		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

		Private parentCollection As NetworkResults
        Public ReadOnly Property Parent As NetworkResults
            Get
                Return parentCollection
            End Get
        End Property
        ''' <summary>
        ''' Private interface implementation, so callers working through IHierarchyNode get the same
        ''' parent as the typed Parent property, but typed as IModelObject.
        ''' </summary>
        Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
			Get
				Return parentCollection
			End Get
		End Property

		''' <summary>
		''' Set once in a constructor: looked up by name from the parent's schema, or taken from the
		''' instance being cloned.
		''' </summary>
		Private ReadOnly _Schema As SchemaElement
		Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
			Get
				Return _Schema
			End Get
		End Property
		
		#Region "Properties"
		
		
		''' <summary>
		''' Every child field is declared WithEvents so the Handles clause on OnDataChanged can
		''' subscribe to it; setting the field to Nothing in Dispose also detaches that handler.
		''' </summary>
		Private WithEvents _DegreeOfSaturation As DoubleField
		<CollectionItem(True, False)>
		Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsPedestrianSummary.DegreeOfSaturation
			Get
				Return _DegreeOfSaturation
			End Get
		End Property

		Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
		<CollectionItem(True, False)>
		Public ReadOnly Property CalculatedFlowEnteringLTS() As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedFlowEnteringLTS
			Get
				Return _CalculatedFlowEnteringLTS
			End Get
		End Property

		Private WithEvents _CalculatedSatFlow As FlowPcuNode
		<CollectionItem(True, False)>
		Public ReadOnly Property CalculatedSatFlow() As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedSatFlow
			Get
				Return _CalculatedSatFlow
			End Get
		End Property

		Private WithEvents _ActualGreen As DoubleField
		<CollectionItem(True, False)>
		Public ReadOnly Property ActualGreen() As DoubleField Implements IResultsPedestrianSummary.ActualGreen
			Get
				Return _ActualGreen
			End Get
		End Property

		Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
		<CollectionItem(True, False)>
		Public ReadOnly Property MeanDelayPerPCU() As VehicleFlowItem Implements IResultsPedestrianSummary.MeanDelayPerPCU
			Get
				Return _MeanDelayPerPCU
			End Get
		End Property

		Private WithEvents _MeanMaxQueue As ScalarNode
		<CollectionItem(True, False)>
		Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsPedestrianSummary.MeanMaxQueue
			Get
				Return _MeanMaxQueue
			End Get
		End Property

		Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
		<CollectionItem(True, False)>
		Public ReadOnly Property FlowDuringGapAccepting() As FlowPcuNode Implements IResultsPedestrianSummary.FlowDuringGapAccepting
			Get
				Return _FlowDuringGapAccepting
			End Get
		End Property

		Private WithEvents _WeightedCostOfDelay As DoubleField
		<CollectionItem(True, False)>
		Public ReadOnly Property WeightedCostOfDelay() As DoubleField Implements IResultsPedestrianSummary.WeightedCostOfDelay
			Get
				Return _WeightedCostOfDelay
			End Get
		End Property

		Private WithEvents _PerformanceIndex As DoubleField
		<CollectionItem(True, False)>
		Public ReadOnly Property PerformanceIndex() As DoubleField Implements IResultsPedestrianSummary.PerformanceIndex
			Get
				Return _PerformanceIndex
			End Get
		End Property


		#End Region

		Public Sub New(ByVal parentIn As NetworkResults)
			Me.New(parentIn, True)
		End Sub

		''' <summary>
		''' Requires parentIn to be non-null and its schema to have a "PedestrianSummary" child,
		''' because the schema lookup happens before anything else. Each child is built from Me and
		''' its element name. When SetDefaults is False the children are left uninitialized, for
		''' callers that will fill them right away.
		''' </summary>
		Public Sub New(ByVal parentIn As NetworkResults, ByVal SetDefaults As Boolean)
			parentCollection = parentIn
			_Schema = parentCollection.Schema.Children("PedestrianSummary")
			_DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation") 
			_CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS") 
			_CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow") 
			_ActualGreen = New DoubleField(Me, "ActualGreen") 
			_MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU") 
			_MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue") 
			_FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting") 
			_WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay") 
			_PerformanceIndex = New DoubleField(Me, "PerformanceIndex") 
			' Defaults are applied only after all nine children exist, so each
			' InitializeFieldValue call receives a constructed object.
			If SetDefaults Then
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowDuringGapAccepting)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
			End If
		End Sub
		
		''' <summary>
		''' Cloning constructor used by Merge: it reuses the source's schema objects instead of
		''' looking them up by name, and it copies no values and applies no defaults. The caller
		''' must copy the values afterwards, as Merge does with AddChild. itemToClone must not be
		''' disposed, since its child fields are read here.
		''' </summary>
		Public Sub New(ByVal parentIn As NetworkResults, ByVal itemToClone As NetworkResultsPedestrianSummary)
			parentCollection = parentIn
			_Schema = itemToClone.Schema

			_DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
			_CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
			_CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
			_ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
			_MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
			_MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
			_FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
			_WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
			_PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)

		End Sub

		#Region "IDisposable Support"
		''' <summary>
		''' Becomes True after the first Dispose call; IsDisposed exposes it, and a second call
		''' skips the cleanup.
		''' </summary>
		Private disposedValue As Boolean ' To detect redundant calls

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me.disposedValue
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
			' After cleanup the child fields and the parent are Nothing, so members other than
			' IsDisposed and Dispose must not be used on a disposed instance.
			If Not Me.disposedValue Then
				If disposing Then
					' Each child is disposed before its field is cleared; clearing a WithEvents
					' field also removes the OnDataChanged subscription for that child.
					_DegreeOfSaturation.Dispose()
					_DegreeOfSaturation = Nothing 
					_CalculatedFlowEnteringLTS.Dispose()
					_CalculatedFlowEnteringLTS = Nothing 
					_CalculatedSatFlow.Dispose()
					_CalculatedSatFlow = Nothing 
					_ActualGreen.Dispose()
					_ActualGreen = Nothing 
					_MeanDelayPerPCU.Dispose()
					_MeanDelayPerPCU = Nothing 
					_MeanMaxQueue.Dispose()
					_MeanMaxQueue = Nothing 
					_FlowDuringGapAccepting.Dispose()
					_FlowDuringGapAccepting = Nothing 
					_WeightedCostOfDelay.Dispose()
					_WeightedCostOfDelay = Nothing 
					_PerformanceIndex.Dispose()
					_PerformanceIndex = Nothing 
					Me.parentCollection = Nothing
				End If
			End If
			' This is set outside both checks, so it is True after any call, including one with
			' disposing False.
			Me.disposedValue = True
		End Sub

		' Do not change this code. Put the cleanup code in Dispose(disposing As Boolean) above.
		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
		#End Region

		''' <summary>
		''' Produces an independent copy under newParent. newParent must be a NetworkResults, or
		''' DirectCast throws InvalidCastException. The clone is built first with empty children
		''' that share this object's schemas, then AddChild(Me) copies the nine values into it. Both
		''' steps are needed: the constructor alone would leave the values unset.
		''' </summary>
		Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
			Dim myParent As NetworkResults = DirectCast(newParent, NetworkResults)
			Dim retObj As New NetworkResultsPedestrianSummary(myParent, Me)
			retObj.AddChild(Me)
			Return retObj
		End Function

		''' <summary>
		''' Despite the name, this adds nothing to a collection: it copies each of the nine values
		''' from objectToCopy into the matching child of this instance. objectToCopy must be a
		''' NetworkResultsPedestrianSummary, or DirectCast throws InvalidCastException.
		''' </summary>
		Public Sub AddChild(ByVal objectToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
			Dim source As NetworkResultsPedestrianSummary = DirectCast(objectToCopy, NetworkResultsPedestrianSummary)
			_DegreeOfSaturation.CopyFrom(source._DegreeOfSaturation)
			_CalculatedFlowEnteringLTS.CopyFrom(source._CalculatedFlowEnteringLTS)
			_CalculatedSatFlow.CopyFrom(source._CalculatedSatFlow)
			_ActualGreen.CopyFrom(source._ActualGreen)
			_MeanDelayPerPCU.CopyFrom(source._MeanDelayPerPCU)
			_MeanMaxQueue.CopyFrom(source._MeanMaxQueue)
			_FlowDuringGapAccepting.CopyFrom(source._FlowDuringGapAccepting)
			_WeightedCostOfDelay.CopyFrom(source._WeightedCostOfDelay)
			_PerformanceIndex.CopyFrom(source._PerformanceIndex)
		End Sub

		''' <summary>
		''' Despite the name, this reads: it looks up each value's element directly under node by
		''' name and loads it into the matching child. An element that is missing leaves that
		''' child's current value untouched, so a node with only &lt;ActualGreen&gt; changes
		''' ActualGreen alone.
		''' </summary>
		Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
			Dim tmpNode As XmlNode

			tmpNode = node.SelectSingleNode("DegreeOfSaturation")
			If Not (tmpNode Is Nothing) Then
				_DegreeOfSaturation.LoadFromXml(tmpNode)
			End If
			tmpNode = node.SelectSingleNode("CalculatedFlowEnteringLTS")
			If Not (tmpNode Is Nothing) Then
				_CalculatedFlowEnteringLTS.LoadFromXml(tmpNode)
			End If
			tmpNode = node.SelectSingleNode("CalculatedSatFlow")
			If Not (tmpNode Is Nothing) Then
				_CalculatedSatFlow.LoadFromXml(tmpNode)
			End If
			tmpNode = node.SelectSingleNode("ActualGreen")
			If Not (tmpNode Is Nothing) Then
				_ActualGreen.LoadFromXml(tmpNode)
			End If
			tmpNode = node.SelectSingleNode("MeanDelayPerPCU")
			If Not (tmpNode Is Nothing) Then
				_MeanDelayPerPCU.LoadFromXml(tmpNode)
			End If
			tmpNode = node.SelectSingleNode("MeanMaxQueue")
			If Not (tmpNode Is Nothing) Then
				_MeanMaxQueue.LoadFromXml(tmpNode)
			End If
			tmpNode = node.SelectSingleNode("FlowDuringGapAccepting")
			If Not (tmpNode Is Nothing) Then
				_FlowDuringGapAccepting.LoadFromXml(tmpNode)
			End If
			tmpNode = node.SelectSingleNode("WeightedCostOfDelay")
			If Not (tmpNode Is Nothing) Then
				_WeightedCostOfDelay.LoadFromXml(tmpNode)
			End If
			tmpNode = node.SelectSingleNode("PerformanceIndex")
			If Not (tmpNode Is Nothing) Then
				_PerformanceIndex.LoadFromXml(tmpNode)
			End If
		End Sub

		''' <summary>
		''' Writes nothing at all when the permission check on this object's schema fails. Otherwise
		''' it writes an opening tag line, then one element per value in a fixed order on a single
		''' following line, then the closing tag line.
		''' </summary>
		Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
			Dim serializedData As String
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

                writer.WriteLine("<PedestrianSummary>")

                serializedData = _DegreeOfSaturation.ToXmlValue()
                ' An empty serialized value becomes a self-closing element. For example, "" gives
                ' <DegreeOfSaturation/>, while "0.85" gives
                ' <DegreeOfSaturation>0.85</DegreeOfSaturation>. The value text is inserted
                ' exactly as ToXmlValue returns it.
                If serializedData = "" Then
                    writer.Write("<DegreeOfSaturation/>")
                Else
                    writer.Write("<DegreeOfSaturation>" & serializedData & "</DegreeOfSaturation>")
                End If

                serializedData = _CalculatedFlowEnteringLTS.ToXmlValue()
                If serializedData = "" Then
                    writer.Write("<CalculatedFlowEnteringLTS/>")
                Else
                    writer.Write("<CalculatedFlowEnteringLTS>" & serializedData & "</CalculatedFlowEnteringLTS>")
                End If

                serializedData = _CalculatedSatFlow.ToXmlValue()
                If serializedData = "" Then
                    writer.Write("<CalculatedSatFlow/>")
                Else
                    writer.Write("<CalculatedSatFlow>" & serializedData & "</CalculatedSatFlow>")
                End If

                serializedData = _ActualGreen.ToXmlValue()
                If serializedData = "" Then
                    writer.Write("<ActualGreen/>")
                Else
                    writer.Write("<ActualGreen>" & serializedData & "</ActualGreen>")
                End If

                serializedData = _MeanDelayPerPCU.ToXmlValue()
                If serializedData = "" Then
                    writer.Write("<MeanDelayPerPCU/>")
                Else
                    writer.Write("<MeanDelayPerPCU>" & serializedData & "</MeanDelayPerPCU>")
                End If

                serializedData = _MeanMaxQueue.ToXmlValue()
                If serializedData = "" Then
                    writer.Write("<MeanMaxQueue/>")
                Else
                    writer.Write("<MeanMaxQueue>" & serializedData & "</MeanMaxQueue>")
                End If

                serializedData = _FlowDuringGapAccepting.ToXmlValue()
                If serializedData = "" Then
                    writer.Write("<FlowDuringGapAccepting/>")
                Else
                    writer.Write("<FlowDuringGapAccepting>" & serializedData & "</FlowDuringGapAccepting>")
                End If

                serializedData = _WeightedCostOfDelay.ToXmlValue()
                If serializedData = "" Then
                    writer.Write("<WeightedCostOfDelay/>")
                Else
                    writer.Write("<WeightedCostOfDelay>" & serializedData & "</WeightedCostOfDelay>")
                End If

                serializedData = _PerformanceIndex.ToXmlValue()
                If serializedData = "" Then
                    writer.Write("<PerformanceIndex/>")
                Else
                    writer.Write("<PerformanceIndex>" & serializedData & "</PerformanceIndex>")
                End If

                writer.WriteLine("</PedestrianSummary>")
            End If
        End Sub

		''' <summary>
		''' A single handler serves all nine children. It re-raises the event with the original
		''' sender and args unchanged, so a listener sees the specific child that changed rather
		''' than this summary object.
		''' </summary>
		Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _PerformanceIndex.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, args)
		End Sub

	End Class

End Namespace
