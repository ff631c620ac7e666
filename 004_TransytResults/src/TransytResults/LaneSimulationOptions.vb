' Holds an options section's lane simulation settings as a fixed set of eighteen typed child
' fields, each tied to a schema element, and moves them between the model, an XML node and a text
' stream. A constructor resolves the schema from the parent and builds every field, optionally
' seeding all but the result-set field with defaults. The cloning constructor only rebuilds fields
' on the source's schemas, and Merge then fills them through AddChild. WriteXml pulls values in
' from child elements of a given XML node, while WriteText emits the same element names as text,
' but only when the schema is permitted. Each field's change event is relayed upward, and Dispose
' tears the fields down and drops the parent link.
Imports System.Xml

Namespace TransytResults
''' <summary>
''' Model node for one lane simulation options block. It implements Core.IModelObject so the
''' hierarchy can merge, load, write and dispose it like other nodes, and it disposes every field it
''' creates.
''' </summary>
Public Class LaneSimulationOptions
    Implements IDisposable, Core.IModelObject

#Region " Events "

    ''' <summary>
    ''' Declared to satisfy Core.IHierarchyNode. It fires only from OnChildDataChanged and never
    ''' directly from this class's own methods.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

#End Region 'Events

#Region " Parent "

    ' Returns the Parent object
    Public ReadOnly Property Parent() As OptionsSection
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Private implementation of the interface's Parent, so callers holding only the interface get
    ''' the same object as the public typed Parent without a second public member.
    ''' </summary>
    Private ReadOnly Property ParentNode() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Set once by a constructor and cleared to Nothing by Dispose, so Parent and ParentNode both
    ''' return Nothing after disposal.
    ''' </summary>
    Private _Parent As OptionsSection

#End Region 'Parent

#Region " Schema "

    ' Returns the corresponding schema of Node
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
    ''' <summary>
    ''' Assigned only in a constructor: either looked up by name under the parent's schema, or taken
    ''' from the object being cloned.
    ''' </summary>
    Private ReadOnly _Schema As SchemaModel.SchemaElement

#End Region 'Schema

