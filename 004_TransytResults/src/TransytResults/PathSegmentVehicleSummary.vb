' Holds one vehicle summary record of twelve result fields under a PathSegmentResults parent,
' exposes them read-only and rebroadcasts any change to one of them as this record's own change.
' Values arrive in one of three ways: the standard constructor creates fresh fields and can set
' their defaults, WriteXml loads them from matching child XML elements, and Merge builds a copy
' through the cloning constructor and then fills it with AddChild. WriteText writes the same
' twelve fields out as a VehicleSummary XML fragment, under the same element names WriteXml reads.
' Dispose releases every field and the parent link, after which the fields are Nothing and any
' method that touches them throws NullReferenceException.
Namespace TransytResults
''' <summary>
''' Because the class implements IResultsVehicleSummary, each public field property below also
''' serves as that interface's member. IModelObject and IHierarchyNode supply the contract for
''' parent, schema, merge, persistence and change events.
''' </summary>
Public Class PathSegmentVehicleSummary
    Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary

#Region "Data Change events"

    ''' <summary>
    ''' Declared as the IHierarchyNode event, so anything that subscribes through that interface
    ''' receives changes from any of the twelve fields.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' One handler is wired by Handles to every WithEvents field, and it passes the original
    ''' ChangedItem and args on unchanged, so a listener sees which field changed rather than this
    ''' record. VB attaches it to each field when a constructor assigns that field, and detaches it
    ''' when Dispose sets the field to Nothing.
    ''' </summary>
    Private Sub DataChanged(ByVal ChangedItem As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _SignalledLoS.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent, _CalculatedFlowEnteringLTS.DataChangedEvent, _CalculatedSatFlow.DataChangedEvent, _ActualGreen.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent, _PerformanceIndex.DataChangedEvent
        RaiseEvent DataChangedEvent(ChangedItem, args)
    End Sub

#End Region 'Data Change events

#Region "Parent"
    ''' <summary>
    ''' The owning results object is set once in a constructor and cleared in Dispose, so Parent
    ''' returns Nothing after disposal.
    ''' </summary>
    Private parent_ As PathSegmentResults
    Public ReadOnly Property Parent() As PathSegmentResults
        Get
            Return parent_
        End Get
    End Property

    ''' <summary>
    ''' Private implementation of IHierarchyNode.Parent. It returns the same parent_ as the public
    ''' Parent, typed as IModelObject for callers that walk the hierarchy through the interface.
    ''' </summary>
    Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parent_
        End Get
    End Property
#End Region  'Parent

#Region "Schema"
    ''' <summary>
    ''' Fixed at construction. The standard constructor looks it up under the parent's schema, while
    ''' the cloning constructor reuses the source record's element. WriteText passes it to the
    ''' permission check.
    ''' </summary>
    Private ReadOnly schema_ As SchemaModel.SchemaElement

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return schema_
        End Get
    End Property

#End Region  'Schema

#Region "Properties"

#Region "SignalledLoS"
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on DataChanged can attach to it, and every other
    ''' result field is declared the same way for the same reason.
    ''' </summary>
    Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SignalledLoS() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.SignalledLoS
        Get
            Return _SignalledLoS
        End Get
    End Property
#End Region

#Region "DegreeOfSaturation"
    Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property
#End Region

#Region "PracticalReserveCapacity"
    Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property
#End Region

#Region "CalculatedFlowEnteringLTS"
    ''' <summary>
    ''' The two flow fields are FlowPcuNode rather than DoubleField, and the concrete type decides
    ''' which CopyFrom, LoadFromXml and ToXmlValue run for each field.
    ''' </summary>
    Private WithEvents _CalculatedFlowEnteringLTS As DataTypes.FlowPcuNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculatedFlowEnteringLTS() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedFlowEnteringLTS
        Get
            Return _CalculatedFlowEnteringLTS
        End Get
    End Property
#End Region

#Region "CalculatedSatFlow"
    Private WithEvents _CalculatedSatFlow As DataTypes.FlowPcuNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculatedSatFlow() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.CalculatedSatFlow
        Get
            Return _CalculatedSatFlow
        End Get
    End Property
#End Region

#Region "ActualGreen"
    Private WithEvents _ActualGreen As DataTypes.DoubleField

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ActualGreen() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.ActualGreen
        Get
            Return _ActualGreen
        End Get
    End Property
#End Region

#Region "MeanDelayPerPCU"
    ''' <summary>
    ''' MeanDelayPerPCU is a VehicleFlowItem and MeanMaxQueue is a ScalarNode, so each follows its
    ''' own type's rules for copying, loading and writing text.
    ''' </summary>
    Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU() As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property
#End Region

#Region "MeanMaxQueue"
    Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property
#End Region

#Region "UtilisedStorage"
    Private WithEvents _UtilisedStorage As DataTypes.DoubleField

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UtilisedStorage() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.UtilisedStorage
        Get
            Return _UtilisedStorage
        End Get
    End Property
#End Region

#Region "WeightedCostOfDelay"
    Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property
#End Region

#Region "WeightedCostOfStops"
    Private WithEvents _WeightedCostOfStops As DataTypes.DoubleField

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfStops() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.WeightedCostOfStops
        Get
            Return _WeightedCostOfStops
        End Get
    End Property
#End Region

#Region "PerformanceIndex"
    Private WithEvents _PerformanceIndex As DataTypes.DoubleField

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PerformanceIndex() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsVehicleSummary.PerformanceIndex
        Get
            Return _PerformanceIndex
        End Get
    End Property
#End Region

#End Region  'Properties

#Region "Constructors"

#Region "New Standard"
    ''' <summary>
    ''' Use this overload when a fresh record should start with default values already applied.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentResults)
        Me.New(parentIn, True)
    End Sub
#End Region

#Region "New Standard"
    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read at once to find the VehicleSummary
    ''' child element. When SetDefaults is False, InitializeFieldValue is skipped and each field
    ''' keeps whatever state its own constructor gives it.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentResults, ByVal SetDefaults As Boolean)

        parent_ = parentIn

        ' The key is the same element name WriteText emits, so the record's schema and its text
        ' form share the name VehicleSummary.
        schema_ = parent_.Schema.Children("VehicleSummary")


        'create objects for each item in the schema. Item names match schema names.
        _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")
        ' Each field is created with Me as owner and its schema name. These name strings must
        ' match the schema children and also the element names in WriteXml and WriteText, so
        ' renaming a field means changing all three places.
        _DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
        _PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")
        _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, "CalculatedFlowEnteringLTS")
        _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, "CalculatedSatFlow")
        _ActualGreen = New DataTypes.DoubleField(Me, "ActualGreen")
        _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, "MeanDelayPerPCU")
        _MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
        _UtilisedStorage = New DataTypes.DoubleField(Me, "UtilisedStorage")
        _WeightedCostOfDelay = New DataTypes.DoubleField(Me, "WeightedCostOfDelay")
        _WeightedCostOfStops = New DataTypes.DoubleField(Me, "WeightedCostOfStops")
        _PerformanceIndex = New DataTypes.DoubleField(Me, "PerformanceIndex")

        'Set Default values
        If SetDefaults Then
            ' Runs only after all twelve fields exist. If a field raises DataChangedEvent here,
            ' DataChanged already forwards it, because the WithEvents assignments above attached
            ' the handler.
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SignalledLoS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedFlowEnteringLTS)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedSatFlow)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ActualGreen)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanDelayPerPCU)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfDelay)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WeightedCostOfStops)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
        End If

    End Sub
#End Region

#Region "New Cloning"
    ''' <summary>
    ''' Copies structure, not values: the schema and each field's schema are taken from itemToClone,
    ''' and no defaults are applied. Merge calls AddChild afterwards to copy the values.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentResults, ByVal itemToClone As PathSegmentVehicleSummary)

        parent_ = parentIn

        ' Because the source's schema element is reused, parentIn's schema is never consulted, and
        ' the clone keeps the source's schema even under a different parent.
        schema_ = itemToClone.Schema

        'create objects for each item in the schema. Item names match schema names.
        _SignalledLoS = New Framework.DataModel.Types.MetaString(Me, itemToClone._SignalledLoS.Schema)
        ' Each field's schema is taken from the matching source field rather than looked up by
        ' name, so every new field matches its source field's schema exactly.
        _DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
        _CalculatedFlowEnteringLTS = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedFlowEnteringLTS.Schema)
        _CalculatedSatFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedSatFlow.Schema)
        _ActualGreen = New DataTypes.DoubleField(Me, itemToClone._ActualGreen.Schema)
        _MeanDelayPerPCU = New DataTypes.VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
        _MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _UtilisedStorage = New DataTypes.DoubleField(Me, itemToClone._UtilisedStorage.Schema)
        _WeightedCostOfDelay = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        _WeightedCostOfStops = New DataTypes.DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
        _PerformanceIndex = New DataTypes.DoubleField(Me, itemToClone._PerformanceIndex.Schema)

    End Sub
