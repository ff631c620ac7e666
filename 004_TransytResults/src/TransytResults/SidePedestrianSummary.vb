' Holds the nine pedestrian result values for one side, each in its own field object, and moves
' them between XML, text output and other copies. The constructors build each field against a
' child schema, either looked up by name under the parent's "PedestrianSummary" schema or reused
' from an existing summary. Merge builds an empty clone and then fills it through AddChild, and
' WriteXml loads values from child elements of an XML node. WriteText writes them out as a
' PedestrianSummary element. Every field's DataChangedEvent is forwarded through this object's own
' event until Dispose releases the fields.
Imports System.Xml
Imports System.IO

Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
''' <summary>
''' Each of the nine fields is declared WithEvents, so the Handles clause on OnChildDataChanged
''' follows whatever object the field currently holds.
''' </summary>
Public Class SidePedestrianSummary
    Implements IDisposable, IModelObject, IResultsPedestrianSummary

    ''' <summary>
    ''' Shortcut for the usual case: it always asks for default values to be set.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read at once to find the
    ''' "PedestrianSummary" child schema.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults, ByVal SetDefaults As Boolean)

        _Parent = parentIn
        _Schema = _Parent.Schema.Children("PedestrianSummary")

        ' The string passed to each field matches the element name that WriteXml looks for and
        ' WriteText writes, so renaming one means renaming all three.
        Me._DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        Me._CalculatedFlowEnteringLTS = New FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        Me._CalculatedSatFlow = New FlowPcuNode(Me, "CalculatedSatFlow")
        Me._ActualGreen = New DoubleField(Me, "ActualGreen")
        Me._MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
        Me._MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        Me._FlowDuringGapAccepting = New FlowPcuNode(Me, "FlowDuringGapAccepting")
        Me._WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
        Me._PerformanceIndex = New DoubleField(Me, "PerformanceIndex")

        ' With SetDefaults False the fields keep whatever their constructors gave them, which
        ' suits callers that load values straight afterwards.
        If SetDefaults Then
            'Set Core Properties to default values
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
    ''' Builds an empty twin of itemToClone: the schema objects are shared, but no values are copied
    ''' (Merge does that in its next step). The parent comes from parentIn, not from itemToClone, so
    ''' the copy can hang under a different SideResults.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults, ByVal itemToClone As SidePedestrianSummary)
        _Parent = parentIn
        _Schema = itemToClone.Schema

        Me._DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        Me._CalculatedFlowEnteringLTS = New FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        Me._CalculatedSatFlow = New FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        Me._ActualGreen = New DoubleField(Me, itemToClone._ActualGreen.Schema)
        Me._MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
        Me._MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        Me._FlowDuringGapAccepting = New FlowPcuNode(Me, itemToClone._FlowDuringGapAccepting.Schema)
        Me._WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        Me._PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)

    End Sub

