' Holds nine result values for an entry link's pedestrian summary, creating each as a child node
' owned by this object and bound to the parent's "PedestrianSummary" schema. Merge builds an empty
' twin with the clone constructor, which shares this object's schemas, and then fills it through
' AddChild, which copies the values field by field. WriteXml reads values in from matching child
' elements of an XML node, while WriteText writes them out as element text when the schema is
' permitted. A change event from any field is passed up through this object's own
' DataChangedEvent, and Dispose releases all nine fields and the parent link.
Option Strict Off
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
    ''' <summary>
    ''' Pedestrian summary results under a EntryLinkResults: nine result fields, each raising
    ''' DataChanged through this object, with cloning, copying, XML reading and XML text output.
    ''' </summary>
    Public Class EntryLinkPedestrianSummary
        Implements IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary

        ''' <summary>
        ''' Owning results object; set by every constructor and cleared to Nothing when Dispose runs
        ''' with disposing True.
        ''' </summary>
        Private _parent As EntryLinkResults
        ''' <summary>
        ''' Set once in a constructor, either looked up from the parent's schema or taken from the
        ''' object being cloned.
        ''' </summary>
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' The nine fields are declared WithEvents so the Handles clause on OnChildDataChanged can
        ''' subscribe to their DataChangedEvent; replacing a field by assignment moves the
        ''' subscription to the new instance.
        ''' </summary>
        Private WithEvents _DegreeOfSaturation As DoubleField
        Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
        Private WithEvents _CalculatedSatFlow As FlowPcuNode
        Private WithEvents _ActualGreen As DoubleField
        Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
        Private WithEvents _MeanMaxQueue As ScalarNode
        Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
        Private WithEvents _WeightedCostOfDelay As DoubleField
        Private WithEvents _PerformanceIndex As DoubleField
        ''' <summary>
        ''' Set to True at the end of every Dispose(Boolean) call, whichever value disposing has.
        ''' </summary>
        Private _isDisposed As Boolean

        ''' <summary>
        ''' Raised only from OnChildDataChanged, so it fires once for each change reported by any of
        ''' the nine fields.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As EntryLinkResults
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent through the interface, typed as IModelObject, so hierarchy code
        ''' can walk upward without knowing the concrete parent type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturation As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedFlowEnteringLTS
            Get
                Return _CalculatedFlowEnteringLTS
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.CalculatedSatFlow
            Get
                Return _CalculatedSatFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property ActualGreen As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.ActualGreen
            Get
                Return _ActualGreen
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanDelayPerPCU
            Get
                Return _MeanDelayPerPCU
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueue As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.FlowDuringGapAccepting
            Get
                Return _FlowDuringGapAccepting
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.WeightedCostOfDelay
            Get
                Return _WeightedCostOfDelay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PerformanceIndex As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsPedestrianSummary.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property

        ''' <summary>
        ''' Passes True for SetDefaults, so each field is also given to InitializeFieldValue.
        ''' </summary>
        Public Sub New(parentIn As EntryLinkResults)
            Me.New(parentIn, True)
        End Sub

        Public Sub New(parentIn As EntryLinkResults, SetDefaults As Boolean)
            _parent = parentIn
            ' Looks up the child schema by the fixed key "PedestrianSummary"; the parent must
            ' already have a schema, or the call fails before any field is created.
            _schema = _parent.Schema.Children("PedestrianSummary")
            ' Each field is created with this object as owner and its element name, which is the
            ' same name WriteXml and WriteText use for that field.
            _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
            _CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
            _CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
            _ActualGreen = New DoubleField(Me, "ActualGreen")
            _MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
            _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
            _FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
            _WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
            _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")
            ' When SetDefaults is False, InitializeFieldValue is skipped and the fields keep
            ' whatever their constructors set.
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
        ''' Creates fields with the schemas of itemToClone's fields but copies no values and runs no
        ''' initialisation; Merge follows it with AddChild to bring the values across.
        ''' </summary>
        Public Sub New(parentIn As EntryLinkResults, itemToClone As EntryLinkPedestrianSummary)
            _parent = parentIn
            ' Reuses the clone source's schema instead of looking one up from parentIn, so the
            ' copy keeps the source's schema even if parentIn's schema differs.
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

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' The Not _isDisposed guard makes a second call do nothing; with disposing False the
        ''' fields and parent are left in place, but the object is still marked disposed.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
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
                    ' Dropping the parent reference means Parent and IHierarchyNode_Parent return
                    ' Nothing after disposal.
                    _parent = Nothing
                End If
            End If
            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the runtime not to run a finalizer for this object, since the managed fields
            ' have already been released.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Builds a copy under newParent and then copies this object's values into it; this object
        ''' is left unchanged. newParent must be a EntryLinkResults, or DirectCast throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentSection As EntryLinkResults = DirectCast(newParent, EntryLinkResults)
            ' The clone constructor supplies the same field types and schemas, so the CopyFrom
            ' calls in AddChild pair each field with its counterpart.
            Dim copy As New EntryLinkPedestrianSummary(parentSection, Me)
            copy.AddChild(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Overwrites every field with the matching field of source rather than adding to it.
        ''' source must be a EntryLinkPedestrianSummary, or DirectCast throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Each field is copied in declaration order; any DataChangedEvent raised by a copy
            ' goes up through OnChildDataChanged on the receiving object.
            Dim other As EntryLinkPedestrianSummary = DirectCast(source, EntryLinkPedestrianSummary)
            _DegreeOfSaturation.CopyFrom(other._DegreeOfSaturation)
            _CalculatedFlowEnteringLTS.CopyFrom(other._CalculatedFlowEnteringLTS)
            _CalculatedSatFlow.CopyFrom(other._CalculatedSatFlow)
            _ActualGreen.CopyFrom(other._ActualGreen)
            _MeanDelayPerPCU.CopyFrom(other._MeanDelayPerPCU)
            _MeanMaxQueue.CopyFrom(other._MeanMaxQueue)
            _FlowDuringGapAccepting.CopyFrom(other._FlowDuringGapAccepting)
            _WeightedCostOfDelay.CopyFrom(other._WeightedCostOfDelay)
            _PerformanceIndex.CopyFrom(other._PerformanceIndex)
        End Sub

        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            ' SelectSingleNode takes the first child element with this name under node; when it is
            ' absent the field keeps its current value rather than being reset.
            Dim degreeNode As XmlNode = node.SelectSingleNode("DegreeOfSaturation")
            ' The same find-then-load pattern repeats for all nine fields, so a partial XML node
            ' updates only the fields it contains.
            If degreeNode IsNot Nothing Then
                _DegreeOfSaturation.LoadFromXml(degreeNode)
            End If
            Dim flowEnteringNode As XmlNode = node.SelectSingleNode("CalculatedFlowEnteringLTS")
            If flowEnteringNode IsNot Nothing Then
                _CalculatedFlowEnteringLTS.LoadFromXml(flowEnteringNode)
            End If
            Dim satFlowNode As XmlNode = node.SelectSingleNode("CalculatedSatFlow")
            If satFlowNode IsNot Nothing Then
                _CalculatedSatFlow.LoadFromXml(satFlowNode)
            End If
            Dim greenNode As XmlNode = node.SelectSingleNode("ActualGreen")
            If greenNode IsNot Nothing Then
                _ActualGreen.LoadFromXml(greenNode)
            End If
            Dim delayNode As XmlNode = node.SelectSingleNode("MeanDelayPerPCU")
            If delayNode IsNot Nothing Then
                _MeanDelayPerPCU.LoadFromXml(delayNode)
            End If
            Dim queueNode As XmlNode = node.SelectSingleNode("MeanMaxQueue")
            If queueNode IsNot Nothing Then
                _MeanMaxQueue.LoadFromXml(queueNode)
            End If
            Dim gapNode As XmlNode = node.SelectSingleNode("FlowDuringGapAccepting")
            If gapNode IsNot Nothing Then
                _FlowDuringGapAccepting.LoadFromXml(gapNode)
            End If
            Dim costNode As XmlNode = node.SelectSingleNode("WeightedCostOfDelay")
            If costNode IsNot Nothing Then
                _WeightedCostOfDelay.LoadFromXml(costNode)
            End If
            Dim indexNode As XmlNode = node.SelectSingleNode("PerformanceIndex")
            If indexNode IsNot Nothing Then
                _PerformanceIndex.LoadFromXml(indexNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes one PedestrianSummary block, with the opening and closing tags on their own lines
        ''' and the nine field elements written together on one line between them.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted for this object, nothing at all is written, not
            ' even the empty wrapper element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<PedestrianSummary>")
                ' An empty ToXmlValue result gives a self-closing element; for example "0.85" is
                ' written as <DegreeOfSaturation>0.85</DegreeOfSaturation> and "" as
                ' <DegreeOfSaturation/>.
                Dim value As String = _DegreeOfSaturation.ToXmlValue()
                If value = "" Then
                    writer.Write("<DegreeOfSaturation/>")
                Else
                    writer.Write("<DegreeOfSaturation>" & value & "</DegreeOfSaturation>")
                End If
                ' The same variable is reused for each field, and every field goes through the
                ' same empty-or-wrapped choice in the order declared above.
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
                value = _FlowDuringGapAccepting.ToXmlValue()
                If value = "" Then
                    writer.Write("<FlowDuringGapAccepting/>")
                Else
                    writer.Write("<FlowDuringGapAccepting>" & value & "</FlowDuringGapAccepting>")
                End If
                value = _WeightedCostOfDelay.ToXmlValue()
                If value = "" Then
                    writer.Write("<WeightedCostOfDelay/>")
                Else
                    writer.Write("<WeightedCostOfDelay>" & value & "</WeightedCostOfDelay>")
                End If
                value = _PerformanceIndex.ToXmlValue()
                If value = "" Then
                    writer.Write("<PerformanceIndex/>")
                Else
                    writer.Write("<PerformanceIndex>" & value & "</PerformanceIndex>")
                End If
                ' WriteLine ends the line of field elements as well as closing the block, so the
                ' next writer output starts on a fresh line.
                writer.WriteLine("</PedestrianSummary>")
            End If
        End Sub

        ''' <summary>
        ''' The sender is forwarded unchanged, so listeners receive the field that changed rather
        ''' than this summary object.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _PerformanceIndex.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
    End Class
End Namespace