#Region " Variable Declarations "
#Region " Intrinsic Variables "

    ' The Intrinsic object(s)
    Private WithEvents _CriteriaType As CriteriaTypeOption
    ' The Text object(s)
    Private WithEvents _StopCriteria As DataTypes.DoubleField
    ''' <summary>
    ''' Fields are declared WithEvents so the Handles clause on OnChildDataChanged is attached
    ''' whenever an instance is assigned and detached when the field is set to Nothing.
    ''' </summary>
    Private WithEvents _StopCriteriaTime As DataTypes.IntNode
    Private WithEvents _StopCriteriaNumberOfTrials As DataTypes.IntNode
    Private WithEvents _RandomSeed As DataTypes.IntNode
    Private WithEvents _ResultsRefreshSpeed As DataTypes.IntNode
    Private WithEvents _IndividualVehicleAnimationNumberOfTrials As DataTypes.IntNode
    Private WithEvents _AverageAnimationCaptureInterval As DataTypes.IntNode
    ' The Boolean object(s)
    Private WithEvents _UseCrossingsQuickResponse As DataTypes.BoolDataItem
    ''' <summary>
    ''' Kept as a separate field from UseCrossingsQuickResponse. Neither reads the other anywhere in
    ''' this class, so both are loaded, copied and written independently.
    ''' </summary>
    Private WithEvents _UseCrossingsQuickResponseV2 As DataTypes.BoolDataItem
    ''' <summary>
    ''' DoFlowSampling and FlowSamplingMovements are separate fields, and no code in this class ties
    ''' one to the other.
    ''' </summary>
    Private WithEvents _DoFlowSampling As DataTypes.BoolDataItem
    Private WithEvents _UniformVehicleGeneration As DataTypes.BoolDataItem
    ' The MetaData object(s)
    Private WithEvents _FlowSamplingMovements As Framework.DataModel.Types.MetaCSV
    ' The Boolean2 object(s)
    Private WithEvents _SuppressAutomaticLaneCreation As DataTypes.BoolDataItem
    ''' <summary>
    ''' The three LastRun fields and ResultSetDataGroup are loaded and written after the other
    ''' fields. ResultSetDataGroup alone gets no default value and is merged with AddChild rather
    ''' than CopyFrom.
    ''' </summary>
    Private WithEvents _LastRunRandomSeed As DataTypes.IntNode
    Private WithEvents _LastRunNumberOfTrials As DataTypes.IntNode
    Private WithEvents _LastRunTimeTaken As DataTypes.DoubleField
    ''' <summary>
    ''' The only field whose copy uses AddChild, whose text comes from GetXmlText and which the
    ''' defaulting constructor leaves uninitialized.
    ''' </summary>
    Private WithEvents _ResultSetDataGroup As DataTypes.ResultSetField
#End Region 'Intrinsic Variables

#End Region 'Variable Declarations
#Region " Properties "

    ' Return the Intrinsic object(s)
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CriteriaType() As CriteriaTypeOption
        Get
            ' Returns the live field instance itself. Callers change values through it, and any
            ' DataChangedEvent it raises is relayed by OnChildDataChanged.
            Return Me._CriteriaType
        End Get
    End Property
    ' Return the Text object(s)
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property StopCriteria() As DataTypes.DoubleField
        Get
            ' StopCriteria is a DoubleField and is written with ToXmlValue, not with the SaveToXml
            ' used for the integer fields.
            Return Me._StopCriteria
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property StopCriteriaTime() As DataTypes.IntNode
        Get
            Return Me._StopCriteriaTime
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property StopCriteriaNumberOfTrials() As DataTypes.IntNode
        Get
            Return Me._StopCriteriaNumberOfTrials
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property RandomSeed() As DataTypes.IntNode
        Get
            ' RandomSeed is the setting, while LastRunRandomSeed further down is a separate field;
            ' this class never copies one into the other.
            Return Me._RandomSeed
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ResultsRefreshSpeed() As DataTypes.IntNode
        Get
            Return Me._ResultsRefreshSpeed
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property IndividualVehicleAnimationNumberOfTrials() As DataTypes.IntNode
        Get
            Return Me._IndividualVehicleAnimationNumberOfTrials
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AverageAnimationCaptureInterval() As DataTypes.IntNode
        Get
            Return Me._AverageAnimationCaptureInterval
        End Get
    End Property
    ' Return the Boolean object(s)
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UseCrossingsQuickResponse() As DataTypes.BoolDataItem
        Get
            Return Me._UseCrossingsQuickResponse
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UseCrossingsQuickResponseV2() As DataTypes.BoolDataItem
        Get
            Return Me._UseCrossingsQuickResponseV2
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DoFlowSampling() As DataTypes.BoolDataItem
        Get
            Return Me._DoFlowSampling
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UniformVehicleGeneration() As DataTypes.BoolDataItem
        Get
            Return Me._UniformVehicleGeneration
        End Get
    End Property
    ' Return the MetaData object(s)
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlowSamplingMovements() As Framework.DataModel.Types.MetaCSV
        Get
            Return Me._FlowSamplingMovements
        End Get
    End Property
    ' Return the Boolean2 object(s)
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property SuppressAutomaticLaneCreation() As DataTypes.BoolDataItem
        Get
            Return Me._SuppressAutomaticLaneCreation
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property LastRunRandomSeed() As DataTypes.IntNode
        Get
            Return Me._LastRunRandomSeed
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property LastRunNumberOfTrials() As DataTypes.IntNode
        Get
            ' LastRunNumberOfTrials and StopCriteriaNumberOfTrials are also independent fields
            ' with no link made here.
            Return Me._LastRunNumberOfTrials
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property LastRunTimeTaken() As DataTypes.DoubleField
        Get
            Return Me._LastRunTimeTaken
        End Get
    End Property
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ResultSetDataGroup() As DataTypes.ResultSetField
        Get
            ' Every accessor returns Nothing after Dispose, because Dispose clears all fields.
            Return Me._ResultSetDataGroup
        End Get
    End Property

#End Region 'Properties
#Region " Constructors "

    ''' <summary>
    ''' Convenience overload that always applies the schema defaults.
    ''' </summary>
    Public Sub New(ByVal parentIn As OptionsSection)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is resolved before any field is built with this node as its owner.
    ''' </summary>
    Public Sub New(ByVal parentIn As OptionsSection, SetDefaults As Boolean)
        Me._Parent = parentIn
        ' parentIn must not be Nothing, since its Schema is read here before any field exists.
        Me._Schema = Me._Parent.Schema.Children.Item("LaneSimulationOptions")
        ' Instantiate the object
        Me._CriteriaType = New CriteriaTypeOption(Me, "CriteriaType")
        ' Each field is passed this node and its name. The same names are the element names that
        ' WriteXml selects and WriteText emits, so renaming one here alone would break the round
        ' trip.
        Me._StopCriteria = New DataTypes.DoubleField(Me, "StopCriteria")
        Me._StopCriteriaTime = New DataTypes.IntNode(Me, "StopCriteriaTime")
        Me._StopCriteriaNumberOfTrials = New DataTypes.IntNode(Me, "StopCriteriaNumberOfTrials")
        Me._RandomSeed = New DataTypes.IntNode(Me, "RandomSeed")
        Me._ResultsRefreshSpeed = New DataTypes.IntNode(Me, "ResultsRefreshSpeed")
        Me._IndividualVehicleAnimationNumberOfTrials = New DataTypes.IntNode(Me, "IndividualVehicleAnimationNumberOfTrials")
        Me._AverageAnimationCaptureInterval = New DataTypes.IntNode(Me, "AverageAnimationCaptureInterval")
        Me._UseCrossingsQuickResponse = New DataTypes.BoolDataItem(Me, "UseCrossingsQuickResponse")
        Me._UseCrossingsQuickResponseV2 = New DataTypes.BoolDataItem(Me, "UseCrossingsQuickResponseV2")
        Me._DoFlowSampling = New DataTypes.BoolDataItem(Me, "DoFlowSampling")
        Me._UniformVehicleGeneration = New DataTypes.BoolDataItem(Me, "UniformVehicleGeneration")
        Me._FlowSamplingMovements = New Framework.DataModel.Types.MetaCSV(Me, "FlowSamplingMovements")
        Me._SuppressAutomaticLaneCreation = New DataTypes.BoolDataItem(Me, "SuppressAutomaticLaneCreation")
        Me._LastRunRandomSeed = New DataTypes.IntNode(Me, "LastRunRandomSeed")
        Me._LastRunNumberOfTrials = New DataTypes.IntNode(Me, "LastRunNumberOfTrials")
        Me._LastRunTimeTaken = New DataTypes.DoubleField(Me, "LastRunTimeTaken")
        ' Created like the others but not passed to InitializeFieldValue below, so its starting
        ' content is whatever its own constructor leaves.
        Me._ResultSetDataGroup = New DataTypes.ResultSetField(Me, "ResultSetDataGroup")
        ' With SetDefaults False the fields keep the state their constructors give them, and
        ' values then come only from a later load or copy.
        If SetDefaults Then
            ' Each call applies the default for one field. Seventeen of the eighteen fields are
            ' initialized, in declaration order.
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CriteriaType)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StopCriteria)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StopCriteriaTime)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StopCriteriaNumberOfTrials)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RandomSeed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ResultsRefreshSpeed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._IndividualVehicleAnimationNumberOfTrials)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AverageAnimationCaptureInterval)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UseCrossingsQuickResponse)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UseCrossingsQuickResponseV2)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DoFlowSampling)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UniformVehicleGeneration)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlowSamplingMovements)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SuppressAutomaticLaneCreation)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LastRunRandomSeed)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LastRunNumberOfTrials)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LastRunTimeTaken)
        End If
    End Sub
    ''' <summary>
    ''' Cloning constructor. It reuses the source's schema objects for this node and each field but
    ''' copies no values; Merge follows it with AddChild to bring the values across. itemToClone
    ''' must be a live, undisposed instance, because each of its fields' Schema is read.
    ''' </summary>
    Public Sub New(ByVal parentIn As OptionsSection, ByVal itemToClone As LaneSimulationOptions)
        Me._Parent = parentIn
        ' The schema is taken from the source rather than looked up under parentIn, so parentIn's
        ' schema is not consulted here.
        Me._Schema = itemToClone.Schema
        ' Instantiate the object
        Me._CriteriaType = New CriteriaTypeOption(Me, itemToClone._CriteriaType.Schema)
        ' Fields receive the source field's Schema instead of a name, so no name lookup takes
        ' place.
        Me._StopCriteria = New DataTypes.DoubleField(Me, itemToClone._StopCriteria.Schema)
        Me._StopCriteriaTime = New DataTypes.IntNode(Me, itemToClone._StopCriteriaTime.Schema)
        Me._StopCriteriaNumberOfTrials = New DataTypes.IntNode(Me, itemToClone._StopCriteriaNumberOfTrials.Schema)
        Me._RandomSeed = New DataTypes.IntNode(Me, itemToClone._RandomSeed.Schema)
        Me._ResultsRefreshSpeed = New DataTypes.IntNode(Me, itemToClone._ResultsRefreshSpeed.Schema)
        Me._IndividualVehicleAnimationNumberOfTrials = New DataTypes.IntNode(Me, itemToClone._IndividualVehicleAnimationNumberOfTrials.Schema)
        Me._AverageAnimationCaptureInterval = New DataTypes.IntNode(Me, itemToClone._AverageAnimationCaptureInterval.Schema)
        Me._UseCrossingsQuickResponse = New DataTypes.BoolDataItem(Me, itemToClone._UseCrossingsQuickResponse.Schema)
        Me._UseCrossingsQuickResponseV2 = New DataTypes.BoolDataItem(Me, itemToClone._UseCrossingsQuickResponseV2.Schema)
        Me._DoFlowSampling = New DataTypes.BoolDataItem(Me, itemToClone._DoFlowSampling.Schema)
        Me._UniformVehicleGeneration = New DataTypes.BoolDataItem(Me, itemToClone._UniformVehicleGeneration.Schema)
        Me._FlowSamplingMovements = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._FlowSamplingMovements.Schema)
        Me._SuppressAutomaticLaneCreation = New DataTypes.BoolDataItem(Me, itemToClone._SuppressAutomaticLaneCreation.Schema)
        Me._LastRunRandomSeed = New DataTypes.IntNode(Me, itemToClone._LastRunRandomSeed.Schema)
        Me._LastRunNumberOfTrials = New DataTypes.IntNode(Me, itemToClone._LastRunNumberOfTrials.Schema)
        Me._LastRunTimeTaken = New DataTypes.DoubleField(Me, itemToClone._LastRunTimeTaken.Schema)
        ' Unlike the defaulting constructor, nothing is initialized here. A clone used without
        ' AddChild holds only the fields' constructor state.
        Me._ResultSetDataGroup = New DataTypes.ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
    End Sub

