' Holds one pedestrian summary result made of nine result fields, each a child node created
' against a schema element and owned by a CollectionResults parent. The constructors build the
' fields either by schema name or from another instance's field schemas, and Merge pairs the
' cloning constructor with AddChild to produce a value-for-value copy under a new parent. WriteXml
' pulls values out of matching child elements of an XML node, while WriteText emits the fields as
' tagged text only when the schema is permitted. Change events from every field are funnelled
' through one handler and re-raised as this object's DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
	Public Class PedestrianSummaryResults
		Implements IDisposable, IModelObject, IResultsPedestrianSummary
#Region "Data"

        ''' <summary>
        ''' Single outlet for changes in any of the nine fields; it is raised only from
        ''' OnChildDataChanged, never for changes to this object's own members.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Not ReadOnly because Dispose sets it to Nothing; after disposal Parent and
        ''' HierarchyParent both return Nothing.
        ''' </summary>
        Private _parent As CollectionResults

        ''' <summary>
        ''' Fixed at construction: looked up as the "PedestrianSummary" child of the parent's
        ''' schema, or taken directly from the item being cloned.
        ''' </summary>
        Private ReadOnly _schema As SchemaElement

        Public ReadOnly Property Parent As CollectionResults
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Private interface implementation returning the same _parent as Parent, typed as
        ''' IModelObject for hierarchy-wide callers.
        ''' </summary>
        Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Each field is declared WithEvents so the Handles clause on OnChildDataChanged subscribes
        ''' to it automatically; assigning Nothing to the field in Dispose also detaches that
        ''' handler.
        ''' </summary>
        Private WithEvents _DegreeOfSaturation As DoubleField

        <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation As DoubleField Implements IResultsPedestrianSummary.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property

        Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode

        <CollectionItem(True, False)> Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedFlowEnteringLTS
            Get
                Return _CalculatedFlowEnteringLTS
            End Get
        End Property

        Private WithEvents _CalculatedSatFlow As FlowPcuNode

        <CollectionItem(True, False)> Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedSatFlow
            Get
                Return _CalculatedSatFlow
            End Get
        End Property

        Private WithEvents _ActualGreen As DoubleField

        <CollectionItem(True, False)> Public ReadOnly Property ActualGreen As DoubleField Implements IResultsPedestrianSummary.ActualGreen
            Get
                Return _ActualGreen
            End Get
        End Property

        Private WithEvents _MeanDelayPerPCU As VehicleFlowItem

        <CollectionItem(True, False)> Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements IResultsPedestrianSummary.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        Private WithEvents _MeanMaxQueue As ScalarNode

        <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue As ScalarNode Implements IResultsPedestrianSummary.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property

        Private WithEvents _FlowDuringGapAccepting As FlowPcuNode

        <CollectionItem(True, False)> Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements IResultsPedestrianSummary.FlowDuringGapAccepting
            Get
                Return _FlowDuringGapAccepting
            End Get
        End Property

        Private WithEvents _WeightedCostOfDelay As DoubleField

        <CollectionItem(True, False)> Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements IResultsPedestrianSummary.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        Private WithEvents _PerformanceIndex As DoubleField

        <CollectionItem(True, False)> Public ReadOnly Property PerformanceIndex As DoubleField Implements IResultsPedestrianSummary.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property

        ''' <summary>
        ''' Delegates with SetDefaults set to True, so every field receives its initial value.
        ''' </summary>
        Public Sub New(ByVal parentIn As CollectionResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, since its Schema is read at once. The string passed to
        ''' each field matches the element name that WriteXml looks up and WriteText writes, so
        ''' renaming one without the others breaks the round trip. Passing False skips value
        ''' initialisation, leaving fields as their constructors make them.
        ''' </summary>
        Public Sub New(ByVal parentIn As CollectionResults, ByVal SetDefaults As Boolean)
            _parent = parentIn
            _schema = _parent.Schema.Children("PedestrianSummary")
            _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
            _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
            _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
            _ActualGreen = New DoubleField(Me, "ActualGreen")
            _MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
            _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
            _FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
            _WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
            _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")
            ' Each field is initialised separately, through the same utility call, in declaration
            ' order.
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
        ''' Reuses the schema objects of itemToClone instead of resolving names against parentIn's
        ''' schema, so the copy is built even if the new parent's schema tree differs. No values are
        ''' copied and no defaults are set here; Merge calls AddChild afterwards to transfer the
        ''' values.
        ''' </summary>
        Public Sub New(ByVal parentIn As CollectionResults, ByVal itemToClone As PedestrianSummaryResults)
            _parent = parentIn
            _schema = itemToClone.Schema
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

        ''' <summary>
        ''' Set by Dispose whether or not disposing is True, which lets repeated Dispose calls skip
        ''' the release block.
        ''' </summary>
        Private _isDisposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' When disposing is True, each child field is disposed and then cleared, and the parent
        ''' link is dropped. Any member access that goes through the fields after this returns
        ''' Nothing or fails. With disposing False, only the flag is set and the children stay
        ''' alive.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _isDisposed Then
                If disposing Then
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
                    _parent = Nothing
                End If
            End If
            _isDisposed = True
        End Sub

        ''' <summary>
        ''' Runs the full managed release, then tells the garbage collector not to run finalization
        ''' for this instance.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The cast throws InvalidCastException if itemsParentIn is not a CollectionResults. The
        ''' new object shares this one's field schemas and then takes all nine current values
        ''' through AddChild. The copy is returned while this instance keeps its own values and
        ''' parent.
        ''' </summary>
        Public Function Merge(ByVal itemsParentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim itemsParent As CollectionResults = CType(itemsParentIn, CollectionResults)
            Dim newData As New PedestrianSummaryResults(itemsParent, Me)
            newData.AddChild(Me)
            Return newData
        End Function

        ''' <summary>
        ''' Overwrites each field's value with the source's rather than adding anything, despite the
        ''' interface name; the source must be a PedestrianSummaryResults or the cast throws. The
        ''' fields are copied in the same order they are constructed.
        ''' </summary>
        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim newData As PedestrianSummaryResults = CType(source, PedestrianSummaryResults)
            _DegreeOfSaturation.CopyFrom(newData._DegreeOfSaturation)
            _CalculatedFlowEnteringLTS.CopyFrom(newData._CalculatedFlowEnteringLTS)
            _CalculatedSatFlow.CopyFrom(newData._CalculatedSatFlow)
            _ActualGreen.CopyFrom(newData._ActualGreen)
            _MeanDelayPerPCU.CopyFrom(newData._MeanDelayPerPCU)
            _MeanMaxQueue.CopyFrom(newData._MeanMaxQueue)
            _FlowDuringGapAccepting.CopyFrom(newData._FlowDuringGapAccepting)
            _WeightedCostOfDelay.CopyFrom(newData._WeightedCostOfDelay)
            _PerformanceIndex.CopyFrom(newData._PerformanceIndex)
        End Sub

        ''' <summary>
        ''' Reads values into the fields rather than writing them: each field name is used as a
        ''' relative XPath to find a direct child element of node. A field whose element is absent
        ''' keeps its current value. For example, a node holding only an ActualGreen element updates
        ''' ActualGreen and leaves the other eight untouched.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
            Dim myNode As XmlNode = node.SelectSingleNode("DegreeOfSaturation")
            If myNode IsNot Nothing Then
                _DegreeOfSaturation.LoadFromXml(myNode)
            End If
            myNode = node.SelectSingleNode("CalculatedFlowEnteringLTS")
            If myNode IsNot Nothing Then
                _CalculatedFlowEnteringLTS.LoadFromXml(myNode)
            End If
            myNode = node.SelectSingleNode("CalculatedSatFlow")
            If myNode IsNot Nothing Then
                _CalculatedSatFlow.LoadFromXml(myNode)
            End If
            myNode = node.SelectSingleNode("ActualGreen")
            If myNode IsNot Nothing Then
                _ActualGreen.LoadFromXml(myNode)
            End If
            myNode = node.SelectSingleNode("MeanDelayPerPCU")
            If myNode IsNot Nothing Then
                _MeanDelayPerPCU.LoadFromXml(myNode)
            End If
            myNode = node.SelectSingleNode("MeanMaxQueue")
            If myNode IsNot Nothing Then
                _MeanMaxQueue.LoadFromXml(myNode)
            End If
            myNode = node.SelectSingleNode("FlowDuringGapAccepting")
            If myNode IsNot Nothing Then
                _FlowDuringGapAccepting.LoadFromXml(myNode)
            End If
            myNode = node.SelectSingleNode("WeightedCostOfDelay")
            If myNode IsNot Nothing Then
                _WeightedCostOfDelay.LoadFromXml(myNode)
            End If
            myNode = node.SelectSingleNode("PerformanceIndex")
            If myNode IsNot Nothing Then
                _PerformanceIndex.LoadFromXml(myNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes nothing at all unless PermittedTrafficChecker accepts this object and its schema.
        ''' Otherwise, the opening and closing tags go on their own lines while the nine field
        ''' elements are written back to back on a single line between them. The order of the
        ''' elements matches the order in which WriteXml reads them.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<PedestrianSummary>")
                Dim serialisedValue As String = _DegreeOfSaturation.ToXmlValue()
                ' An empty serialised value becomes a self-closing element such as
                ' <DegreeOfSaturation/>. A value serialised as 0.85 is written as
                ' <DegreeOfSaturation>0.85</DegreeOfSaturation>, with the text inserted exactly as
                ' ToXmlValue returns it.
                If serialisedValue = "" Then
                    writer.Write("<DegreeOfSaturation/>")
                Else
                    writer.Write("<DegreeOfSaturation>" & serialisedValue & "</DegreeOfSaturation>")
                End If
                serialisedValue = _CalculatedFlowEnteringLTS.ToXmlValue()
                If serialisedValue = "" Then
                    writer.Write("<CalculatedFlowEnteringLTS/>")
                Else
                    writer.Write("<CalculatedFlowEnteringLTS>" & serialisedValue & "</CalculatedFlowEnteringLTS>")
                End If
                serialisedValue = _CalculatedSatFlow.ToXmlValue()
                If serialisedValue = "" Then
                    writer.Write("<CalculatedSatFlow/>")
                Else
                    writer.Write("<CalculatedSatFlow>" & serialisedValue & "</CalculatedSatFlow>")
                End If
                serialisedValue = _ActualGreen.ToXmlValue()
                If serialisedValue = "" Then
                    writer.Write("<ActualGreen/>")
                Else
                    writer.Write("<ActualGreen>" & serialisedValue & "</ActualGreen>")
                End If
                serialisedValue = _MeanDelayPerPCU.ToXmlValue()
                If serialisedValue = "" Then
                    writer.Write("<MeanDelayPerPCU/>")
                Else
                    writer.Write("<MeanDelayPerPCU>" & serialisedValue & "</MeanDelayPerPCU>")
                End If
                serialisedValue = _MeanMaxQueue.ToXmlValue()
                If serialisedValue = "" Then
                    writer.Write("<MeanMaxQueue/>")
                Else
                    writer.Write("<MeanMaxQueue>" & serialisedValue & "</MeanMaxQueue>")
                End If
                serialisedValue = _FlowDuringGapAccepting.ToXmlValue()
                If serialisedValue = "" Then
                    writer.Write("<FlowDuringGapAccepting/>")
                Else
                    writer.Write("<FlowDuringGapAccepting>" & serialisedValue & "</FlowDuringGapAccepting>")
                End If
                serialisedValue = _WeightedCostOfDelay.ToXmlValue()
                If serialisedValue = "" Then
                    writer.Write("<WeightedCostOfDelay/>")
                Else
                    writer.Write("<WeightedCostOfDelay>" & serialisedValue & "</WeightedCostOfDelay>")
                End If
                serialisedValue = _PerformanceIndex.ToXmlValue()
                If serialisedValue = "" Then
                    writer.Write("<PerformanceIndex/>")
                Else
                    writer.Write("<PerformanceIndex>" & serialisedValue & "</PerformanceIndex>")
                End If
                ' WriteLine ends the output line, so the next record written to the same stream
                ' starts on a fresh line.
                writer.WriteLine("</PedestrianSummary>")
            End If
        End Sub

        ''' <summary>
        ''' One handler serves all nine fields. It forwards the original sender and arguments
        ''' unchanged, so listeners see the changed child field as the sender rather than this
        ''' object.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal changeArgs As IDataChangeArgs) Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, changeArgs)
        End Sub

    End Class
End Namespace
