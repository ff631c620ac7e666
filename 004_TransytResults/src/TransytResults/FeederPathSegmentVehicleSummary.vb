' Holds twelve vehicle result values for one feeder path segment as child field objects under a
' ResultsNode parent, and moves them between XML, text output and other instances. The normal
' constructors build each child against the "VehicleSummary" child of the parent's schema, while
' the cloning constructor reuses the schemas of an existing instance. Merge chains that cloning
' constructor with AddChild to produce a filled copy under a new parent. WriteXml pulls values in
' from an XmlNode, WriteText emits them as tagged text, and every child's change event is
' re-raised from this object. After Dispose the children are released and the field properties
' return Nothing.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports Framework.DataModel.Types
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
    ''' <summary>
    ''' Exposes its children through IResultsVehicleSummary so callers can read results without this
    ''' concrete type, and takes part in the model tree through IModelObject and IHierarchyNode.
    ''' </summary>
    Public Class FeederPathSegmentVehicleSummary
        Implements IDisposable, IModelObject, IResultsVehicleSummary

        ''' <summary>
        ''' Not ReadOnly because Dispose clears it.
        ''' </summary>
        Private m_Parent As ResultsNode
        ''' <summary>
        ''' Assigned once in a constructor. WriteText also passes it to PermittedTrafficChecker to
        ''' decide whether anything is written.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaElement
        ''' <summary>
        ''' Declaring the children WithEvents is what lets the Handles clause on OnChildDataChanged
        ''' attach to them. Assigning a field re-wires the handler to the new object, and assigning
        ''' Nothing detaches it.
        ''' </summary>
        Private WithEvents _SignalledLoS As MetaString
        Private WithEvents _DegreeOfSaturation As DoubleField
        Private WithEvents _PracticalReserveCapacity As DoubleField
        Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
        Private WithEvents _CalculatedSatFlow As FlowPcuNode
        Private WithEvents _ActualGreen As DoubleField
        Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
        Private WithEvents _MeanMaxQueue As ScalarNode
        Private WithEvents _UtilisedStorage As DoubleField
        Private WithEvents _WeightedCostOfDelay As DoubleField
        Private WithEvents _WeightedCostOfStops As DoubleField
        Private WithEvents _PerformanceIndex As DoubleField
        ''' <summary>
        ''' Set by Dispose(Boolean) and never reset, so an instance cannot be revived.
        ''' </summary>
        Private m_IsDisposed As Boolean

        ''' <summary>
        ''' Raised only from OnChildDataChanged, so it carries the child that changed as sender, not
        ''' this object.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As ResultsNode
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the same object as Parent but typed as IModelObject. Keeping it Private leaves
        ''' the public Parent with its ResultsNode type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property

        ''' <summary>
        ''' Each getter returns the live child object, not a copy of its value, so edits made
        ''' through it change this summary directly. After Dispose every one of these returns
        ''' Nothing.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property SignalledLoS As MetaString Implements IResultsVehicleSummary.SignalledLoS
            Get
                Return _SignalledLoS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturation As DoubleField Implements IResultsVehicleSummary.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PracticalReserveCapacity As DoubleField Implements IResultsVehicleSummary.PracticalReserveCapacity
            Get
                Return _PracticalReserveCapacity
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements IResultsVehicleSummary.CalculatedFlowEnteringLTS
            Get
                Return _CalculatedFlowEnteringLTS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements IResultsVehicleSummary.CalculatedSatFlow
            Get
                Return _CalculatedSatFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property ActualGreen As DoubleField Implements IResultsVehicleSummary.ActualGreen
            Get
                Return _ActualGreen
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements IResultsVehicleSummary.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueue As ScalarNode Implements IResultsVehicleSummary.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UtilisedStorage As DoubleField Implements IResultsVehicleSummary.UtilisedStorage
            Get
                Return _UtilisedStorage
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements IResultsVehicleSummary.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfStops As DoubleField Implements IResultsVehicleSummary.WeightedCostOfStops
            Get
                Return _WeightedCostOfStops
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PerformanceIndex As DoubleField Implements IResultsVehicleSummary.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property

        ''' <summary>
        ''' Same as passing SetDefaults = True, so every child is initialised.
        ''' </summary>
        Public Sub New(parentIn As ResultsNode)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' With SetDefaults False, InitializeFieldValue is skipped and each child keeps whatever
        ''' state its own constructor gave it.
        ''' </summary>
        Public Sub New(parentIn As ResultsNode, SetDefaults As Boolean)
            m_Parent = parentIn
            ' parentIn must not be Nothing, or this line throws NullReferenceException before any
            ' child exists.
            m_Schema = m_Parent.Schema.Children("VehicleSummary")
            ' Each child gets this object as owner plus its element name. These names match the
            ' tags read in WriteXml and written in WriteText.
            _SignalledLoS = New MetaString(Me, "SignalledLoS")
            _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
            _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")
            _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
            _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
            _ActualGreen = New DoubleField(Me, "ActualGreen")
            _MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
            _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
            _UtilisedStorage = New DoubleField(Me, "UtilisedStorage")
            _WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
            _WeightedCostOfStops = New DoubleField(Me, "WeightedCostOfStops")
            _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")
            ' Runs only after all twelve children exist, in the same order they were created.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
            End If
        End Sub

        ''' <summary>
        ''' Copies structure only: the children are built from itemToClone's child schemas and hold
        ''' no values from it. Merge fills them in afterwards through AddChild.
        ''' </summary>
        Public Sub New(parentIn As ResultsNode, itemToClone As FeederPathSegmentVehicleSummary)
            m_Parent = parentIn
            ' The schema comes from itemToClone, not from parentIn, so parentIn's schema is never
            ' consulted and parentIn is not dereferenced here. itemToClone must not be disposed,
            ' because its child fields would then be Nothing and reading .Schema would throw.
            m_Schema = itemToClone.Schema
            _SignalledLoS = New MetaString(Me, itemToClone._SignalledLoS.Schema)
            _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
            _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
            _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
            _CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
            _ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
            _MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
            _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
            _UtilisedStorage = New DoubleField(Me, itemToClone._UtilisedStorage.Schema)
            _WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
            _WeightedCostOfStops = New DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
            _PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Releases the children only when disposing is True. The m_IsDisposed guard makes a second
        ''' call do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not m_IsDisposed Then
                If disposing Then
                    _SignalledLoS.Dispose()
                    ' Assigning Nothing to a WithEvents field also detaches OnChildDataChanged, so
                    ' a disposed summary forwards no further change events.
                    _SignalledLoS = Nothing
                    _DegreeOfSaturation.Dispose()
                    _DegreeOfSaturation = Nothing
                    _PracticalReserveCapacity.Dispose()
                    _PracticalReserveCapacity = Nothing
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
                    _UtilisedStorage.Dispose()
                    _UtilisedStorage = Nothing
                    _WeightedCostOfDelay.Dispose()
                    _WeightedCostOfDelay = Nothing
                    _WeightedCostOfStops.Dispose()
                    _WeightedCostOfStops = Nothing
                    _PerformanceIndex.Dispose()
                    _PerformanceIndex = Nothing
                    ' After this, Parent and IHierarchyNode.Parent both return Nothing.
                    m_Parent = Nothing
                End If
            End If
            ' Outside both Ifs, so a call with disposing = False still marks the object disposed
            ' without touching its children.
            m_IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Finalization is suppressed because Dispose(True) has already released the children.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns a new summary under newParent and leaves this instance unchanged. newParent must
        ''' be a ResultsNode, or the CType cast throws InvalidCastException.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentNode As ResultsNode = CType(newParent, ResultsNode)
            ' Order matters: the cloning constructor first creates children with matching schemas,
            ' and AddChild then copies this instance's values into them. AddChild cannot run
            ' earlier because it writes into the children.
            Dim clone As New FeederPathSegmentVehicleSummary(parentNode, Me)
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Overwrites every field with the matching field of source rather than adding anything.
        ''' Source must be a FeederPathSegmentVehicleSummary, or CType throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Both this object and source must be undisposed. On a disposed target, the first
            ' CopyFrom hits a Nothing field and throws NullReferenceException.
            Dim other As FeederPathSegmentVehicleSummary = CType(source, FeederPathSegmentVehicleSummary)
            _SignalledLoS.CopyFrom(other._SignalledLoS)
            _DegreeOfSaturation.CopyFrom(other._DegreeOfSaturation)
            _PracticalReserveCapacity.CopyFrom(other._PracticalReserveCapacity)
            _CalculatedFlowEnteringLTS.CopyFrom(other._CalculatedFlowEnteringLTS)
            _CalculatedSatFlow.CopyFrom(other._CalculatedSatFlow)
            _ActualGreen.CopyFrom(other._ActualGreen)
            _MeanDelayPerPCU.CopyFrom(other._MeanDelayPerPCU)
            _MeanMaxQueue.CopyFrom(other._MeanMaxQueue)
            _UtilisedStorage.CopyFrom(other._UtilisedStorage)
            _WeightedCostOfDelay.CopyFrom(other._WeightedCostOfDelay)
            _WeightedCostOfStops.CopyFrom(other._WeightedCostOfStops)
            _PerformanceIndex.CopyFrom(other._PerformanceIndex)
        End Sub

        ''' <summary>
        ''' Loads values from node into the children; it does not write to node. Each child is read
        ''' only if node has a direct child element with its name. For example, a node holding only
        ''' &lt;ActualGreen&gt; and &lt;MeanMaxQueue&gt; updates those two children and leaves the
        ''' other ten as they were.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            Dim signalledLoSNode As XmlNode = node.SelectSingleNode("SignalledLoS")
            If signalledLoSNode IsNot Nothing Then
                ' SignalledLoS is the only child loaded through ReadXml. All the others use
                ' LoadFromXml.
                _SignalledLoS.ReadXml(signalledLoSNode)
            End If
            ' SelectSingleNode with a bare name matches only immediate children, so a
            ' DegreeOfSaturation element nested deeper is ignored.
            Dim degreeOfSaturationNode As XmlNode = node.SelectSingleNode("DegreeOfSaturation")
            If degreeOfSaturationNode IsNot Nothing Then
                _DegreeOfSaturation.LoadFromXml(degreeOfSaturationNode)
            End If
            Dim practicalReserveCapacityNode As XmlNode = node.SelectSingleNode("PracticalReserveCapacity")
            If practicalReserveCapacityNode IsNot Nothing Then
                _PracticalReserveCapacity.LoadFromXml(practicalReserveCapacityNode)
            End If
            Dim calculatedFlowEnteringLTSNode As XmlNode = node.SelectSingleNode("CalculatedFlowEnteringLTS")
            If calculatedFlowEnteringLTSNode IsNot Nothing Then
                _CalculatedFlowEnteringLTS.LoadFromXml(calculatedFlowEnteringLTSNode)
            End If
            Dim calculatedSatFlowNode As XmlNode = node.SelectSingleNode("CalculatedSatFlow")
            If calculatedSatFlowNode IsNot Nothing Then
                _CalculatedSatFlow.LoadFromXml(calculatedSatFlowNode)
            End If
            Dim actualGreenNode As XmlNode = node.SelectSingleNode("ActualGreen")
            If actualGreenNode IsNot Nothing Then
                _ActualGreen.LoadFromXml(actualGreenNode)
            End If
            Dim meanDelayPerPCUNode As XmlNode = node.SelectSingleNode("MeanDelayPerPCU")
            If meanDelayPerPCUNode IsNot Nothing Then
                _MeanDelayPerPCU.LoadFromXml(meanDelayPerPCUNode)
            End If
            Dim meanMaxQueueNode As XmlNode = node.SelectSingleNode("MeanMaxQueue")
            If meanMaxQueueNode IsNot Nothing Then
                _MeanMaxQueue.LoadFromXml(meanMaxQueueNode)
            End If
            Dim utilisedStorageNode As XmlNode = node.SelectSingleNode("UtilisedStorage")
            If utilisedStorageNode IsNot Nothing Then
                _UtilisedStorage.LoadFromXml(utilisedStorageNode)
            End If
            Dim weightedCostOfDelayNode As XmlNode = node.SelectSingleNode("WeightedCostOfDelay")
            If weightedCostOfDelayNode IsNot Nothing Then
                _WeightedCostOfDelay.LoadFromXml(weightedCostOfDelayNode)
            End If
            Dim weightedCostOfStopsNode As XmlNode = node.SelectSingleNode("WeightedCostOfStops")
            If weightedCostOfStopsNode IsNot Nothing Then
                _WeightedCostOfStops.LoadFromXml(weightedCostOfStopsNode)
            End If
            Dim performanceIndexNode As XmlNode = node.SelectSingleNode("PerformanceIndex")
            If performanceIndexNode IsNot Nothing Then
                _PerformanceIndex.LoadFromXml(performanceIndexNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes the whole VehicleSummary block or nothing. When the schema is not permitted,
        ''' nothing at all reaches the writer, not even an empty element.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
                ' Only the opening and closing tags use WriteLine. Every field element goes out
                ' with Write, so all twelve end up on one line between them.
                writer.WriteLine("<VehicleSummary>")
                ' SignalledLoS is read through GetXmlText, and the other eleven through
                ' ToXmlValue. The same value variable is reused for each field in turn.
                Dim value As String = _SignalledLoS.GetXmlText()
                ' An empty string becomes a self-closing element and anything else is wrapped in
                ' tags. For example, "" gives <SignalledLoS/>, and "A" gives
                ' <SignalledLoS>A</SignalledLoS>.
                If value = "" Then
                    writer.Write("<SignalledLoS/>")
                Else
                    writer.Write("<SignalledLoS>" & value & "</SignalledLoS>")
                End If
                ' The same empty-versus-wrapped rule applies to every remaining field, in the
                ' order the children are declared.
                value = _DegreeOfSaturation.ToXmlValue()
                If value = "" Then
                    writer.Write("<DegreeOfSaturation/>")
                Else
                    writer.Write("<DegreeOfSaturation>" & value & "</DegreeOfSaturation>")
                End If
                value = _PracticalReserveCapacity.ToXmlValue()
                If value = "" Then
                    writer.Write("<PracticalReserveCapacity/>")
                Else
                    writer.Write("<PracticalReserveCapacity>" & value & "</PracticalReserveCapacity>")
                End If
                value = _CalculatedFlowEnteringLTS.ToXmlValue()
                If value = "" Then
                    writer.Write("<CalculatedFlowEnteringLTS/>")
                Else
                    writer.Write("<CalculatedFlowEnteringLTS>" & value & "</CalculatedFlowEnteringLTS>")
                End If
                value = _CalculatedSatFlow.ToXmlValue()
                If value = "" Then
                    writer.Write("<CalculatedSatFlow/>")
                Else
                    writer.Write("<CalculatedSatFlow>" & value & "</CalculatedSatFlow>")
                End If
                value = _ActualGreen.ToXmlValue()
                If value = "" Then
                    writer.Write("<ActualGreen/>")
                Else
                    writer.Write("<ActualGreen>" & value & "</ActualGreen>")
                End If
                value = _MeanDelayPerPCU.ToXmlValue()
                If value = "" Then
                    writer.Write("<MeanDelayPerPCU/>")
                Else
                    writer.Write("<MeanDelayPerPCU>" & value & "</MeanDelayPerPCU>")
                End If
                value = _MeanMaxQueue.ToXmlValue()
                If value = "" Then
                    writer.Write("<MeanMaxQueue/>")
                Else
                    writer.Write("<MeanMaxQueue>" & value & "</MeanMaxQueue>")
                End If
                value = _UtilisedStorage.ToXmlValue()
                If value = "" Then
                    writer.Write("<UtilisedStorage/>")
                Else
                    writer.Write("<UtilisedStorage>" & value & "</UtilisedStorage>")
                End If
                value = _WeightedCostOfDelay.ToXmlValue()
                If value = "" Then
                    writer.Write("<WeightedCostOfDelay/>")
                Else
                    writer.Write("<WeightedCostOfDelay>" & value & "</WeightedCostOfDelay>")
                End If
                value = _WeightedCostOfStops.ToXmlValue()
                If value = "" Then
                    writer.Write("<WeightedCostOfStops/>")
                Else
                    writer.Write("<WeightedCostOfStops>" & value & "</WeightedCostOfStops>")
                End If
                value = _PerformanceIndex.ToXmlValue()
                If value = "" Then
                    writer.Write("<PerformanceIndex/>")
                Else
                    writer.Write("<PerformanceIndex>" & value & "</PerformanceIndex>")
                End If
                ' Ends the line that the twelve Write calls built up, so the block always finishes
                ' on a new line.
                writer.WriteLine("</VehicleSummary>")
            End If
        End Sub

        ''' <summary>
        ''' One handler serves all twelve children. Adding a child field means adding it to this
        ''' Handles list as well, or its changes will not be forwarded.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            ' Passes the child's sender and arguments through unchanged, so listeners can tell
            ' which result value changed.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
    End Class
End Namespace
