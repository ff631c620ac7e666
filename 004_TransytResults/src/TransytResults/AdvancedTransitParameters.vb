' Holds the advanced link-model settings for one LinkModelSettings parent as a fixed set of typed
' child nodes, each created under its own element name, and moves their values between this
' object, an XML node and a text writer. The constructors build the children, and the first two
' can also give them defaults. Merge pairs the cloning constructor, which rebuilds the children
' from the source's schemas only, with AddChild, which then copies the values across. WriteXml
' reads matching child elements into the children, and WriteText writes them out as one <Advanced>
' element when the schema is permitted. ChildDataChanged forwards each child's change notification
' through this object's own event, and Dispose releases the children and drops the parent link.
Option Strict On
Option Explicit On
Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel
Imports System.Xml
Imports System.IO

Namespace TransytResults

''' <summary>
''' IDisposable covers the release of the children, IModelObject covers merging, XML reading and
''' text output, and IAdvancedOptions gives typed access to most settings; AnalysisSetDataGroup and
''' DemandSetDataGroup are reachable only through this class's own properties, not through
''' IAdvancedOptions.
''' </summary>
Public Class AdvancedTransitParameters
    Implements IDisposable
    Implements IModelObject
    Implements IAdvancedOptions

    ''' <summary>
    ''' Raised only from ChildDataChanged, with the sender and arguments of the child that changed,
    ''' so a listener on this object hears about changes to any child without subscribing to each
    ''' one.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Assigned by each constructor and set to Nothing by Dispose(True), so after disposal Parent
    ''' returns Nothing.
    ''' </summary>
    Private m_Parent As LinkModelSettings
    Public ReadOnly Property Parent() As LinkModelSettings
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Kept private so normal callers use the strongly typed Parent property; code that holds this
    ''' object only as an IHierarchyNode still reaches the same parent through this interface
    ''' member.
    ''' </summary>
    Private ReadOnly Property ParentModelObject() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Fixed at construction: the defaulting constructors look up the Advanced child of the
    ''' parent's schema, while the cloning constructor reuses the source's schema object, so a
    ''' merged copy shares its schema with its source; WriteText passes this value to the permission
    ''' check.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

    'properties non-Nullable
    <CollectionItem(True, False)> Public ReadOnly Property NormalDispersalType() As DispersionTypeNode Implements IAdvancedOptions.NormalDispersalType
        Get
            ' Each getter hands out the child node object itself, so a caller changes a setting by
            ' working on the returned node, and any DataChangedEvent that node raises then reaches
            ' ChildDataChanged and this object's own event.
            Return _NormalDispersalType
        End Get
    End Property
    ''' <summary>
    ''' These getters return Nothing once Dispose(True) has run, because Dispose clears every
    ''' backing field.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property NormalDispersalCoefficient() As IntNode Implements IAdvancedOptions.NormalDispersalCoefficient
        Get
            Return _NormalDispersalCoefficient
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property NormalTravelTimeCoefficient() As IntNode Implements IAdvancedOptions.NormalTravelTimeCoefficient
        Get
            Return _NormalTravelTimeCoefficient
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property BusDispersalType() As DispersionTypeNode Implements IAdvancedOptions.BusDispersalType
        Get
            Return _BusDispersalType
        End Get
    End Property
    ''' <summary>
    ''' Bus and tram traffic each have a numbered pair of dispersion coefficients and a numbered
    ''' pair of travel-time coefficients, while normal traffic has one of each; every one of them is
    ''' an IntNode stored and serialised under its own element name.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property BusDispersionCoefficient1() As IntNode Implements IAdvancedOptions.BusDispersionCoefficient1
        Get
            Return _BusDispersionCoefficient1
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property BusDispersionCoefficient2() As IntNode Implements IAdvancedOptions.BusDispersionCoefficient2
        Get
            Return _BusDispersionCoefficient2
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property BusTravelTimeCoefficient1() As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient1
        Get
            Return _BusTravelTimeCoefficient1
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property BusTravelTimeCoefficient2() As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient2
        Get
            Return _BusTravelTimeCoefficient2
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property TramDispersalType() As DispersionTypeNode Implements IAdvancedOptions.TramDispersalType
        Get
            Return _TramDispersalType
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property TramDispersionCoefficient1() As IntNode Implements IAdvancedOptions.TramDispersionCoefficient1
        Get
            Return _TramDispersionCoefficient1
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property TramDispersionCoefficient2() As IntNode Implements IAdvancedOptions.TramDispersionCoefficient2
        Get
            Return _TramDispersionCoefficient2
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property TramTravelTimeCoefficient1() As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient1
        Get
            Return _TramTravelTimeCoefficient1
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property TramTravelTimeCoefficient2() As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient2
        Get
            Return _TramTravelTimeCoefficient2
        End Get
    End Property
    ''' <summary>
    ''' This class enforces no link between the default-acceleration flag and the BusAcceleration
    ''' value; each is stored, copied, read and written on its own.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property UseBusNetworkDefaultAcceleration() As BoolDataItem Implements IAdvancedOptions.UseBusNetworkDefaultAcceleration
        Get
            Return _UseBusNetworkDefaultAcceleration
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property BusAcceleration() As DoubleField Implements IAdvancedOptions.BusAcceleration
        Get
            Return _BusAcceleration
        End Get
    End Property
    ''' <summary>
    ''' As with the bus settings, the tram flag and TramAcceleration are independent children here,
    ''' and no rule between them is applied in this class.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property UseTramNetworkDefaultAcceleration() As BoolDataItem Implements IAdvancedOptions.UseTramNetworkDefaultAcceleration
        Get
            Return _UseTramNetworkDefaultAcceleration
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property TramAcceleration() As DoubleField Implements IAdvancedOptions.TramAcceleration
        Get
            Return _TramAcceleration
        End Get
    End Property
    ''' <summary>
    ''' InitialQueue is the only ScalarNode among the children; WriteXml loads it with LoadFromXml
    ''' and WriteText reads it back with ToXmlValue.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property InitialQueue() As ScalarNode Implements IAdvancedOptions.InitialQueue
        Get
            Return _InitialQueue
        End Get
    End Property
    ''' <summary>
    ''' The LinkVehicleInServiceSetting, VehicleInServiceInclusionSetting and RandomParameterSetting
    ''' children are read with LoadFromXml and written with SaveToXml, the same pair that the
    ''' IntNode and DispersionTypeNode children use.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property TypeOfVehicleInService() As LinkVehicleInServiceSetting Implements IAdvancedOptions.TypeOfVehicleInService
        Get
            Return _TypeOfVehicleInService
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property VehicleInService() As VehicleInServiceInclusionSetting Implements IAdvancedOptions.VehicleInService
        Get
            Return _VehicleInService
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property TypeOfRandomParameter() As RandomParameterSetting Implements IAdvancedOptions.TypeOfRandomParameter
        Get
            Return _TypeOfRandomParameter
        End Get
    End Property
    ''' <summary>
    ''' Stored beside TypeOfRandomParameter, but this class never checks one against the other; as a
    ''' DoubleField it is read with LoadFromXml and written with ToXmlValue.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property RandomParameter() As DoubleField Implements IAdvancedOptions.RandomParameter
        Get
            Return _RandomParameter
        End Get
    End Property
    ''' <summary>
    ''' AutoCycleTime, CycleTimeControllerStream and CycleTime are three separate children; this
    ''' class stores, copies and serialises each on its own and applies no rule between the flag and
    ''' the other two.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property AutoCycleTime() As BoolDataItem Implements IAdvancedOptions.AutoCycleTime
        Get
            Return _AutoCycleTime
        End Get
    End Property
    ''' <summary>
    ''' The MetaString child is read with ReadXml and written with GetXmlText, not with the
    ''' LoadFromXml and SaveToXml pair that the IntNode children use.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property CycleTimeControllerStream() As Framework.DataModel.Types.MetaString Implements IAdvancedOptions.CycleTimeControllerStream
        Get
            Return _CycleTimeControllerStream
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property CycleTime() As IntNode Implements IAdvancedOptions.CycleTime
        Get
            Return _CycleTime
        End Get
    End Property
    ''' <summary>
    ''' Not part of IAdvancedOptions; unlike the value children, AddChild merges it through its own
    ''' AddChild instead of CopyFrom, and it is read with ReadXml and written with GetXmlText.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
    ''' <summary>
    ''' Like AnalysisSetDataGroup, it is exposed only on this class and merged through AddChild
    ''' instead of CopyFrom.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

    'declarations - non-Nullable
    Private WithEvents _NormalDispersalType As DispersionTypeNode
    ''' <summary>
    ''' Declaring the backing fields WithEvents is what connects ChildDataChanged: each assignment
    ''' of a node hooks that node's DataChangedEvent to the handler and unhooks the node held
    ''' before, and setting a field to Nothing in Dispose unhooks it.
    ''' </summary>
    Private WithEvents _NormalDispersalCoefficient As IntNode
    Private WithEvents _NormalTravelTimeCoefficient As IntNode
    Private WithEvents _BusDispersalType As DispersionTypeNode
    Private WithEvents _BusDispersionCoefficient1 As IntNode
    Private WithEvents _BusDispersionCoefficient2 As IntNode
    Private WithEvents _BusTravelTimeCoefficient1 As IntNode
    Private WithEvents _BusTravelTimeCoefficient2 As IntNode
    Private WithEvents _TramDispersalType As DispersionTypeNode
    Private WithEvents _TramDispersionCoefficient1 As IntNode
    Private WithEvents _TramDispersionCoefficient2 As IntNode
    Private WithEvents _TramTravelTimeCoefficient1 As IntNode
    Private WithEvents _TramTravelTimeCoefficient2 As IntNode
    Private WithEvents _UseBusNetworkDefaultAcceleration As BoolDataItem
    Private WithEvents _BusAcceleration As DoubleField
    Private WithEvents _UseTramNetworkDefaultAcceleration As BoolDataItem
    Private WithEvents _TramAcceleration As DoubleField
    Private WithEvents _InitialQueue As ScalarNode
    Private WithEvents _TypeOfVehicleInService As LinkVehicleInServiceSetting
    Private WithEvents _VehicleInService As VehicleInServiceInclusionSetting
    Private WithEvents _TypeOfRandomParameter As RandomParameterSetting
    Private WithEvents _RandomParameter As DoubleField
    Private WithEvents _AutoCycleTime As BoolDataItem
    Private WithEvents _CycleTimeControllerStream As Framework.DataModel.Types.MetaString
    Private WithEvents _CycleTime As IntNode
    ''' <summary>
    ''' The two group fields are the only children that AddChild merges through AddChild instead of
    ''' CopyFrom, and the constructor never gives them defaults.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

    ''' <summary>
    ''' Builds a fully defaulted instance by passing SetDefaults True to the two-argument
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkModelSettings)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn is dereferenced at once to reach its schema, so Nothing fails here. Every child
    ''' gets Me as its owner and a name string that is also the element name WriteXml looks for and
    ''' WriteText writes, so renaming a setting means changing all three places together.
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkModelSettings, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        ' This is the schema later passed to PermittedTrafficChecker in WriteText.
        m_Schema = m_Parent.Schema.Children("Advanced")
        _NormalDispersalType = New DispersionTypeNode(Me, "NormalDispersalType")
        _NormalDispersalCoefficient = New IntNode(Me, "NormalDispersalCoefficient")
        _NormalTravelTimeCoefficient = New IntNode(Me, "NormalTravelTimeCoefficient")
        _BusDispersalType = New DispersionTypeNode(Me, "BusDispersalType")
        _BusDispersionCoefficient1 = New IntNode(Me, "BusDispersionCoefficient1")
        _BusDispersionCoefficient2 = New IntNode(Me, "BusDispersionCoefficient2")
        _BusTravelTimeCoefficient1 = New IntNode(Me, "BusTravelTimeCoefficient1")
        _BusTravelTimeCoefficient2 = New IntNode(Me, "BusTravelTimeCoefficient2")
        _TramDispersalType = New DispersionTypeNode(Me, "TramDispersalType")
        _TramDispersionCoefficient1 = New IntNode(Me, "TramDispersionCoefficient1")
        _TramDispersionCoefficient2 = New IntNode(Me, "TramDispersionCoefficient2")
        _TramTravelTimeCoefficient1 = New IntNode(Me, "TramTravelTimeCoefficient1")
        _TramTravelTimeCoefficient2 = New IntNode(Me, "TramTravelTimeCoefficient2")
        _UseBusNetworkDefaultAcceleration = New BoolDataItem(Me, "UseBusNetworkDefaultAcceleration")
        _BusAcceleration = New DoubleField(Me, "BusAcceleration")
        _UseTramNetworkDefaultAcceleration = New BoolDataItem(Me, "UseTramNetworkDefaultAcceleration")
        _TramAcceleration = New DoubleField(Me, "TramAcceleration")
        _InitialQueue = New ScalarNode(Me, "InitialQueue")
        _TypeOfVehicleInService = New LinkVehicleInServiceSetting(Me, "TypeOfVehicleInService")
        _VehicleInService = New VehicleInServiceInclusionSetting(Me, "VehicleInService")
        _TypeOfRandomParameter = New RandomParameterSetting(Me, "TypeOfRandomParameter")
        _RandomParameter = New DoubleField(Me, "RandomParameter")
        _AutoCycleTime = New BoolDataItem(Me, "AutoCycleTime")
        _CycleTimeControllerStream = New Framework.DataModel.Types.MetaString(Me, "CycleTimeControllerStream")
        _CycleTime = New IntNode(Me, "CycleTime")
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

        ' When SetDefaults is False, the children keep whatever state their own constructors give
        ' them. InitializeFieldValue is never called for AnalysisSetDataGroup or DemandSetDataGroup, even
        ' when SetDefaults is True.
        If SetDefaults
            ' Defaults are applied one child at a time through DataModelUtilities. Adding a new
            ' child means adding a line here and also in both other constructors, Dispose,
            ' AddChild, WriteXml, WriteText and the Handles clause of ChildDataChanged.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalDispersalType)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalDispersalCoefficient)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalTravelTimeCoefficient)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusDispersalType)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusDispersionCoefficient1)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusDispersionCoefficient2)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusTravelTimeCoefficient1)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusTravelTimeCoefficient2)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramDispersalType)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramDispersionCoefficient1)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramDispersionCoefficient2)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramTravelTimeCoefficient1)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramTravelTimeCoefficient2)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseBusNetworkDefaultAcceleration)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusAcceleration)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseTramNetworkDefaultAcceleration)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramAcceleration)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_InitialQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TypeOfVehicleInService)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleInService)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TypeOfRandomParameter)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomParameter)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoCycleTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTimeControllerStream)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTime)
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty twin under a new parent: each child is constructed from the schema of the
    ''' matching child in itemToClone, and no values are passed, so a caller must follow with
    ''' AddChild(itemToClone), as Merge does, to carry the data over. itemToClone must not already
    ''' be disposed, because its child fields are Nothing after Dispose(True).
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkModelSettings, ByVal itemToClone As AdvancedTransitParameters)
        m_Parent = parentIn
        ' Reusing the source's schema object, instead of looking up Advanced under parentIn, keeps
        ' the copy on exactly the schema that its child nodes are built from.
        m_Schema = itemToClone.Schema
        _NormalDispersalType = New DispersionTypeNode(Me, itemToClone._NormalDispersalType.Schema)
        _NormalDispersalCoefficient = New IntNode(Me, itemToClone._NormalDispersalCoefficient.Schema)
        _NormalTravelTimeCoefficient = New IntNode(Me, itemToClone._NormalTravelTimeCoefficient.Schema)
        _BusDispersalType = New DispersionTypeNode(Me, itemToClone._BusDispersalType.Schema)
        _BusDispersionCoefficient1 = New IntNode(Me, itemToClone._BusDispersionCoefficient1.Schema)
        _BusDispersionCoefficient2 = New IntNode(Me, itemToClone._BusDispersionCoefficient2.Schema)
        _BusTravelTimeCoefficient1 = New IntNode(Me, itemToClone._BusTravelTimeCoefficient1.Schema)
        _BusTravelTimeCoefficient2 = New IntNode(Me, itemToClone._BusTravelTimeCoefficient2.Schema)
        _TramDispersalType = New DispersionTypeNode(Me, itemToClone._TramDispersalType.Schema)
        _TramDispersionCoefficient1 = New IntNode(Me, itemToClone._TramDispersionCoefficient1.Schema)
        _TramDispersionCoefficient2 = New IntNode(Me, itemToClone._TramDispersionCoefficient2.Schema)
        _TramTravelTimeCoefficient1 = New IntNode(Me, itemToClone._TramTravelTimeCoefficient1.Schema)
        _TramTravelTimeCoefficient2 = New IntNode(Me, itemToClone._TramTravelTimeCoefficient2.Schema)
        _UseBusNetworkDefaultAcceleration = New BoolDataItem(Me, itemToClone._UseBusNetworkDefaultAcceleration.Schema)
        _BusAcceleration = New DoubleField(Me, itemToClone._BusAcceleration.Schema)
        _UseTramNetworkDefaultAcceleration = New BoolDataItem(Me, itemToClone._UseTramNetworkDefaultAcceleration.Schema)
        _TramAcceleration = New DoubleField(Me, itemToClone._TramAcceleration.Schema)
        _InitialQueue = New ScalarNode(Me, itemToClone._InitialQueue.Schema)
        _TypeOfVehicleInService = New LinkVehicleInServiceSetting(Me, itemToClone._TypeOfVehicleInService.Schema)
        _VehicleInService = New VehicleInServiceInclusionSetting(Me, itemToClone._VehicleInService.Schema)
        _TypeOfRandomParameter = New RandomParameterSetting(Me, itemToClone._TypeOfRandomParameter.Schema)
        _RandomParameter = New DoubleField(Me, itemToClone._RandomParameter.Schema)
        _AutoCycleTime = New BoolDataItem(Me, itemToClone._AutoCycleTime.Schema)
        _CycleTimeControllerStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._CycleTimeControllerStream.Schema)
        _CycleTime = New IntNode(Me, itemToClone._CycleTime.Schema)
        ' The group children are also rebuilt from their schemas only; their content arrives later
        ' through AddChild.
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

    ''' <summary>
    ''' Read by IsDisposed and used by Dispose(Boolean) to avoid releasing the children twice.
    ''' </summary>
    Private m_IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
    Get
        Return m_IsDisposed
    End Get
    End Property

    ''' <summary>
    ''' Guarded by m_IsDisposed, so a repeat call skips the child releases instead of calling
    ''' Dispose on fields that are already Nothing; subclasses can override this method to add their
    ''' own cleanup.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not m_IsDisposed Then
            If disposing Then
                'CODE TO DISPOSE MANAGED RESOURCES.
                _NormalDispersalType.Dispose
                ' Setting a WithEvents field to Nothing after disposing the node also detaches
                ' ChildDataChanged from it, so the released node can no longer raise into this
                ' object's event.
                _NormalDispersalType = Nothing
                _NormalDispersalCoefficient.Dispose
                _NormalDispersalCoefficient = Nothing
                _NormalTravelTimeCoefficient.Dispose
                _NormalTravelTimeCoefficient = Nothing
                _BusDispersalType.Dispose
                _BusDispersalType = Nothing
                _BusDispersionCoefficient1.Dispose
                _BusDispersionCoefficient1 = Nothing
                _BusDispersionCoefficient2.Dispose
                _BusDispersionCoefficient2 = Nothing
                _BusTravelTimeCoefficient1.Dispose
                _BusTravelTimeCoefficient1 = Nothing
                _BusTravelTimeCoefficient2.Dispose
                _BusTravelTimeCoefficient2 = Nothing
                _TramDispersalType.Dispose
                _TramDispersalType = Nothing
                _TramDispersionCoefficient1.Dispose
                _TramDispersionCoefficient1 = Nothing
                _TramDispersionCoefficient2.Dispose
                _TramDispersionCoefficient2 = Nothing
                _TramTravelTimeCoefficient1.Dispose
                _TramTravelTimeCoefficient1 = Nothing
                _TramTravelTimeCoefficient2.Dispose
                _TramTravelTimeCoefficient2 = Nothing
                _UseBusNetworkDefaultAcceleration.Dispose
                _UseBusNetworkDefaultAcceleration = Nothing
                _BusAcceleration.Dispose
                _BusAcceleration = Nothing
                _UseTramNetworkDefaultAcceleration.Dispose
                _UseTramNetworkDefaultAcceleration = Nothing
                _TramAcceleration.Dispose
                _TramAcceleration = Nothing
                _InitialQueue.Dispose
                _InitialQueue = Nothing
                _TypeOfVehicleInService.Dispose
                _TypeOfVehicleInService = Nothing
                _VehicleInService.Dispose
                _VehicleInService = Nothing
                _TypeOfRandomParameter.Dispose
                _TypeOfRandomParameter = Nothing
                _RandomParameter.Dispose
                _RandomParameter = Nothing
                _AutoCycleTime.Dispose
                _AutoCycleTime = Nothing
                _CycleTimeControllerStream.Dispose
                _CycleTimeControllerStream = Nothing
                _CycleTime.Dispose
                _CycleTime = Nothing
                _AnalysisSetDataGroup.Dispose
                _AnalysisSetDataGroup = Nothing
                _DemandSetDataGroup.Dispose
                _DemandSetDataGroup = Nothing
                'DISPOSE OF RELATIONSHIPS
                m_Parent = Nothing
                'END OF DISPOSE OF RELATIONSHIPS
            End If
        End If
        ' Reached on every call, whatever the value of disposing and whether or not the object was
        ' already disposed.
        m_IsDisposed = True
    End Sub

    ''' <summary>
    ''' Public IDisposable entry point: it releases the children and the parent link with disposing
    ''' True, then SuppressFinalize tells the runtime not to run a finalizer for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Produces a copy of this object under parentIn in two steps: the cloning constructor builds
    ''' children on this object's schemas, then AddChild(Me) copies each value and group into them.
    ''' parentIn must be a LinkModelSettings, or CType throws an InvalidCastException before
    ''' anything is built.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim ParentNext As LinkModelSettings = CType(parentIn, LinkModelSettings)
        Dim newClass As AdvancedTransitParameters = New AdvancedTransitParameters(CType(ParentNext, LinkModelSettings), Me)
        newClass.AddChild(Me)
        ' Assigning to the function name sets the return value, so the caller receives the new
        ' object, not Me.
        Merge = newClass
    End Function

    ''' <summary>
    ''' Rather than attaching a node, this copies data: itemToCloneFrom must be an
    ''' AdvancedTransitParameters, or CType throws. Each value child then takes the matching source
    ''' child through CopyFrom, and the two groups merge through their own AddChild. The source must
    ''' not be disposed, because its fields are Nothing after Dispose(True).
    ''' </summary>
    Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim ItemToCloneFromNext As AdvancedTransitParameters = CType(itemToCloneFrom, AdvancedTransitParameters)
        ' CopyFrom is called on the node owned by this object, with the source's node as its
        ' argument, so data flows from itemToCloneFrom into this object.
        _NormalDispersalType.CopyFrom(ItemToCloneFromNext._NormalDispersalType)
        _NormalDispersalCoefficient.CopyFrom(ItemToCloneFromNext._NormalDispersalCoefficient)
        _NormalTravelTimeCoefficient.CopyFrom(ItemToCloneFromNext._NormalTravelTimeCoefficient)
        _BusDispersalType.CopyFrom(ItemToCloneFromNext._BusDispersalType)
        _BusDispersionCoefficient1.CopyFrom(ItemToCloneFromNext._BusDispersionCoefficient1)
        _BusDispersionCoefficient2.CopyFrom(ItemToCloneFromNext._BusDispersionCoefficient2)
        _BusTravelTimeCoefficient1.CopyFrom(ItemToCloneFromNext._BusTravelTimeCoefficient1)
        _BusTravelTimeCoefficient2.CopyFrom(ItemToCloneFromNext._BusTravelTimeCoefficient2)
        _TramDispersalType.CopyFrom(ItemToCloneFromNext._TramDispersalType)
        _TramDispersionCoefficient1.CopyFrom(ItemToCloneFromNext._TramDispersionCoefficient1)
        _TramDispersionCoefficient2.CopyFrom(ItemToCloneFromNext._TramDispersionCoefficient2)
        _TramTravelTimeCoefficient1.CopyFrom(ItemToCloneFromNext._TramTravelTimeCoefficient1)
        _TramTravelTimeCoefficient2.CopyFrom(ItemToCloneFromNext._TramTravelTimeCoefficient2)
        _UseBusNetworkDefaultAcceleration.CopyFrom(ItemToCloneFromNext._UseBusNetworkDefaultAcceleration)
        _BusAcceleration.CopyFrom(ItemToCloneFromNext._BusAcceleration)
        _UseTramNetworkDefaultAcceleration.CopyFrom(ItemToCloneFromNext._UseTramNetworkDefaultAcceleration)
        _TramAcceleration.CopyFrom(ItemToCloneFromNext._TramAcceleration)
        _InitialQueue.CopyFrom(ItemToCloneFromNext._InitialQueue)
        _TypeOfVehicleInService.CopyFrom(ItemToCloneFromNext._TypeOfVehicleInService)
        _VehicleInService.CopyFrom(ItemToCloneFromNext._VehicleInService)
        _TypeOfRandomParameter.CopyFrom(ItemToCloneFromNext._TypeOfRandomParameter)
        _RandomParameter.CopyFrom(ItemToCloneFromNext._RandomParameter)
        _AutoCycleTime.CopyFrom(ItemToCloneFromNext._AutoCycleTime)
        _CycleTimeControllerStream.CopyFrom(ItemToCloneFromNext._CycleTimeControllerStream)
        _CycleTime.CopyFrom(ItemToCloneFromNext._CycleTime)
        ' Because the groups go through AddChild instead of CopyFrom, SimpleDataItem and
        ' DemandSetNode decide how the incoming content combines with anything already held.
        _AnalysisSetDataGroup.AddChild(ItemToCloneFromNext._AnalysisSetDataGroup)
        _DemandSetDataGroup.AddChild(ItemToCloneFromNext._DemandSetDataGroup)
    End Sub

    ''' <summary>
    ''' This method reads rather than writes. For each setting it looks up the child element of
    ''' parentNode with the same name and loads it into the matching node. A setting whose element
    ''' is absent keeps its current value, so reading an &lt;Advanced&gt; element that holds only
    ''' &lt;CycleTime&gt;90&lt;/CycleTime&gt; hands 90 to the CycleTime node and leaves every other
    ''' child as it was after construction or an earlier load.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements IModelObject.WriteXml
        ' SelectSingleNode returns only the first match, so a repeated element name is read once;
        ' the order of the elements in the input does not matter, because each one is found by
        ' name.
        Dim XmlNodeNext As XmlNode = parentNode.SelectSingleNode("NormalDispersalType")
        If Not XmlNodeNext Is Nothing Then
            _NormalDispersalType.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("NormalDispersalCoefficient")
        If Not XmlNodeNext Is Nothing Then
            _NormalDispersalCoefficient.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("NormalTravelTimeCoefficient")
        If Not XmlNodeNext Is Nothing Then
            _NormalTravelTimeCoefficient.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("BusDispersalType")
        If Not XmlNodeNext Is Nothing Then
            _BusDispersalType.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("BusDispersionCoefficient1")
        If Not XmlNodeNext Is Nothing Then
            _BusDispersionCoefficient1.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("BusDispersionCoefficient2")
        If Not XmlNodeNext Is Nothing Then
            _BusDispersionCoefficient2.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("BusTravelTimeCoefficient1")
        If Not XmlNodeNext Is Nothing Then
            _BusTravelTimeCoefficient1.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("BusTravelTimeCoefficient2")
        If Not XmlNodeNext Is Nothing Then
            _BusTravelTimeCoefficient2.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("TramDispersalType")
        If Not XmlNodeNext Is Nothing Then
            _TramDispersalType.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("TramDispersionCoefficient1")
        If Not XmlNodeNext Is Nothing Then
            _TramDispersionCoefficient1.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("TramDispersionCoefficient2")
        If Not XmlNodeNext Is Nothing Then
            _TramDispersionCoefficient2.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("TramTravelTimeCoefficient1")
        If Not XmlNodeNext Is Nothing Then
            _TramTravelTimeCoefficient1.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("TramTravelTimeCoefficient2")
        If Not XmlNodeNext Is Nothing Then
            _TramTravelTimeCoefficient2.LoadFromXml(XmlNodeNext)
        End If
        ' Boolean children use ReadXml instead of LoadFromXml; each node type's read method here
        ' pairs with the writer WriteText calls on it, such as WriteXml for these items.
        XmlNodeNext = parentNode.SelectSingleNode("UseBusNetworkDefaultAcceleration")
        If Not XmlNodeNext Is Nothing Then
            _UseBusNetworkDefaultAcceleration.ReadXml(XmlNodeNext)
        End If
        ' DoubleField children load with LoadFromXml and are written back through ToXmlValue.
        XmlNodeNext = parentNode.SelectSingleNode("BusAcceleration")
        If Not XmlNodeNext Is Nothing Then
            _BusAcceleration.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("UseTramNetworkDefaultAcceleration")
        If Not XmlNodeNext Is Nothing Then
            _UseTramNetworkDefaultAcceleration.ReadXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("TramAcceleration")
        If Not XmlNodeNext Is Nothing Then
            _TramAcceleration.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("InitialQueue")
        If Not XmlNodeNext Is Nothing Then
            _InitialQueue.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("TypeOfVehicleInService")
        If Not XmlNodeNext Is Nothing Then
            _TypeOfVehicleInService.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("VehicleInService")
        If Not XmlNodeNext Is Nothing Then
            _VehicleInService.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("TypeOfRandomParameter")
        If Not XmlNodeNext Is Nothing Then
            _TypeOfRandomParameter.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("RandomParameter")
        If Not XmlNodeNext Is Nothing Then
            _RandomParameter.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("AutoCycleTime")
        If Not XmlNodeNext Is Nothing Then
            _AutoCycleTime.ReadXml(XmlNodeNext)
        End If
        ' The MetaString and both group children are read with ReadXml, which pairs with
        ' GetXmlText in WriteText.
        XmlNodeNext = parentNode.SelectSingleNode("CycleTimeControllerStream")
        If Not XmlNodeNext Is Nothing Then
            _CycleTimeControllerStream.ReadXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("CycleTime")
        If Not XmlNodeNext Is Nothing Then
            _CycleTime.LoadFromXml(XmlNodeNext)
        End If
        XmlNodeNext = parentNode.SelectSingleNode("AnalysisSetDataGroup")
        If Not XmlNodeNext Is Nothing Then
            _AnalysisSetDataGroup.ReadXml(XmlNodeNext)
        End If
        ' DemandSetDataGroup is read last, which matches its last place in WriteText.
        XmlNodeNext = parentNode.SelectSingleNode("DemandSetDataGroup")
        If Not XmlNodeNext Is Nothing Then
            _DemandSetDataGroup.ReadXml(XmlNodeNext)
        End If
    End Sub

    ''' <summary>
    ''' Writes the settings as one &lt;Advanced&gt; element, or writes nothing at all when
    ''' PermittedTrafficChecker rejects this object's schema. The opening tag ends its own line, and
    ''' all the setting elements follow on a single line that the closing tag ends, as in
    ''' &lt;Advanced&gt;, then
    ''' &lt;NormalDispersalType&gt;...&lt;/NormalDispersalType&gt;...&lt;DemandSetDataGroup/&gt;&lt;/Advanced&gt;.
    ''' Elements are written in the same order WriteXml reads them.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' The check uses m_Schema, so an instance built by the cloning constructor is judged on
        ' its source's schema.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            Return
        End If
        writer.WriteLine("<Advanced>")
        ' strTemp is reused for every child. An empty result becomes a self-closing tag, and any
        ' other text is placed between tags of the setting's name: if SaveToXml on the CycleTime
        ' node returned 90, the output would be <CycleTime>90</CycleTime>, and for an empty result
        ' it would be <CycleTime/>.
        Dim strTemp As String
        ' The IntNode, DispersionTypeNode and setting children supply their text through
        ' SaveToXml.
        strTemp = _NormalDispersalType.SaveToXml()
        If strTemp = "" Then
            writer.Write("<NormalDispersalType/>")
        Else
            writer.Write("<NormalDispersalType>" & strTemp & "</NormalDispersalType>")
        End If
        strTemp = _NormalDispersalCoefficient.SaveToXml()
        If strTemp = "" Then
            writer.Write("<NormalDispersalCoefficient/>")
        Else
            writer.Write("<NormalDispersalCoefficient>" & strTemp & "</NormalDispersalCoefficient>")
        End If
        strTemp = _NormalTravelTimeCoefficient.SaveToXml()
        If strTemp = "" Then
            writer.Write("<NormalTravelTimeCoefficient/>")
        Else
            writer.Write("<NormalTravelTimeCoefficient>" & strTemp & "</NormalTravelTimeCoefficient>")
        End If
        strTemp = _BusDispersalType.SaveToXml()
        If strTemp = "" Then
            writer.Write("<BusDispersalType/>")
        Else
            writer.Write("<BusDispersalType>" & strTemp & "</BusDispersalType>")
        End If
        strTemp = _BusDispersionCoefficient1.SaveToXml()
        If strTemp = "" Then
            writer.Write("<BusDispersionCoefficient1/>")
        Else
            writer.Write("<BusDispersionCoefficient1>" & strTemp & "</BusDispersionCoefficient1>")
        End If
        strTemp = _BusDispersionCoefficient2.SaveToXml()
        If strTemp = "" Then
            writer.Write("<BusDispersionCoefficient2/>")
        Else
            writer.Write("<BusDispersionCoefficient2>" & strTemp & "</BusDispersionCoefficient2>")
        End If
        strTemp = _BusTravelTimeCoefficient1.SaveToXml()
        If strTemp = "" Then
            writer.Write("<BusTravelTimeCoefficient1/>")
        Else
            writer.Write("<BusTravelTimeCoefficient1>" & strTemp & "</BusTravelTimeCoefficient1>")
        End If
        strTemp = _BusTravelTimeCoefficient2.SaveToXml()
        If strTemp = "" Then
            writer.Write("<BusTravelTimeCoefficient2/>")
        Else
            writer.Write("<BusTravelTimeCoefficient2>" & strTemp & "</BusTravelTimeCoefficient2>")
        End If
        strTemp = _TramDispersalType.SaveToXml()
        If strTemp = "" Then
            writer.Write("<TramDispersalType/>")
        Else
            writer.Write("<TramDispersalType>" & strTemp & "</TramDispersalType>")
        End If
        strTemp = _TramDispersionCoefficient1.SaveToXml()
        If strTemp = "" Then
            writer.Write("<TramDispersionCoefficient1/>")
        Else
            writer.Write("<TramDispersionCoefficient1>" & strTemp & "</TramDispersionCoefficient1>")
        End If
        strTemp = _TramDispersionCoefficient2.SaveToXml()
        If strTemp = "" Then
            writer.Write("<TramDispersionCoefficient2/>")
        Else
            writer.Write("<TramDispersionCoefficient2>" & strTemp & "</TramDispersionCoefficient2>")
        End If
        strTemp = _TramTravelTimeCoefficient1.SaveToXml()
        If strTemp = "" Then
            writer.Write("<TramTravelTimeCoefficient1/>")
        Else
            writer.Write("<TramTravelTimeCoefficient1>" & strTemp & "</TramTravelTimeCoefficient1>")
        End If
        strTemp = _TramTravelTimeCoefficient2.SaveToXml()
        If strTemp = "" Then
            writer.Write("<TramTravelTimeCoefficient2/>")
        Else
            writer.Write("<TramTravelTimeCoefficient2>" & strTemp & "</TramTravelTimeCoefficient2>")
        End If
        ' The boolean children are written through WriteXml, which here returns a string instead
        ' of taking an XML node.
        strTemp = _UseBusNetworkDefaultAcceleration.WriteXml()
        If strTemp = "" Then
            writer.Write("<UseBusNetworkDefaultAcceleration/>")
        Else
            writer.Write("<UseBusNetworkDefaultAcceleration>" & strTemp & "</UseBusNetworkDefaultAcceleration>")
        End If
        ' DoubleField and ScalarNode children supply their text through ToXmlValue.
        strTemp = _BusAcceleration.ToXmlValue()
        If strTemp = "" Then
            writer.Write("<BusAcceleration/>")
        Else
            writer.Write("<BusAcceleration>" & strTemp & "</BusAcceleration>")
        End If
        strTemp = _UseTramNetworkDefaultAcceleration.WriteXml()
        If strTemp = "" Then
            writer.Write("<UseTramNetworkDefaultAcceleration/>")
        Else
            writer.Write("<UseTramNetworkDefaultAcceleration>" & strTemp & "</UseTramNetworkDefaultAcceleration>")
        End If
        strTemp = _TramAcceleration.ToXmlValue()
        If strTemp = "" Then
            writer.Write("<TramAcceleration/>")
        Else
            writer.Write("<TramAcceleration>" & strTemp & "</TramAcceleration>")
        End If
        strTemp = _InitialQueue.ToXmlValue()
        If strTemp = "" Then
            writer.Write("<InitialQueue/>")
        Else
            writer.Write("<InitialQueue>" & strTemp & "</InitialQueue>")
        End If
        strTemp = _TypeOfVehicleInService.SaveToXml()
        If strTemp = "" Then
            writer.Write("<TypeOfVehicleInService/>")
        Else
            writer.Write("<TypeOfVehicleInService>" & strTemp & "</TypeOfVehicleInService>")
        End If
        strTemp = _VehicleInService.SaveToXml()
        If strTemp = "" Then
            writer.Write("<VehicleInService/>")
        Else
            writer.Write("<VehicleInService>" & strTemp & "</VehicleInService>")
        End If
        strTemp = _TypeOfRandomParameter.SaveToXml()
        If strTemp = "" Then
            writer.Write("<TypeOfRandomParameter/>")
        Else
            writer.Write("<TypeOfRandomParameter>" & strTemp & "</TypeOfRandomParameter>")
        End If
        strTemp = _RandomParameter.ToXmlValue()
        If strTemp = "" Then
            writer.Write("<RandomParameter/>")
        Else
            writer.Write("<RandomParameter>" & strTemp & "</RandomParameter>")
        End If
        strTemp = _AutoCycleTime.WriteXml()
        If strTemp = "" Then
            writer.Write("<AutoCycleTime/>")
        Else
            writer.Write("<AutoCycleTime>" & strTemp & "</AutoCycleTime>")
        End If
        ' The MetaString and both group children supply their text through GetXmlText.
        strTemp = _CycleTimeControllerStream.GetXmlText()
        If strTemp = "" Then
            writer.Write("<CycleTimeControllerStream/>")
        Else
            writer.Write("<CycleTimeControllerStream>" & strTemp & "</CycleTimeControllerStream>")
        End If
        strTemp = _CycleTime.SaveToXml()
        If strTemp = "" Then
            writer.Write("<CycleTime/>")
        Else
            writer.Write("<CycleTime>" & strTemp & "</CycleTime>")
        End If
        strTemp = _AnalysisSetDataGroup.GetXmlText()
        If strTemp = "" Then
            writer.Write("<AnalysisSetDataGroup/>")
        Else
            writer.Write("<AnalysisSetDataGroup>" & strTemp & "</AnalysisSetDataGroup>")
        End If
        strTemp = _DemandSetDataGroup.GetXmlText()
        If strTemp = "" Then
            writer.Write("<DemandSetDataGroup/>")
        Else
            writer.Write("<DemandSetDataGroup>" & strTemp & "</DemandSetDataGroup>")
        End If
        ' WriteLine closes the element and ends the line of child elements; the writer is neither
        ' flushed nor closed here.
        writer.WriteLine("</Advanced>")
    End Sub

    ''' <summary>
    ''' One handler serves every child named in the Handles clause. Because the fields are
    ''' WithEvents, each node assigned to them is connected here automatically, and a child left out
    ''' of this list would not reach DataChangedEvent when it changes.
    ''' </summary>
    Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _
            _NormalDispersalType.DataChangedEvent, _
            _NormalDispersalCoefficient.DataChangedEvent, _
            _NormalTravelTimeCoefficient.DataChangedEvent, _
            _BusDispersalType.DataChangedEvent, _
            _BusDispersionCoefficient1.DataChangedEvent, _
            _BusDispersionCoefficient2.DataChangedEvent, _
            _BusTravelTimeCoefficient1.DataChangedEvent, _
            _BusTravelTimeCoefficient2.DataChangedEvent, _
            _TramDispersalType.DataChangedEvent, _
            _TramDispersionCoefficient1.DataChangedEvent, _
            _TramDispersionCoefficient2.DataChangedEvent, _
            _TramTravelTimeCoefficient1.DataChangedEvent, _
            _TramTravelTimeCoefficient2.DataChangedEvent, _
            _UseBusNetworkDefaultAcceleration.DataChangedEvent, _
            _BusAcceleration.DataChangedEvent, _
            _UseTramNetworkDefaultAcceleration.DataChangedEvent, _
            _TramAcceleration.DataChangedEvent, _
            _InitialQueue.DataChangedEvent, _
            _TypeOfVehicleInService.DataChangedEvent, _
            _VehicleInService.DataChangedEvent, _
            _TypeOfRandomParameter.DataChangedEvent, _
            _RandomParameter.DataChangedEvent, _
            _AutoCycleTime.DataChangedEvent, _
            _CycleTimeControllerStream.DataChangedEvent, _
            _CycleTime.DataChangedEvent, _
            _AnalysisSetDataGroup.DataChangedEvent, _
            _DemandSetDataGroup.DataChangedEvent
        ' sender is passed on unchanged, so a listener receives the child node that changed rather
        ' than this object and can tell which setting changed by comparing it with the properties
        ' above.
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

End Class
End Namespace
