' Holds the twelve bus vehicle summary results for one BusResults parent, each as a typed field
' object whose schema sits under the parent's VehicleSummary schema element. Change events from
' every field pass through one handler into this object's DataChangedEvent, so listeners higher in
' the hierarchy see each field edit. Merge builds a copy under a new parent in two steps: the
' cloning constructor reuses the schemas, then AddChild copies the values. WriteXml pulls values
' from matching child XML elements, WriteText emits a VehicleSummary element with one child per
' field when the schema is permitted, and Dispose releases the fields and the parent link.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports System.Xml

Namespace TransytResults
Public Class BusVehicleSummary
    Implements IModelObject, IDisposable, TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary

    ''' <summary>
    ''' Every field is declared WithEvents so that the Handles clause on PropogateEvent subscribes
    ''' to it. Assigning a new object to a field moves that subscription to the new object, and
    ''' assigning Nothing removes it.
    ''' </summary>
    Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString '... Signalled LoS
    Private WithEvents _DegreeOfSaturation As DoubleField '... Degree of Saturation
    Private WithEvents _PracticalReserveCapacity As DoubleField '... Practical Reserve Capacity 
    Private WithEvents _CalculatedFlowEnteringLTS As FlowPcuNode '... Calculated Flow Entering (pcu/hr)
    Private WithEvents _CalculatedSatFlow As FlowPcuNode '... Calculated Sat Flow 
    Private WithEvents _ActualGreen As DoubleField '... Actual Greens
    Private WithEvents _MeanDelayPerPCU As VehicleFlowItem '... Mean Delay per PCU (secs)
    Private WithEvents _MeanMaxQueue As ScalarNode '... Mean Max Queue (pcu)
    Private WithEvents _UtilisedStorage As DoubleField '... Utilised Storage 
    Private WithEvents _WeightedCostOfDelay As DoubleField '... Weighted Cost of Delay (\pounds)
    Private WithEvents _WeightedCostOfStops As DoubleField '... Weighted Cost of Stops (\pounds)
    Private WithEvents _PerformanceIndex As DoubleField '... Performance Index

    ''' <summary>
    ''' Raised only by PropogateEvent, which passes on the field that changed as the sender rather
    ''' than this object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Each getter hands back the live field object, so callers read and change values through it.
    ''' After Dispose the getters return Nothing.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property SignalledLoS As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.SignalledLoS
        Get
            Return _SignalledLoS
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property PracticalReserveCapacity As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowEnteringLTS As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CalculatedSatFlow As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property ActualGreen As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU As VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property MeanMaxQueue As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property UtilisedStorage As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.UtilisedStorage
        Get
            Return _UtilisedStorage
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfStops As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfStops
        Get
            Return _WeightedCostOfStops
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property PerformanceIndex As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property

    ''' <summary>
    ''' Delegates with SetDefaults True, so a summary made this way starts with every field
    ''' initialised.
    ''' </summary>
    Public Sub New(parentIn As BusResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(parentIn As BusResults, SetDefaults As Boolean)
        ' The parent must be assigned first because the schema lookup below goes through it; a
        ' Nothing parentIn fails at that lookup.
        m_Parent = parentIn
        m_Schema = m_Parent.Schema.Children("VehicleSummary")

        ' Fields are built in a fixed order that the cloning constructor, Dispose, AddChild and
        ' both writers repeat. A new result field has to be added in each of those places and in
        ' the Handles list of PropogateEvent.
        _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")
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


        ' Passing False skips InitializeFieldValue and leaves the fields as their constructors
        ' made them. That suits callers that fill the values straight away, for example from XML.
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
    ''' Builds an empty twin of itemToClone under a different parent. It shares the same schema
    ''' objects but copies no values, and InitializeFieldValue is never called. Merge relies on
    ''' AddChild afterwards to carry the values over.
    ''' </summary>
    Public Sub New(parentIn As BusResults, itemToClone As BusVehicleSummary)
        m_Parent = parentIn
        ' The schema is taken from the source item rather than looked up through parentIn, so the
        ' copy keeps exactly the schema elements the original used.
        m_Schema = itemToClone.Schema

        _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, itemToClone._SignalledLoS.Schema)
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

#Region " Disposal Code "

    ''' <summary>
    ''' Set once and never cleared. It is the only state Dispose checks, so later calls to Dispose
    ''' do nothing.
    ''' </summary>
    Private m_IsDisposed As Boolean = False

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Standard dispose pattern: with disposing True the owned fields are released. There is no
    ''' finalizer here, so in this class the method is reached only through the public Dispose with
    ''' True.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not m_IsDisposed Then
            If disposing Then

                ' Each field is disposed and then set to Nothing. Because the fields are
                ' WithEvents, setting them to Nothing also unhooks PropogateEvent, and no later
                ' change reaches DataChangedEvent.
                _SignalledLoS.Dispose()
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

                ' Clearing the parent link drops the reference up the hierarchy. After this,
                ' Parent and the IHierarchyNode parent both return Nothing.
                m_Parent = Nothing

            End If
        End If
        ' Set outside both checks, so the object counts as disposed even on a call with disposing
        ' False.
        m_IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the garbage collector that no finalization is needed, since the fields have
        ' already been released.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Parent / Schema / Event Propagation Code "

    ''' <summary>
    ''' Set only by the constructors and cleared by Dispose. Nothing else in this class reassigns
    ''' it.
    ''' </summary>
    Private m_Parent As BusResults

    Public ReadOnly Property Parent As BusResults
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same parent through the interface as IModelObject, so the hierarchy can walk
    ''' upwards without knowing the concrete BusResults type.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Returns a new object and leaves Me unchanged. newParent must be a BusResults, otherwise the
    ''' DirectCast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim typedParent As BusResults = DirectCast(newParent, BusResults)

        ' The cloning constructor copies only the schemas, so right after this line the new child
        ' holds no values.
        Dim newChild As New BusVehicleSummary(typedParent, Me)
        ' AddChild here copies the values from Me into the new child field by field. It does not
        ' attach Me as a node.
        newChild.AddChild(Me)

        Return newChild
    End Function

    ''' <summary>
    ''' ReadOnly, so it can be assigned only in the constructors. It comes from the parent's
    ''' VehicleSummary child or from the item being cloned.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaElement

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

    ''' <summary>
    ''' Copies every field's value from templateItem rather than attaching a new node. templateItem
    ''' must be a BusVehicleSummary, otherwise DirectCast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(templateItem As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Each CopyFrom goes from the template's field into the matching field of this object. Any
        ' change events that CopyFrom raises reach DataChangedEvent through PropogateEvent.
        Dim typedTemplateItem = DirectCast(templateItem, BusVehicleSummary)

        _SignalledLoS.CopyFrom(typedTemplateItem._SignalledLoS)
        _DegreeOfSaturation.CopyFrom(typedTemplateItem._DegreeOfSaturation)
        _PracticalReserveCapacity.CopyFrom(typedTemplateItem._PracticalReserveCapacity)
        _CalculatedFlowEnteringLTS.CopyFrom(typedTemplateItem._CalculatedFlowEnteringLTS)
        _CalculatedSatFlow.CopyFrom(typedTemplateItem._CalculatedSatFlow)
        _ActualGreen.CopyFrom(typedTemplateItem._ActualGreen)
        _MeanDelayPerPCU.CopyFrom(typedTemplateItem._MeanDelayPerPCU)
        _MeanMaxQueue.CopyFrom(typedTemplateItem._MeanMaxQueue)
        _UtilisedStorage.CopyFrom(typedTemplateItem._UtilisedStorage)
        _WeightedCostOfDelay.CopyFrom(typedTemplateItem._WeightedCostOfDelay)
        _WeightedCostOfStops.CopyFrom(typedTemplateItem._WeightedCostOfStops)
        _PerformanceIndex.CopyFrom(typedTemplateItem._PerformanceIndex)
    End Sub

    ''' <summary>
    ''' One handler serves all twelve fields and forwards the sender and arguments unchanged.
    ''' </summary>
    Private Sub PropogateEvent(sender As IHierarchyNode, e As IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

#Region " Schema / Serialisation Code "

    ''' <summary>
    ''' Looks up each field's element by name among the direct children of parentXMLNode and loads
    ''' it into the matching field. SignalledLoS goes through ReadXml, while the other fields use
    ''' LoadFromXml.
    ''' </summary>
    Public Sub WriteXml(parentXMLNode As XmlNode) Implements IModelObject.WriteXml

        ' SelectSingleNode with a bare name matches only a direct child element. If the element is
        ' absent, the field keeps its current value.
        Dim _SignalledLoS_Node As XmlNode = parentXMLNode.SelectSingleNode("SignalledLoS")
        If Not _SignalledLoS_Node Is Nothing Then
            _SignalledLoS.ReadXml(_SignalledLoS_Node)
        End If

        Dim _DegreeOfSaturation_Node As XmlNode = parentXMLNode.SelectSingleNode("DegreeOfSaturation")
        If Not _DegreeOfSaturation_Node Is Nothing Then
            _DegreeOfSaturation.LoadFromXml(_DegreeOfSaturation_Node)
        End If

        Dim _PracticalReserveCapacity_Node As XmlNode = parentXMLNode.SelectSingleNode("PracticalReserveCapacity")
        If Not _PracticalReserveCapacity_Node Is Nothing Then
            _PracticalReserveCapacity.LoadFromXml(_PracticalReserveCapacity_Node)
        End If

        Dim _CalculatedFlowEnteringLTS_Node As XmlNode = parentXMLNode.SelectSingleNode("CalculatedFlowEnteringLTS")
        If Not _CalculatedFlowEnteringLTS_Node Is Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(_CalculatedFlowEnteringLTS_Node)
        End If

        Dim _CalculatedSatFlow_Node As XmlNode = parentXMLNode.SelectSingleNode("CalculatedSatFlow")
        If Not _CalculatedSatFlow_Node Is Nothing Then
            _CalculatedSatFlow.LoadFromXml(_CalculatedSatFlow_Node)
        End If

        Dim _ActualGreen_Node As XmlNode = parentXMLNode.SelectSingleNode("ActualGreen")
        If Not _ActualGreen_Node Is Nothing Then
            _ActualGreen.LoadFromXml(_ActualGreen_Node)
        End If

        Dim _MeanDelayPerPCU_Node As XmlNode = parentXMLNode.SelectSingleNode("MeanDelayPerPCU")
        If Not _MeanDelayPerPCU_Node Is Nothing Then
            _MeanDelayPerPCU.LoadFromXml(_MeanDelayPerPCU_Node)
        End If

        Dim _MeanMaxQueue_Node As XmlNode = parentXMLNode.SelectSingleNode("MeanMaxQueue")
        If Not _MeanMaxQueue_Node Is Nothing Then
            _MeanMaxQueue.LoadFromXml(_MeanMaxQueue_Node)
        End If

        Dim _UtilisedStorage_Node As XmlNode = parentXMLNode.SelectSingleNode("UtilisedStorage")
        If Not _UtilisedStorage_Node Is Nothing Then
            _UtilisedStorage.LoadFromXml(_UtilisedStorage_Node)
        End If

        Dim _WeightedCostOfDelay_Node As XmlNode = parentXMLNode.SelectSingleNode("WeightedCostOfDelay")
        If Not _WeightedCostOfDelay_Node Is Nothing Then
            _WeightedCostOfDelay.LoadFromXml(_WeightedCostOfDelay_Node)
        End If

        Dim _WeightedCostOfStops_Node As XmlNode = parentXMLNode.SelectSingleNode("WeightedCostOfStops")
        If Not _WeightedCostOfStops_Node Is Nothing Then
            _WeightedCostOfStops.LoadFromXml(_WeightedCostOfStops_Node)
        End If

        Dim _PerformanceIndex_Node As XmlNode = parentXMLNode.SelectSingleNode("PerformanceIndex")
        If Not _PerformanceIndex_Node Is Nothing Then
            _PerformanceIndex.LoadFromXml(_PerformanceIndex_Node)
        End If

    End Sub

    ''' <summary>
    ''' Output depends on PermittedTrafficChecker: when the schema is not permitted, nothing at all
    ''' is written, not even an empty VehicleSummary element.
    ''' </summary>
    Public Sub WriteText(streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            ' The opening and closing tags end with line breaks, but the twelve field elements are
            ' written one after another on a single line between them.
            streamWriter.WriteLine("<VehicleSummary>")

            ' SignalledLoS supplies its text through GetXmlText, while every other field uses
            ' ToXmlValue.
            Dim dataToWrite As String = _SignalledLoS.GetXmlText()
            ' An empty value becomes a self-closing element, so every field element appears in the
            ' output even when it has no value. For example, the text 0.85 gives
            ' <SignalledLoS>0.85</SignalledLoS>, and empty text gives <SignalledLoS/>.
            If dataToWrite = "" Then
                streamWriter.Write("<SignalledLoS/>")
            Else
                streamWriter.Write("<SignalledLoS>" & dataToWrite & "</SignalledLoS>")
            End If

            ' Each remaining field follows the same pattern in a fixed order, and the value text
            ' is joined into the element as it stands.
            dataToWrite = _DegreeOfSaturation.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<DegreeOfSaturation/>")
            Else
                streamWriter.Write("<DegreeOfSaturation>" & dataToWrite & "</DegreeOfSaturation>")
            End If

            dataToWrite = _PracticalReserveCapacity.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<PracticalReserveCapacity/>")
            Else
                streamWriter.Write("<PracticalReserveCapacity>" & dataToWrite & "</PracticalReserveCapacity>")
            End If

            dataToWrite = _CalculatedFlowEnteringLTS.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<CalculatedFlowEnteringLTS/>")
            Else
                streamWriter.Write("<CalculatedFlowEnteringLTS>" & dataToWrite & "</CalculatedFlowEnteringLTS>")
            End If

            dataToWrite = _CalculatedSatFlow.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<CalculatedSatFlow/>")
            Else
                streamWriter.Write("<CalculatedSatFlow>" & dataToWrite & "</CalculatedSatFlow>")
            End If

            dataToWrite = _ActualGreen.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<ActualGreen/>")
            Else
                streamWriter.Write("<ActualGreen>" & dataToWrite & "</ActualGreen>")
            End If

            dataToWrite = _MeanDelayPerPCU.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<MeanDelayPerPCU/>")
            Else
                streamWriter.Write("<MeanDelayPerPCU>" & dataToWrite & "</MeanDelayPerPCU>")
            End If

            dataToWrite = _MeanMaxQueue.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<MeanMaxQueue/>")
            Else
                streamWriter.Write("<MeanMaxQueue>" & dataToWrite & "</MeanMaxQueue>")
            End If

            dataToWrite = _UtilisedStorage.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<UtilisedStorage/>")
            Else
                streamWriter.Write("<UtilisedStorage>" & dataToWrite & "</UtilisedStorage>")
            End If

            dataToWrite = _WeightedCostOfDelay.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<WeightedCostOfDelay/>")
            Else
                streamWriter.Write("<WeightedCostOfDelay>" & dataToWrite & "</WeightedCostOfDelay>")
            End If

            dataToWrite = _WeightedCostOfStops.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<WeightedCostOfStops/>")
            Else
                streamWriter.Write("<WeightedCostOfStops>" & dataToWrite & "</WeightedCostOfStops>")
            End If

            dataToWrite = _PerformanceIndex.ToXmlValue()
            If dataToWrite = "" Then
                streamWriter.Write("<PerformanceIndex/>")
            Else
                streamWriter.Write("<PerformanceIndex>" & dataToWrite & "</PerformanceIndex>")
            End If

            ' Closes the element opened above, and only inside the permitted branch, so the
            ' opening and closing tags are always written as a pair.
            streamWriter.WriteLine("</VehicleSummary>")
        End If
    End Sub

#End Region

End Class
End Namespace