#End Region 'Constructors
#Region " IDisposable Support "

    ''' <summary>
    ''' False until Dispose(Boolean) first runs, then True for good.
    ''' </summary>
    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return Me.disposedValue
        End Get
    End Property
    ''' <summary>
    ''' Guarded by disposedValue, so a second call does nothing. The flag is set True even when
    ''' disposing is False, and in that case the fields and parent are left untouched.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Each field is disposed and then set to Nothing. Because the fields are
                ' WithEvents, the assignment also detaches OnChildDataChanged from that field, so
                ' no change is relayed afterwards.
                Me._CriteriaType.Dispose()
                Me._CriteriaType = Nothing
                Me._StopCriteria.Dispose()
                Me._StopCriteria = Nothing
                Me._StopCriteriaTime.Dispose()
                Me._StopCriteriaTime = Nothing
                Me._StopCriteriaNumberOfTrials.Dispose()
                Me._StopCriteriaNumberOfTrials = Nothing
                Me._RandomSeed.Dispose()
                Me._RandomSeed = Nothing
                Me._ResultsRefreshSpeed.Dispose()
                Me._ResultsRefreshSpeed = Nothing
                Me._IndividualVehicleAnimationNumberOfTrials.Dispose()
                Me._IndividualVehicleAnimationNumberOfTrials = Nothing
                Me._AverageAnimationCaptureInterval.Dispose()
                Me._AverageAnimationCaptureInterval = Nothing
                Me._UseCrossingsQuickResponse.Dispose()
                Me._UseCrossingsQuickResponse = Nothing
                Me._UseCrossingsQuickResponseV2.Dispose()
                Me._UseCrossingsQuickResponseV2 = Nothing
                Me._DoFlowSampling.Dispose()
                Me._DoFlowSampling = Nothing
                Me._UniformVehicleGeneration.Dispose()
                Me._UniformVehicleGeneration = Nothing
                Me._FlowSamplingMovements.Dispose()
                Me._FlowSamplingMovements = Nothing
                Me._SuppressAutomaticLaneCreation.Dispose()
                Me._SuppressAutomaticLaneCreation = Nothing
                Me._LastRunRandomSeed.Dispose()
                Me._LastRunRandomSeed = Nothing
                Me._LastRunNumberOfTrials.Dispose()
                Me._LastRunNumberOfTrials = Nothing
                Me._LastRunTimeTaken.Dispose()
                Me._LastRunTimeTaken = Nothing
                Me._ResultSetDataGroup.Dispose()
                Me._ResultSetDataGroup = Nothing
                ' Dropping the parent link makes Parent and ParentNode return Nothing after
                ' disposal.
                Me._Parent = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub
    ''' <summary>
    ''' Public entry point: runs the managed cleanup path, then tells the garbage collector not to
    ''' finalize this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region 'IDisposable Support
#Region " Methods "

    ''' <summary>
    ''' Builds a copy of this node under newParent, which must be an OptionsSection or DirectCast
    ''' throws InvalidCastException. The copy is made in two steps: the cloning constructor creates
    ''' fields with matching schemas, then AddChild copies each value from this instance into them.
    ''' </summary>
    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parentSection As OptionsSection = DirectCast(newParent, OptionsSection)
        ' Create a new child, passing a reference to ourself
        Dim _child As New LaneSimulationOptions(parentSection, Me)
        ' Clone all the children
        _child.AddChild(Me)
        Return _child
    End Function
    ''' <summary>
    ''' Copies values field by field from item into this node's existing fields. item must be a
    ''' LaneSimulationOptions or DirectCast throws, and Nothing fails at the first field access.
    ''' </summary>
    Public Sub AddChild(ByVal item As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim source As LaneSimulationOptions = DirectCast(item, LaneSimulationOptions)
        ' Clone all nodes
        Me._CriteriaType.CopyFrom(source._CriteriaType)
        Me._StopCriteria.CopyFrom(source._StopCriteria)
        Me._StopCriteriaTime.CopyFrom(source._StopCriteriaTime)
        Me._StopCriteriaNumberOfTrials.CopyFrom(source._StopCriteriaNumberOfTrials)
        Me._RandomSeed.CopyFrom(source._RandomSeed)
        Me._ResultsRefreshSpeed.CopyFrom(source._ResultsRefreshSpeed)
        Me._IndividualVehicleAnimationNumberOfTrials.CopyFrom(source._IndividualVehicleAnimationNumberOfTrials)
        Me._AverageAnimationCaptureInterval.CopyFrom(source._AverageAnimationCaptureInterval)
        Me._UseCrossingsQuickResponse.CopyFrom(source._UseCrossingsQuickResponse)
        Me._UseCrossingsQuickResponseV2.CopyFrom(source._UseCrossingsQuickResponseV2)
        Me._DoFlowSampling.CopyFrom(source._DoFlowSampling)
        Me._UniformVehicleGeneration.CopyFrom(source._UniformVehicleGeneration)
        Me._FlowSamplingMovements.CopyFrom(source._FlowSamplingMovements)
        Me._SuppressAutomaticLaneCreation.CopyFrom(source._SuppressAutomaticLaneCreation)
        Me._LastRunRandomSeed.CopyFrom(source._LastRunRandomSeed)
        Me._LastRunNumberOfTrials.CopyFrom(source._LastRunNumberOfTrials)
        Me._LastRunTimeTaken.CopyFrom(source._LastRunTimeTaken)
        ' ResultSetDataGroup goes through its own AddChild instead of CopyFrom, so how its content
        ' transfers is decided by ResultSetField.AddChild.
        Me._ResultSetDataGroup.AddChild(source._ResultSetDataGroup)
    End Sub
    ''' <summary>
    ''' Reads settings from _xmlNode into the existing fields. Each field is looked up as a child
    ''' element of the same name and loaded only if that element exists, and a missing element
    ''' leaves the field as it was. For example, a file without UseCrossingsQuickResponseV2 keeps
    ''' that field's default or earlier value. Element order in the XML does not matter, and when
    ''' names repeat only the first match is used, because SelectSingleNode returns the first node
    ''' found.
    ''' </summary>
    Public Sub WriteXml(ByVal _xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
#Region " Variable Declarations "

        ' Reused for every lookup; each SelectSingleNode result replaces the previous one.
        Dim _xmlChildNode As XmlNode

#End Region ' Variable Declarations
#Region " Load Intrinsic(s) "

        ' Load CriteriaType
        _xmlChildNode = _xmlNode.SelectSingleNode("CriteriaType")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            ' CriteriaType and the integer and double fields load with LoadFromXml. The Boolean
            ' fields, FlowSamplingMovements and ResultSetDataGroup use ReadXml instead.
            Me._CriteriaType.LoadFromXml(_xmlChildNode)
        End If

        ' Load StopCriteria
        _xmlChildNode = _xmlNode.SelectSingleNode("StopCriteria")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            ' StopCriteria is a DoubleField but loads through the same LoadFromXml call as the
            ' integer fields.
            Me._StopCriteria.LoadFromXml(_xmlChildNode)
        End If

        ' Load StopCriteriaTime
        _xmlChildNode = _xmlNode.SelectSingleNode("StopCriteriaTime")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._StopCriteriaTime.LoadFromXml(_xmlChildNode)
        End If

        ' Load StopCriteriaNumberOfTrials
        _xmlChildNode = _xmlNode.SelectSingleNode("StopCriteriaNumberOfTrials")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._StopCriteriaNumberOfTrials.LoadFromXml(_xmlChildNode)
        End If

        ' Load RandomSeed
        _xmlChildNode = _xmlNode.SelectSingleNode("RandomSeed")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._RandomSeed.LoadFromXml(_xmlChildNode)
        End If

        ' Load ResultsRefreshSpeed
        _xmlChildNode = _xmlNode.SelectSingleNode("ResultsRefreshSpeed")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._ResultsRefreshSpeed.LoadFromXml(_xmlChildNode)
        End If

        ' Load IndividualVehicleAnimationNumberOfTrials
        _xmlChildNode = _xmlNode.SelectSingleNode("IndividualVehicleAnimationNumberOfTrials")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._IndividualVehicleAnimationNumberOfTrials.LoadFromXml(_xmlChildNode)
        End If

        ' Load AverageAnimationCaptureInterval
        _xmlChildNode = _xmlNode.SelectSingleNode("AverageAnimationCaptureInterval")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._AverageAnimationCaptureInterval.LoadFromXml(_xmlChildNode)
        End If

        ' Load UseCrossingsQuickResponse
        _xmlChildNode = _xmlNode.SelectSingleNode("UseCrossingsQuickResponse")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            ' From here the Boolean fields switch to ReadXml, the counterpart of the WriteXml used
            ' for them in WriteText.
            Me._UseCrossingsQuickResponse.ReadXml(_xmlChildNode)
        End If

        ' Load UseCrossingsQuickResponseV2
        _xmlChildNode = _xmlNode.SelectSingleNode("UseCrossingsQuickResponseV2")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._UseCrossingsQuickResponseV2.ReadXml(_xmlChildNode)
        End If

        ' Load DoFlowSampling
        _xmlChildNode = _xmlNode.SelectSingleNode("DoFlowSampling")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._DoFlowSampling.ReadXml(_xmlChildNode)
        End If

        ' Load UniformVehicleGeneration
        _xmlChildNode = _xmlNode.SelectSingleNode("UniformVehicleGeneration")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._UniformVehicleGeneration.ReadXml(_xmlChildNode)
        End If

        ' Load FlowSamplingMovements
        _xmlChildNode = _xmlNode.SelectSingleNode("FlowSamplingMovements")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            ' FlowSamplingMovements is read the same way as the Boolean fields, by handing its
            ' element to ReadXml.
            Me._FlowSamplingMovements.ReadXml(_xmlChildNode)
        End If

        ' Load SuppressAutomaticLaneCreation
        _xmlChildNode = _xmlNode.SelectSingleNode("SuppressAutomaticLaneCreation")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._SuppressAutomaticLaneCreation.ReadXml(_xmlChildNode)
        End If

#End Region ' Load Intrinsic(s)
#Region " Load Sub Node(s) "

        ' Load LastRunRandomSeed
        _xmlChildNode = _xmlNode.SelectSingleNode("LastRunRandomSeed")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            ' The LastRun fields load after the settings. Since each is found by name, its
            ' position in the file is not checked.
            Me._LastRunRandomSeed.LoadFromXml(_xmlChildNode)
        End If

        ' Load LastRunNumberOfTrials
        _xmlChildNode = _xmlNode.SelectSingleNode("LastRunNumberOfTrials")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._LastRunNumberOfTrials.LoadFromXml(_xmlChildNode)
        End If

        ' Load LastRunTimeTaken
        _xmlChildNode = _xmlNode.SelectSingleNode("LastRunTimeTaken")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            Me._LastRunTimeTaken.LoadFromXml(_xmlChildNode)
        End If

        ' Load ResultSetDataGroup
        _xmlChildNode = _xmlNode.SelectSingleNode("ResultSetDataGroup")

        ' If the element exists then load it
        If Not _xmlChildNode Is Nothing Then
            ' The whole ResultSetDataGroup element is handed over, so any nested content inside it
            ' is read by ResultSetField.ReadXml.
            Me._ResultSetDataGroup.ReadXml(_xmlChildNode)
        End If

#End Region ' Load Sub Node(s)
    End Sub
    ''' <summary>
    ''' Writes this node as XML text, but only when PermittedTrafficChecker.IsSchemaPermitted
    ''' accepts this node and its schema; otherwise nothing is written, not even an empty element.
    ''' The start and end tags end with line breaks, but the fields are written without any, so all
    ''' of them share one line between the tags.
    ''' </summary>
    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then
            ' Write your element start tag.
            writer.WriteLine("<LaneSimulationOptions>")
#Region " Save Intrinsic(s) "

            ' Each field is rendered as a string. An empty result becomes a self-closing tag;
            ' otherwise the text is wrapped in start and end tags. For example, a rendering of 42
            ' for RandomSeed gives <RandomSeed>42</RandomSeed>, and an empty rendering gives
            ' <RandomSeed/>.
            Dim _itemData As String = Me._CriteriaType.SaveToXml()
            If _itemData = "" Then
                ' A self-closing tag keeps the element present, so on reload WriteXml finds it and
                ' passes it to the field's loader instead of skipping the field.
                writer.Write("<CriteriaType/>")
            Else
                ' The rendered text is concatenated as is, so it must already be valid content for
                ' the element.
                writer.Write("<CriteriaType>" & _itemData & "</CriteriaType>")
            End If


            ' DoubleFields render through ToXmlValue, unlike the SaveToXml used for CriteriaType
            ' and the integer fields.
            _itemData = Me._StopCriteria.ToXmlValue()
            If _itemData = "" Then
                writer.Write("<StopCriteria/>")
            Else
                writer.Write("<StopCriteria>" & _itemData & "</StopCriteria>")
            End If


            _itemData = Me._StopCriteriaTime.SaveToXml()
            If _itemData = "" Then
                writer.Write("<StopCriteriaTime/>")
            Else
                writer.Write("<StopCriteriaTime>" & _itemData & "</StopCriteriaTime>")
            End If


            _itemData = Me._StopCriteriaNumberOfTrials.SaveToXml()
            If _itemData = "" Then
                writer.Write("<StopCriteriaNumberOfTrials/>")
            Else
                writer.Write("<StopCriteriaNumberOfTrials>" & _itemData & "</StopCriteriaNumberOfTrials>")
            End If


            _itemData = Me._RandomSeed.SaveToXml()
            If _itemData = "" Then
                writer.Write("<RandomSeed/>")
            Else
                writer.Write("<RandomSeed>" & _itemData & "</RandomSeed>")
            End If


            _itemData = Me._ResultsRefreshSpeed.SaveToXml()
            If _itemData = "" Then
                writer.Write("<ResultsRefreshSpeed/>")
            Else
                writer.Write("<ResultsRefreshSpeed>" & _itemData & "</ResultsRefreshSpeed>")
            End If


            _itemData = Me._IndividualVehicleAnimationNumberOfTrials.SaveToXml()
            If _itemData = "" Then
                writer.Write("<IndividualVehicleAnimationNumberOfTrials/>")
            Else
                writer.Write("<IndividualVehicleAnimationNumberOfTrials>" & _itemData & "</IndividualVehicleAnimationNumberOfTrials>")
            End If


            _itemData = Me._AverageAnimationCaptureInterval.SaveToXml()
            If _itemData = "" Then
                writer.Write("<AverageAnimationCaptureInterval/>")
            Else
                writer.Write("<AverageAnimationCaptureInterval>" & _itemData & "</AverageAnimationCaptureInterval>")
            End If


            ' Boolean fields and FlowSamplingMovements render through WriteXml, the counterpart of
            ' the ReadXml used when loading.
            _itemData = Me._UseCrossingsQuickResponse.WriteXml()
            If _itemData = "" Then
                writer.Write("<UseCrossingsQuickResponse/>")
            Else
                writer.Write("<UseCrossingsQuickResponse>" & _itemData & "</UseCrossingsQuickResponse>")
            End If


            _itemData = Me._UseCrossingsQuickResponseV2.WriteXml()
            If _itemData = "" Then
                writer.Write("<UseCrossingsQuickResponseV2/>")
            Else
                writer.Write("<UseCrossingsQuickResponseV2>" & _itemData & "</UseCrossingsQuickResponseV2>")
            End If


            _itemData = Me._DoFlowSampling.WriteXml()
            If _itemData = "" Then
                writer.Write("<DoFlowSampling/>")
            Else
                writer.Write("<DoFlowSampling>" & _itemData & "</DoFlowSampling>")
            End If


            _itemData = Me._UniformVehicleGeneration.WriteXml()
            If _itemData = "" Then
                writer.Write("<UniformVehicleGeneration/>")
            Else
                writer.Write("<UniformVehicleGeneration>" & _itemData & "</UniformVehicleGeneration>")
            End If


            ' FlowSamplingMovements, a MetaCSV, follows the same empty-or-wrapped rule as the
            ' scalar fields.
            _itemData = Me._FlowSamplingMovements.WriteXml()
            If _itemData = "" Then
                writer.Write("<FlowSamplingMovements/>")
            Else
                writer.Write("<FlowSamplingMovements>" & _itemData & "</FlowSamplingMovements>")
            End If


            _itemData = Me._SuppressAutomaticLaneCreation.WriteXml()
            If _itemData = "" Then
                writer.Write("<SuppressAutomaticLaneCreation/>")
            Else
                writer.Write("<SuppressAutomaticLaneCreation>" & _itemData & "</SuppressAutomaticLaneCreation>")
            End If


#End Region ' Save Intrinsic(s)
#Region " Save Sub Node(s) "

            ' The LastRun values are written after all the settings, in the same order WriteXml
            ' reads them.
            _itemData = Me._LastRunRandomSeed.SaveToXml()
            If _itemData = "" Then
                writer.Write("<LastRunRandomSeed/>")
            Else
                writer.Write("<LastRunRandomSeed>" & _itemData & "</LastRunRandomSeed>")
            End If


            _itemData = Me._LastRunNumberOfTrials.SaveToXml()
            If _itemData = "" Then
                writer.Write("<LastRunNumberOfTrials/>")
            Else
                writer.Write("<LastRunNumberOfTrials>" & _itemData & "</LastRunNumberOfTrials>")
            End If


            ' LastRunTimeTaken is a DoubleField, so it uses ToXmlValue like StopCriteria.
            _itemData = Me._LastRunTimeTaken.ToXmlValue()
            If _itemData = "" Then
                writer.Write("<LastRunTimeTaken/>")
            Else
                writer.Write("<LastRunTimeTaken>" & _itemData & "</LastRunTimeTaken>")
            End If


            ' Whatever GetXmlText returns, including any markup, is placed between the
            ' ResultSetDataGroup tags.
            _itemData = Me._ResultSetDataGroup.GetXmlText()
            If _itemData = "" Then
                writer.Write("<ResultSetDataGroup/>")
            Else
                writer.Write("<ResultSetDataGroup>" & _itemData & "</ResultSetDataGroup>")
            End If


#End Region ' Save Sub Node(s)
            ' Write your element end tag.
            writer.WriteLine("</LaneSimulationOptions>")
        End If
    End Sub

#End Region 'Methods
#Region " Event Handlers "

    ''' <summary>
    ''' One handler, bound through Handles to the DataChangedEvent of all eighteen fields, so a
    ''' change in any of them surfaces as this node's DataChangedEvent. The binding follows the
    ''' WithEvents fields: a field that is replaced or set to Nothing, as Dispose does, stops being
    ''' relayed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _CriteriaType.DataChangedEvent, _StopCriteria.DataChangedEvent, _StopCriteriaTime.DataChangedEvent, _StopCriteriaNumberOfTrials.DataChangedEvent, _RandomSeed.DataChangedEvent, _ResultsRefreshSpeed.DataChangedEvent, _IndividualVehicleAnimationNumberOfTrials.DataChangedEvent, _AverageAnimationCaptureInterval.DataChangedEvent, _UseCrossingsQuickResponse.DataChangedEvent, _UseCrossingsQuickResponseV2.DataChangedEvent, _DoFlowSampling.DataChangedEvent, _UniformVehicleGeneration.DataChangedEvent, _FlowSamplingMovements.DataChangedEvent, _SuppressAutomaticLaneCreation.DataChangedEvent, _LastRunRandomSeed.DataChangedEvent, _LastRunNumberOfTrials.DataChangedEvent, _LastRunTimeTaken.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent

        ' The original sender and arguments are passed on unchanged, so listeners learn which
        ' field changed, not just that this node did.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region 'Event Handlers

End Class
End Namespace