#End Region

#End Region  'Constructors

#Region "Dispose"

    ''' <summary>
    ''' Read-only to callers, so only Dispose changes it, by setting the backing field _IsDisposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    ''' <summary>
    ''' disposing is True when this is called from Dispose(), and only then are the fields released.
    ''' The disposed flag is set in either case.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

        ' Guards against a second call, which would otherwise call Dispose on fields already set
        ' to Nothing and throw NullReferenceException.
        If Not Me.IsDisposed Then
            If disposing Then
                _SignalledLoS.Dispose()
                ' Setting a WithEvents field to Nothing also unhooks DataChanged from it, so a
                ' disposed record stops forwarding that field's events.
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
                ' After this, both Parent and the interface's Parent return Nothing.
                parent_ = Nothing
            End If

        End If

        ' Set outside the disposing branch, so Dispose(False) also marks the record as disposed
        ' without releasing its fields.
        Me._IsDisposed = True
    End Sub

    ''' <summary>
    ''' Subclasses extend cleanup by overriding Dispose(Boolean), which this entry point reaches
    ''' through virtual dispatch, so this method itself needs no change.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region  'Dispose

#Region "Cloning"
    ''' <summary>
    ''' Returns a new record under parentIn that holds copies of this record's values, and leaves
    ''' this record unchanged. parentIn must be a PathSegmentResults, or the CType throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Works in two steps: the cloning constructor builds fields with matching schemas under
        ' the new parent, and AddChild(Me) then copies this record's values into them.
        Dim newData = New PathSegmentVehicleSummary(CType(parentIn, PathSegmentResults), Me)
        newData.AddChild(Me)
        Return newData
    End Function

    ''' <summary>
    ''' Overwrites every field of this record with the matching field of itemToCloneIn, and nothing
    ''' is appended. itemToCloneIn must be a PathSegmentVehicleSummary, or the CType throws
    ''' InvalidCastException.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCloneIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' The cast comes before any field is touched, so if it throws, this record is left
        ' unchanged.
        Dim itemToClone As PathSegmentVehicleSummary = CType(itemToCloneIn, PathSegmentVehicleSummary)

        ' Copies run in declaration order. If one CopyFrom throws, the fields before it are
        ' already overwritten and the fields after it keep their old values.
        _SignalledLoS.CopyFrom(itemToClone._SignalledLoS)

        _DegreeOfSaturation.CopyFrom(itemToClone._DegreeOfSaturation)

        _PracticalReserveCapacity.CopyFrom(itemToClone._PracticalReserveCapacity)

        _CalculatedFlowEnteringLTS.CopyFrom(itemToClone._CalculatedFlowEnteringLTS)

        _CalculatedSatFlow.CopyFrom(itemToClone._CalculatedSatFlow)

        _ActualGreen.CopyFrom(itemToClone._ActualGreen)

        _MeanDelayPerPCU.CopyFrom(itemToClone._MeanDelayPerPCU)

        _MeanMaxQueue.CopyFrom(itemToClone._MeanMaxQueue)

        _UtilisedStorage.CopyFrom(itemToClone._UtilisedStorage)

        _WeightedCostOfDelay.CopyFrom(itemToClone._WeightedCostOfDelay)

        _WeightedCostOfStops.CopyFrom(itemToClone._WeightedCostOfStops)

        _PerformanceIndex.CopyFrom(itemToClone._PerformanceIndex)

    End Sub
#End Region  'Cloning

#Region "Persistence"

    ''' <summary>
    ''' Reads rather than writes: each field is loaded from the direct child element of node that
    ''' has the same name. A missing child leaves that field's current value untouched, so a partial
    ''' node updates only the fields it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        Dim childNode As System.Xml.XmlNode
        ' A bare name in SelectSingleNode is an XPath child step, so only direct children of node
        ' match, and the first match is used if the name repeats.
        childNode = node.SelectSingleNode("SignalledLoS")
        If childNode IsNot Nothing Then
            ' SignalledLoS is a MetaString and loads through ReadXml, while the other fields use
            ' LoadFromXml.
            _SignalledLoS.ReadXml(childNode)
        End If

        childNode = node.SelectSingleNode("DegreeOfSaturation")
        If childNode IsNot Nothing Then
            _DegreeOfSaturation.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("PracticalReserveCapacity")
        If childNode IsNot Nothing Then
            _PracticalReserveCapacity.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("CalculatedFlowEnteringLTS")
        If childNode IsNot Nothing Then
            _CalculatedFlowEnteringLTS.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("CalculatedSatFlow")
        If childNode IsNot Nothing Then
            _CalculatedSatFlow.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("ActualGreen")
        If childNode IsNot Nothing Then
            _ActualGreen.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("MeanDelayPerPCU")
        If childNode IsNot Nothing Then
            _MeanDelayPerPCU.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("MeanMaxQueue")
        If childNode IsNot Nothing Then
            _MeanMaxQueue.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("UtilisedStorage")
        If childNode IsNot Nothing Then
            _UtilisedStorage.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("WeightedCostOfDelay")
        If childNode IsNot Nothing Then
            _WeightedCostOfDelay.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("WeightedCostOfStops")
        If childNode IsNot Nothing Then
            _WeightedCostOfStops.LoadFromXml(childNode)
        End If

        childNode = node.SelectSingleNode("PerformanceIndex")
        If childNode IsNot Nothing Then
            _PerformanceIndex.LoadFromXml(childNode)
        End If

    End Sub

    Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' If the permission check rejects this record's schema, nothing at all is written, not
        ' even the VehicleSummary element, so the output simply omits this record.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, schema_) Then Return

        ' Only the opening and closing tags end with a line break; the twelve field elements are
        ' written one after another on a single line between them.
        streamWriter.WriteLine("<VehicleSummary>")

        Dim childPersistence As String
        ' SignalledLoS gets its text from GetXmlText, while the other fields use ToXmlValue. The
        ' returned text goes between the tags exactly as given.
        childPersistence = _SignalledLoS.GetXmlText()
        ' An empty string becomes a self-closing element, and every field below follows the same
        ' rule. The element names match those WriteXml looks up, so the output can be read back
        ' in.
        If childPersistence = "" Then
            streamWriter.Write("<SignalledLoS/>")
        Else
            streamWriter.Write("<SignalledLoS>" & childPersistence & "</SignalledLoS>")
        End If

        childPersistence = _DegreeOfSaturation.ToXmlValue()
        ' For example, if ToXmlValue returns "0.85" the output is
        ' <DegreeOfSaturation>0.85</DegreeOfSaturation>, and if it returns "" the output is
        ' <DegreeOfSaturation/>.
        If childPersistence = "" Then
            streamWriter.Write("<DegreeOfSaturation/>")
        Else
            streamWriter.Write("<DegreeOfSaturation>" & childPersistence & "</DegreeOfSaturation>")
        End If

        childPersistence = _PracticalReserveCapacity.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<PracticalReserveCapacity/>")
        Else
            streamWriter.Write("<PracticalReserveCapacity>" & childPersistence & "</PracticalReserveCapacity>")
        End If

        childPersistence = _CalculatedFlowEnteringLTS.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<CalculatedFlowEnteringLTS/>")
        Else
            streamWriter.Write("<CalculatedFlowEnteringLTS>" & childPersistence & "</CalculatedFlowEnteringLTS>")
        End If

        childPersistence = _CalculatedSatFlow.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<CalculatedSatFlow/>")
        Else
            streamWriter.Write("<CalculatedSatFlow>" & childPersistence & "</CalculatedSatFlow>")
        End If

        childPersistence = _ActualGreen.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<ActualGreen/>")
        Else
            streamWriter.Write("<ActualGreen>" & childPersistence & "</ActualGreen>")
        End If

        childPersistence = _MeanDelayPerPCU.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<MeanDelayPerPCU/>")
        Else
            streamWriter.Write("<MeanDelayPerPCU>" & childPersistence & "</MeanDelayPerPCU>")
        End If

        childPersistence = _MeanMaxQueue.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<MeanMaxQueue/>")
        Else
            streamWriter.Write("<MeanMaxQueue>" & childPersistence & "</MeanMaxQueue>")
        End If

        childPersistence = _UtilisedStorage.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<UtilisedStorage/>")
        Else
            streamWriter.Write("<UtilisedStorage>" & childPersistence & "</UtilisedStorage>")
        End If

        childPersistence = _WeightedCostOfDelay.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<WeightedCostOfDelay/>")
        Else
            streamWriter.Write("<WeightedCostOfDelay>" & childPersistence & "</WeightedCostOfDelay>")
        End If

        childPersistence = _WeightedCostOfStops.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<WeightedCostOfStops/>")
        Else
            streamWriter.Write("<WeightedCostOfStops>" & childPersistence & "</WeightedCostOfStops>")
        End If

        childPersistence = _PerformanceIndex.ToXmlValue()
        If childPersistence = "" Then
            streamWriter.Write("<PerformanceIndex/>")
        Else
            streamWriter.Write("<PerformanceIndex>" & childPersistence & "</PerformanceIndex>")
        End If

        ' The closing tag is written only when the opening tag was, so the fragment stays
        ' balanced.
        streamWriter.WriteLine("</VehicleSummary>")
    End Sub

#End Region  'Persistence

End Class
End Namespace