#Region "Dispose Pattern"

    ''' <summary>
    ''' Once True, further Dispose calls skip all field clean-up, so each field is disposed at most
    ''' once.
    ''' </summary>
    Private _isDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Only the disposing=True path releases the fields. After it runs, every property getter and
    ''' Parent return Nothing, so WriteText, AddChild or WriteXml on a disposed summary will fail on
    ''' a Nothing field.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If (Not Me._isDisposed) Then
            If (disposing) Then
                ' Dispose of other managed resources.
                _DegreeOfSaturation.Dispose()
                ' Setting a WithEvents field to Nothing also detaches OnChildDataChanged from the
                ' old object, so a disposed field can no longer raise events through this summary.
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


                'need to call other items dispose to clear events
                _Parent = Nothing
            End If
        End If
        ' Set outside the disposing check, so a call with disposing False also marks the object as
        ' disposed.
        Me._isDisposed = True
    End Sub

    ' This is our public Dispose method, to be used by the user.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passes True so the managed fields and the parent link are released.
        Me.Dispose(True)

        ' This object will be cleaned up by the Dispose method.
        ' Therefore, you should call GC.SupressFinalize to
        ' take this object off the finalization queue
        ' and prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Clone"

    ''' <summary>
    ''' Clones in two steps: the clone constructor makes fields with the same schemas, then
    ''' AddChild(Me) copies this object's values into them. parentIn must be a SideResults or
    ''' Nothing; Nothing passes DirectCast and gives a copy with no parent.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newTypedParent As SideResults = DirectCast(parentIn, SideResults)
        Dim newItem As New SidePedestrianSummary(newTypedParent, Me)
        ' Me is the source here, so the new item ends up holding the same nine values as this one.
        newItem.AddChild(Me)
        Return newItem
    End Function

    ''' <summary>
    ''' This copies all nine values from sourceObj onto the existing fields and adds no new node.
    ''' sourceObj must be a SidePedestrianSummary, or DirectCast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(ByVal sourceObj As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim sourceTypedObj As SidePedestrianSummary = DirectCast(sourceObj, SidePedestrianSummary)

        Me._DegreeOfSaturation.CopyFrom(sourceTypedObj._DegreeOfSaturation)
        Me._CalculatedFlowEnteringLTS.CopyFrom(sourceTypedObj._CalculatedFlowEnteringLTS)
        Me._CalculatedSatFlow.CopyFrom(sourceTypedObj._CalculatedSatFlow)
        Me._ActualGreen.CopyFrom(sourceTypedObj._ActualGreen)
        Me._MeanDelayPerPCU.CopyFrom(sourceTypedObj._MeanDelayPerPCU)
        Me._MeanMaxQueue.CopyFrom(sourceTypedObj._MeanMaxQueue)
        Me._FlowDuringGapAccepting.CopyFrom(sourceTypedObj._FlowDuringGapAccepting)
        Me._WeightedCostOfDelay.CopyFrom(sourceTypedObj._WeightedCostOfDelay)
        Me._PerformanceIndex.CopyFrom(sourceTypedObj._PerformanceIndex)

    End Sub

#End Region

#Region "Parser Functions"

    ''' <summary>
    ''' Despite its name, this reads: it loads values from xmlNode into the fields and writes
    ''' nothing to the node.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim defaultProperty As System.Xml.XmlNode

        ' A bare name in SelectSingleNode is an XPath relative to xmlNode, so only a direct child
        ' element with that name matches, and only the first one if several exist.
        defaultProperty = xmlNode.SelectSingleNode("DegreeOfSaturation")
        ' A missing element is skipped, so that field keeps its current value instead of being
        ' cleared.
        If Not defaultProperty Is Nothing Then
            Me._DegreeOfSaturation.LoadFromXml(defaultProperty)
        End If

        defaultProperty = xmlNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        If Not defaultProperty Is Nothing Then
            Me._CalculatedFlowEnteringLTS.LoadFromXml(defaultProperty)
        End If

        defaultProperty = xmlNode.SelectSingleNode("CalculatedSatFlow")
        If Not defaultProperty Is Nothing Then
            Me._CalculatedSatFlow.LoadFromXml(defaultProperty)
        End If

        defaultProperty = xmlNode.SelectSingleNode("ActualGreen")
        If Not defaultProperty Is Nothing Then
            Me._ActualGreen.LoadFromXml(defaultProperty)
        End If

        defaultProperty = xmlNode.SelectSingleNode("MeanDelayPerPCU")
        If Not defaultProperty Is Nothing Then
            Me._MeanDelayPerPCU.LoadFromXml(defaultProperty)
        End If

        defaultProperty = xmlNode.SelectSingleNode("MeanMaxQueue")
        If Not defaultProperty Is Nothing Then
            Me._MeanMaxQueue.LoadFromXml(defaultProperty)
        End If

        defaultProperty = xmlNode.SelectSingleNode("FlowDuringGapAccepting")
        If Not defaultProperty Is Nothing Then
            Me._FlowDuringGapAccepting.LoadFromXml(defaultProperty)
        End If

        defaultProperty = xmlNode.SelectSingleNode("WeightedCostOfDelay")
        If Not defaultProperty Is Nothing Then
            Me._WeightedCostOfDelay.LoadFromXml(defaultProperty)
        End If

        defaultProperty = xmlNode.SelectSingleNode("PerformanceIndex")
        If Not defaultProperty Is Nothing Then
            Me._PerformanceIndex.LoadFromXml(defaultProperty)
        End If

    End Sub

    ''' <summary>
    ''' Writes the summary as hand-built XML text: the open and close tags each end their own line,
    ''' while the nine child elements go out on one line between them.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' When the checker rejects this schema, nothing at all is written, not even an empty
        ' PedestrianSummary element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            streamWriter.WriteLine("<PedestrianSummary>")

            Dim valueAsXml As String = _DegreeOfSaturation.ToXmlValue()
            ' An empty value gives a self-closing tag. For example, a DegreeOfSaturation whose
            ' ToXmlValue returns "" is written as "<DegreeOfSaturation/>", and one returning
            ' "0.85" as "<DegreeOfSaturation>0.85</DegreeOfSaturation>".
            If valueAsXml = "" Then
                streamWriter.Write("<DegreeOfSaturation/>")
            Else
                streamWriter.Write("<DegreeOfSaturation>" & valueAsXml & "</DegreeOfSaturation>")
            End If

            valueAsXml = _CalculatedFlowEnteringLTS.ToXmlValue()
            If valueAsXml = "" Then
                streamWriter.Write("<CalculatedFlowEnteringLTS/>")
            Else
                streamWriter.Write("<CalculatedFlowEnteringLTS>" & valueAsXml & "</CalculatedFlowEnteringLTS>")
            End If

            valueAsXml = _CalculatedSatFlow.ToXmlValue()
            If valueAsXml = "" Then
                streamWriter.Write("<CalculatedSatFlow/>")
            Else
                streamWriter.Write("<CalculatedSatFlow>" & valueAsXml & "</CalculatedSatFlow>")
            End If

            valueAsXml = _ActualGreen.ToXmlValue()
            If valueAsXml = "" Then
                streamWriter.Write("<ActualGreen/>")
            Else
                streamWriter.Write("<ActualGreen>" & valueAsXml & "</ActualGreen>")
            End If

            valueAsXml = _MeanDelayPerPCU.ToXmlValue()
            If valueAsXml = "" Then
                streamWriter.Write("<MeanDelayPerPCU/>")
            Else
                streamWriter.Write("<MeanDelayPerPCU>" & valueAsXml & "</MeanDelayPerPCU>")
            End If

            valueAsXml = _MeanMaxQueue.ToXmlValue()
            If valueAsXml = "" Then
                streamWriter.Write("<MeanMaxQueue/>")
            Else
                streamWriter.Write("<MeanMaxQueue>" & valueAsXml & "</MeanMaxQueue>")
            End If

            valueAsXml = _FlowDuringGapAccepting.ToXmlValue()
            If valueAsXml = "" Then
                streamWriter.Write("<FlowDuringGapAccepting/>")
            Else
                streamWriter.Write("<FlowDuringGapAccepting>" & valueAsXml & "</FlowDuringGapAccepting>")
            End If

            valueAsXml = _WeightedCostOfDelay.ToXmlValue()
            If valueAsXml = "" Then
                streamWriter.Write("<WeightedCostOfDelay/>")
            Else
                streamWriter.Write("<WeightedCostOfDelay>" & valueAsXml & "</WeightedCostOfDelay>")
            End If

            valueAsXml = _PerformanceIndex.ToXmlValue()
            If valueAsXml = "" Then
                streamWriter.Write("<PerformanceIndex/>")
            Else
                streamWriter.Write("<PerformanceIndex>" & valueAsXml & "</PerformanceIndex>")
            End If

            streamWriter.WriteLine("</PedestrianSummary>")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Raised only by OnChildDataChanged, so listeners hear about changes to any of the nine fields
    ''' through this one event.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _DegreeOfSaturation.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _FlowDuringGapAccepting.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        ' Forwards the child's own sender and args unchanged, so a listener sees which field
        ' changed, not this summary.
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

    Private _Parent As SideResults
    ''' <summary>
    ''' Typed access to the owning side results. It is set once in a constructor and cleared only by
    ''' Dispose.
    ''' </summary>
    Public ReadOnly Property Parent As SideResults
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Private explicit implementation, so IHierarchyNode callers get the same parent object typed
    ''' as IModelObject without a second public Parent.
    ''' </summary>
    Private ReadOnly Property ImplParent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Assigned only in a constructor, either from the parent's schema tree or shared with the item
    ''' being cloned.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property


    ''' <summary>
    ''' Getters return the field object itself, so a caller that changes its value changes this
    ''' summary directly and triggers the forwarded event.
    ''' </summary>
    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property DegreeOfSaturation As DoubleField Implements IResultsPedestrianSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property


    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property


    Private WithEvents _CalculatedSatFlow As FlowPcuNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements IResultsPedestrianSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property


    Private WithEvents _ActualGreen As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property ActualGreen As DoubleField Implements IResultsPedestrianSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property


    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements IResultsPedestrianSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property


    Private WithEvents _MeanMaxQueue As ScalarNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property MeanMaxQueue As ScalarNode Implements IResultsPedestrianSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property


    Private WithEvents _FlowDuringGapAccepting As FlowPcuNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FlowDuringGapAccepting As FlowPcuNode Implements IResultsPedestrianSummary.FlowDuringGapAccepting
        Get
            Return _FlowDuringGapAccepting
        End Get
    End Property


    Private WithEvents _WeightedCostOfDelay As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements IResultsPedestrianSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property


    ''' <summary>
    ''' When adding a tenth value, give it a WithEvents field like this one and add it to both full
    ''' constructors, Dispose, AddChild, WriteXml, WriteText and the Handles list on
    ''' OnChildDataChanged.
    ''' </summary>
    Private WithEvents _PerformanceIndex As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property PerformanceIndex As DoubleField Implements IResultsPedestrianSummary.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property


End Class
End Namespace
