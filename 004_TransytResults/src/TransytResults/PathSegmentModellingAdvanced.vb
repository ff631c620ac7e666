' Holds the advanced settings of a path segment model as twenty-seven child data nodes, each tied
' to this object and to a schema element, and exposes them read-only, twenty-five of them through
' IAdvancedOptions. The children are built in a constructor, either by name with optional defaults
' or from another instance's schemas. Merge chains the cloning constructor with AddChild to
' produce a copy carrying this object's values under a new parent. WriteXml loads the children
' from same-named child elements of an XML node, and WriteText writes them back out inside an
' Advanced element using the same names, so the two lists must be kept in step when a child is
' added or renamed. Every child's DataChangedEvent is re-raised as this object's own event, and
' Dispose releases all children and the parent link.
Imports Framework.DataModel.Types
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes

Namespace TransytResults

    ''' <summary>
    ''' The members marked Implements IHierarchyNode compile only because one of the listed
    ''' interfaces brings IHierarchyNode in, so each instance acts as a node in the model hierarchy
    ''' with a parent, a schema and a change event.
    ''' </summary>
    Public Class PathSegmentModellingAdvanced
        Implements IDisposable, IModelObject, IAdvancedOptions

#Region "  PathSegmentModellingAdvanced Declarations "

        ''' <summary>
        ''' Raised by ChildDataChanged whenever any child node raises its own DataChangedEvent; the
        ''' child's sender and arguments are passed through unchanged, so a listener here sees which
        ''' child changed rather than this object.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' Set by both constructors and cleared by Dispose(True); it cannot be ReadOnly because
        ''' Dispose assigns Nothing to it, after which Parent returns Nothing.
        ''' </summary>
        Private _Parent As PathSegmentModelling
        ''' <summary>
        ''' Fixed at construction: looked up under the parent's schema in the main constructor, or
        ''' taken from the source object in the cloning constructor. WriteText passes it to the
        ''' permission check that decides whether anything is written.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' Every child is declared WithEvents so ChildDataChanged can handle its DataChangedEvent;
        ''' assigning Nothing to one of these fields in Dispose also detaches that handler. Each
        ''' child receives Me as its owner when constructed.
        ''' </summary>
        Private WithEvents _NormalDispersalType As DispersionTypeNode
        ''' <summary>
        ''' Normal, bus and tram traffic each get a dispersal type node, but normal traffic has one
        ''' dispersion and one travel-time coefficient while bus and tram have two of each; all
        ''' coefficients are IntNode and share the SaveToXml and LoadFromXml pair.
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
        ''' <summary>
        ''' Stored as a DoubleField rather than an IntNode, so WriteText serialises it with
        ''' ToXmlValue while WriteXml still loads it with LoadFromXml.
        ''' </summary>
        Private WithEvents _BusAcceleration As DoubleField
        Private WithEvents _UseTramNetworkDefaultAcceleration As BoolDataItem
        Private WithEvents _TramAcceleration As DoubleField
        ''' <summary>
        ''' InitialQueue is the only ScalarNode; like the three DoubleField children it is written
        ''' through ToXmlValue.
        ''' </summary>
        Private WithEvents _InitialQueue As ScalarNode
        ''' <summary>
        ''' The three setting children each have their own node class, and all three load with
        ''' LoadFromXml and write with SaveToXml.
        ''' </summary>
        Private WithEvents _TypeOfVehicleInService As LinkVehicleInServiceSetting
        Private WithEvents _VehicleInService As VehicleInServiceInclusionSetting
        Private WithEvents _TypeOfRandomParameter As RandomParameterSetting
        Private WithEvents _RandomParameter As DoubleField
        Private WithEvents _AutoCycleTime As BoolDataItem
        ''' <summary>
        ''' The only MetaString child, with its own ReadXml and GetXmlText pair instead of the
        ''' LoadFromXml and SaveToXml used by the numeric nodes.
        ''' </summary>
        Private WithEvents _CycleTimeControllerStream As MetaString
        Private WithEvents _CycleTime As IntNode
        ''' <summary>
        ''' These last two children are not part of IAdvancedOptions, are skipped by the default
        ''' initialisation in the main constructor, and are merged in AddChild through their own
        ''' AddChild rather than CopyFrom.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

        ''' <summary>
        ''' Typed access to the owning PathSegmentModelling; returns Nothing once Dispose(True) has
        ''' run.
        ''' </summary>
        Public ReadOnly Property Parent() As PathSegmentModelling
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Gives the same parent as an IModelObject for hierarchy walks; it is private, so callers
        ''' reach it only through the IHierarchyNode interface.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' The schema element this object was built against; a copy made by the cloning constructor
        ''' or Merge holds the same element reference.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Each child property returns the live child node held in the field, so callers change the
        ''' stored setting by acting on the returned node; every one of them returns Nothing after
        ''' Dispose(True).
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property NormalDispersalType() As DispersionTypeNode Implements IAdvancedOptions.NormalDispersalType
            Get
                Return _NormalDispersalType
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property NormalDispersalCoefficient() As IntNode Implements IAdvancedOptions.NormalDispersalCoefficient
            Get
                Return _NormalDispersalCoefficient
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property NormalTravelTimeCoefficient() As IntNode Implements IAdvancedOptions.NormalTravelTimeCoefficient
            Get
                Return _NormalTravelTimeCoefficient
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property BusDispersalType() As DispersionTypeNode Implements IAdvancedOptions.BusDispersalType
            Get
                Return _BusDispersalType
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property BusDispersionCoefficient1() As IntNode Implements IAdvancedOptions.BusDispersionCoefficient1
            Get
                Return _BusDispersionCoefficient1
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property BusDispersionCoefficient2() As IntNode Implements IAdvancedOptions.BusDispersionCoefficient2
            Get
                Return _BusDispersionCoefficient2
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property BusTravelTimeCoefficient1() As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient1
            Get
                Return _BusTravelTimeCoefficient1
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property BusTravelTimeCoefficient2() As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient2
            Get
                Return _BusTravelTimeCoefficient2
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property TramDispersalType() As DispersionTypeNode Implements IAdvancedOptions.TramDispersalType
            Get
                Return _TramDispersalType
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property TramDispersionCoefficient1() As IntNode Implements IAdvancedOptions.TramDispersionCoefficient1
            Get
                Return _TramDispersionCoefficient1
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property TramDispersionCoefficient2() As IntNode Implements IAdvancedOptions.TramDispersionCoefficient2
            Get
                Return _TramDispersionCoefficient2
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property TramTravelTimeCoefficient1() As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient1
            Get
                Return _TramTravelTimeCoefficient1
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property TramTravelTimeCoefficient2() As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient2
            Get
                Return _TramTravelTimeCoefficient2
            End Get
        End Property

        ''' <summary>
        ''' A separate BoolDataItem kept beside BusAcceleration; it loads with ReadXml and writes
        ''' with WriteXml, unlike the DoubleField next to it, and this class enforces no link
        ''' between the flag and the acceleration value.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property UseBusNetworkDefaultAcceleration() As BoolDataItem Implements IAdvancedOptions.UseBusNetworkDefaultAcceleration
            Get
                Return _UseBusNetworkDefaultAcceleration
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property BusAcceleration() As DoubleField Implements IAdvancedOptions.BusAcceleration
            Get
                Return _BusAcceleration
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property UseTramNetworkDefaultAcceleration() As BoolDataItem Implements IAdvancedOptions.UseTramNetworkDefaultAcceleration
            Get
                Return _UseTramNetworkDefaultAcceleration
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property TramAcceleration() As DoubleField Implements IAdvancedOptions.TramAcceleration
            Get
                Return _TramAcceleration
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property InitialQueue() As ScalarNode Implements IAdvancedOptions.InitialQueue
            Get
                Return _InitialQueue
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property TypeOfVehicleInService() As LinkVehicleInServiceSetting Implements IAdvancedOptions.TypeOfVehicleInService
            Get
                Return _TypeOfVehicleInService
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property VehicleInService() As VehicleInServiceInclusionSetting Implements IAdvancedOptions.VehicleInService
            Get
                Return _VehicleInService
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property TypeOfRandomParameter() As RandomParameterSetting Implements IAdvancedOptions.TypeOfRandomParameter
            Get
                Return _TypeOfRandomParameter
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property RandomParameter() As DoubleField Implements IAdvancedOptions.RandomParameter
            Get
                Return _RandomParameter
            End Get
        End Property

        ''' <summary>
        ''' AutoCycleTime, CycleTimeControllerStream and CycleTime are three independent children;
        ''' nothing in this class enforces any relation between them.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property AutoCycleTime() As BoolDataItem Implements IAdvancedOptions.AutoCycleTime
            Get
                Return _AutoCycleTime
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property CycleTimeControllerStream() As MetaString Implements IAdvancedOptions.CycleTimeControllerStream
            Get
                Return _CycleTimeControllerStream
            End Get
        End Property

        <CollectionItem(True, False)> _
        Public ReadOnly Property CycleTime() As IntNode Implements IAdvancedOptions.CycleTime
            Get
                Return _CycleTime
            End Get
        End Property

        ''' <summary>
        ''' Outside IAdvancedOptions, so it is reachable only through this concrete type; AddChild
        ''' merges it with AddChild, not CopyFrom.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Also outside IAdvancedOptions; it is loaded with ReadXml, written with GetXmlText and
        ''' merged with AddChild.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
            Get
                Return _DemandSetDataGroup
            End Get
        End Property

#End Region 'PathSegmentModellingAdvanced Declarations

#Region "  Constructors "

        ''' <summary>
        ''' Convenience constructor that always runs the default initialisation by passing
        ''' SetDefaults as True.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentModelling)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Builds every child by name, and the same name strings are the XML element names that
        ''' WriteXml searches for and WriteText emits. With SetDefaults False the children are left
        ''' in whatever state their own constructors give them.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentModelling, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            ' The parent's Schema is read before any child exists, so the parent must already have
            ' its schema set; a parent with Schema Nothing makes this line throw a
            ' NullReferenceException. The key Advanced is also the wrapping element name written
            ' by WriteText.
            _Schema = _Parent.Schema.Children("Advanced")
            ' Children are created in the order their fields are declared, each given Me as its
            ' owner and the name that identifies it.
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
            _CycleTimeControllerStream = New MetaString(Me, "CycleTimeControllerStream")
            _CycleTime = New IntNode(Me, "CycleTime")
            ' The two data groups are created like the other children but are left out of the
            ' initialisation block below.
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

            ' Only the first twenty-five children go through InitializeFieldValue;
            ' AnalysisSetDataGroup and DemandSetDataGroup are left as constructed even when
            ' SetDefaults is True.
            If SetDefaults Then
                ' InitializeFieldValue is called once per child in declaration order and receives
                ' only the child node, so anything it sets is derived from that node alone.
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
        ''' Cloning constructor: builds fresh child instances on the same schema elements as
        ''' itemToClone's children but copies no values and applies no defaults; Merge follows it
        ''' with AddChild to fill the values in. itemToClone must not be disposed, because its child
        ''' fields would be Nothing and the Schema reads below would throw.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentModelling, ByVal itemToClone As PathSegmentModellingAdvanced)
            _Parent = parentIn
            ' Takes the source's schema instead of looking under parentIn's schema, so parentIn's
            ' own schema is never read here and the copy keeps the source's schema even under a
            ' different parent.
            _Schema = itemToClone.Schema
            ' Passing a schema element instead of a name gives each new child exactly the schema
            ' its source child had, while the child itself is a new, separate instance.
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
            _CycleTimeControllerStream = New MetaString(Me, itemToClone._CycleTimeControllerStream.Schema)
            _CycleTime = New IntNode(Me, itemToClone._CycleTime.Schema)
            ' The data groups are built from their source's schemas as well; their contents arrive
            ' only when AddChild runs, as Merge does.
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        End Sub

#End Region 'Constructors

#Region "  IDisposable Support "

        ''' <summary>
        ''' Becomes True on the first call to either Dispose overload and is never reset.
        ''' </summary>
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Dispose Method for the current instance of the class.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal Disposing As Boolean)
            ' A second call skips the release block, which matters because the child fields are
            ' already Nothing and calling Dispose on them would throw a NullReferenceException.
            If Not _IsDisposed Then
                ' With Disposing False no child is touched; only the flag below is set.
                If Disposing Then
                    ' Each child is disposed and then set to Nothing; because the field is
                    ' WithEvents, the assignment also removes the ChildDataChanged handler, so a
                    ' disposed child can no longer raise this object's DataChangedEvent.
                    _NormalDispersalType.Dispose()
                    _NormalDispersalType = Nothing
                    _NormalDispersalCoefficient.Dispose()
                    _NormalDispersalCoefficient = Nothing
                    _NormalTravelTimeCoefficient.Dispose()
                    _NormalTravelTimeCoefficient = Nothing
                    _BusDispersalType.Dispose()
                    _BusDispersalType = Nothing
                    _BusDispersionCoefficient1.Dispose()
                    _BusDispersionCoefficient1 = Nothing
                    _BusDispersionCoefficient2.Dispose()
                    _BusDispersionCoefficient2 = Nothing
                    _BusTravelTimeCoefficient1.Dispose()
                    _BusTravelTimeCoefficient1 = Nothing
                    _BusTravelTimeCoefficient2.Dispose()
                    _BusTravelTimeCoefficient2 = Nothing
                    _TramDispersalType.Dispose()
                    _TramDispersalType = Nothing
                    _TramDispersionCoefficient1.Dispose()
                    _TramDispersionCoefficient1 = Nothing
                    _TramDispersionCoefficient2.Dispose()
                    _TramDispersionCoefficient2 = Nothing
                    _TramTravelTimeCoefficient1.Dispose()
                    _TramTravelTimeCoefficient1 = Nothing
                    _TramTravelTimeCoefficient2.Dispose()
                    _TramTravelTimeCoefficient2 = Nothing
                    _UseBusNetworkDefaultAcceleration.Dispose()
                    _UseBusNetworkDefaultAcceleration = Nothing
                    _BusAcceleration.Dispose()
                    _BusAcceleration = Nothing
                    _UseTramNetworkDefaultAcceleration.Dispose()
                    _UseTramNetworkDefaultAcceleration = Nothing
                    _TramAcceleration.Dispose()
                    _TramAcceleration = Nothing
                    _InitialQueue.Dispose()
                    _InitialQueue = Nothing
                    _TypeOfVehicleInService.Dispose()
                    _TypeOfVehicleInService = Nothing
                    _VehicleInService.Dispose()
                    _VehicleInService = Nothing
                    _TypeOfRandomParameter.Dispose()
                    _TypeOfRandomParameter = Nothing
                    _RandomParameter.Dispose()
                    _RandomParameter = Nothing
                    _AutoCycleTime.Dispose()
                    _AutoCycleTime = Nothing
                    _CycleTimeControllerStream.Dispose()
                    _CycleTimeControllerStream = Nothing
                    _CycleTime.Dispose()
                    _CycleTime = Nothing
                    ' The two data groups are released last among the children, just before the
                    ' parent link is dropped.
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _DemandSetDataGroup.Dispose()
                    _DemandSetDataGroup = Nothing
                    ' After this, Parent and IHierarchyNode.Parent return Nothing; the ReadOnly
                    ' schema reference is kept.
                    _Parent = Nothing
                End If
            End If
            ' Set outside both Ifs, so a call with Disposing False also marks the object disposed,
            ' and any later call, including Dispose(True), then releases nothing.
            _IsDisposed = True
        End Sub

        ''' <summary>
        ''' Disposes the current instance of the class.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Runs the release path with Disposing True, which disposes every child and clears the
            ' parent link on the first call only.
            Dispose(True)
            ' Tells the runtime not to run a finalizer for this object, as its release has already
            ' been done.
            GC.SuppressFinalize(Me)
        End Sub

#End Region 'IDisposable Support

#Region "  Public Methods "

        ''' <summary>
        ''' Returns a new object under parentIn with this object's schema and values: the cloning
        ''' constructor builds empty children on the same schemas, then AddChild(Me) copies each
        ''' value in. parentIn must be a PathSegmentModelling or DirectCast throws
        ''' InvalidCastException; this object's own fields are not reassigned.
        ''' </summary>
        Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newItem As New PathSegmentModellingAdvanced(DirectCast(parentIn, PathSegmentModelling), Me)
            ' Copying has to follow construction because the target children must exist first; the
            ' argument here is the source of the values, not a child being attached.
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Copies every child value from itemToCopy into this object's existing children, which
        ''' stay the same instances. itemToCopy must be an PathSegmentModellingAdvanced, or DirectCast throws
        ''' InvalidCastException. It must not be disposed, since its properties would return
        ''' Nothing.
        ''' </summary>
        Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
            With DirectCast(itemToCopy, PathSegmentModellingAdvanced)
                ' Each target child keeps its instance, so the ChildDataChanged wiring and anyone
                ' holding a reference to the child stay in place while values arrive.
                _NormalDispersalType.CopyFrom(.NormalDispersalType)
                _NormalDispersalCoefficient.CopyFrom(.NormalDispersalCoefficient)
                _NormalTravelTimeCoefficient.CopyFrom(.NormalTravelTimeCoefficient)
                _BusDispersalType.CopyFrom(.BusDispersalType)
                _BusDispersionCoefficient1.CopyFrom(.BusDispersionCoefficient1)
                _BusDispersionCoefficient2.CopyFrom(.BusDispersionCoefficient2)
                _BusTravelTimeCoefficient1.CopyFrom(.BusTravelTimeCoefficient1)
                _BusTravelTimeCoefficient2.CopyFrom(.BusTravelTimeCoefficient2)
                _TramDispersalType.CopyFrom(.TramDispersalType)
                _TramDispersionCoefficient1.CopyFrom(.TramDispersionCoefficient1)
                _TramDispersionCoefficient2.CopyFrom(.TramDispersionCoefficient2)
                _TramTravelTimeCoefficient1.CopyFrom(.TramTravelTimeCoefficient1)
                _TramTravelTimeCoefficient2.CopyFrom(.TramTravelTimeCoefficient2)
                _UseBusNetworkDefaultAcceleration.CopyFrom(.UseBusNetworkDefaultAcceleration)
                _BusAcceleration.CopyFrom(.BusAcceleration)
                _UseTramNetworkDefaultAcceleration.CopyFrom(.UseTramNetworkDefaultAcceleration)
                _TramAcceleration.CopyFrom(.TramAcceleration)
                _InitialQueue.CopyFrom(.InitialQueue)
                _TypeOfVehicleInService.CopyFrom(.TypeOfVehicleInService)
                _VehicleInService.CopyFrom(.VehicleInService)
                _TypeOfRandomParameter.CopyFrom(.TypeOfRandomParameter)
                _RandomParameter.CopyFrom(.RandomParameter)
                _AutoCycleTime.CopyFrom(.AutoCycleTime)
                _CycleTimeControllerStream.CopyFrom(.CycleTimeControllerStream)
                _CycleTime.CopyFrom(.CycleTime)
                ' The two data groups are merged through their own AddChild, passing the source
                ' group as the item to copy, instead of CopyFrom.
                _AnalysisSetDataGroup.AddChild(.AnalysisSetDataGroup)
                _DemandSetDataGroup.AddChild(.DemandSetDataGroup)
            End With
        End Sub

        ''' <summary>
        ''' Loads rather than writes: each child is filled from the child element of xmlNode with
        ''' the matching name. An absent element is skipped, so that child keeps the value it
        ''' already had, such as the constructor's default.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml
            Dim xmlRecord As Xml.XmlNode

            ' SelectSingleNode takes an XPath expression; a bare name matches only direct child
            ' elements of xmlNode, and when several share the name only the first is used.
            xmlRecord = xmlNode.SelectSingleNode("NormalDispersalType")
            ' SelectSingleNode returns Nothing for a missing element; the guard stops the child's
            ' loader from being called with Nothing.
            If Not xmlRecord Is Nothing Then
                _NormalDispersalType.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("NormalDispersalCoefficient")
            If Not xmlRecord Is Nothing Then
                _NormalDispersalCoefficient.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("NormalTravelTimeCoefficient")
            If Not xmlRecord Is Nothing Then
                _NormalTravelTimeCoefficient.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("BusDispersalType")
            If Not xmlRecord Is Nothing Then
                _BusDispersalType.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("BusDispersionCoefficient1")
            If Not xmlRecord Is Nothing Then
                _BusDispersionCoefficient1.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("BusDispersionCoefficient2")
            If Not xmlRecord Is Nothing Then
                _BusDispersionCoefficient2.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("BusTravelTimeCoefficient1")
            If Not xmlRecord Is Nothing Then
                _BusTravelTimeCoefficient1.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("BusTravelTimeCoefficient2")
            If Not xmlRecord Is Nothing Then
                _BusTravelTimeCoefficient2.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("TramDispersalType")
            If Not xmlRecord Is Nothing Then
                _TramDispersalType.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("TramDispersionCoefficient1")
            If Not xmlRecord Is Nothing Then
                _TramDispersionCoefficient1.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("TramDispersionCoefficient2")
            If Not xmlRecord Is Nothing Then
                _TramDispersionCoefficient2.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("TramTravelTimeCoefficient1")
            If Not xmlRecord Is Nothing Then
                _TramTravelTimeCoefficient1.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("TramTravelTimeCoefficient2")
            If Not xmlRecord Is Nothing Then
                _TramTravelTimeCoefficient2.LoadFromXml(xmlRecord)
            End If

            ' The BoolDataItem children, this one, UseTramNetworkDefaultAcceleration and
            ' AutoCycleTime, load with ReadXml rather than LoadFromXml, matching the WriteXml call
            ' WriteText makes for them.
            xmlRecord = xmlNode.SelectSingleNode("UseBusNetworkDefaultAcceleration")
            If Not xmlRecord Is Nothing Then
                _UseBusNetworkDefaultAcceleration.ReadXml(xmlRecord)
            End If

            ' DoubleField children load with LoadFromXml, the same call the IntNode children use,
            ' although WriteText saves them with ToXmlValue.
            xmlRecord = xmlNode.SelectSingleNode("BusAcceleration")
            If Not xmlRecord Is Nothing Then
                _BusAcceleration.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("UseTramNetworkDefaultAcceleration")
            If Not xmlRecord Is Nothing Then
                _UseTramNetworkDefaultAcceleration.ReadXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("TramAcceleration")
            If Not xmlRecord Is Nothing Then
                _TramAcceleration.LoadFromXml(xmlRecord)
            End If

            ' The ScalarNode loads through LoadFromXml as well.
            xmlRecord = xmlNode.SelectSingleNode("InitialQueue")
            If Not xmlRecord Is Nothing Then
                _InitialQueue.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("TypeOfVehicleInService")
            If Not xmlRecord Is Nothing Then
                _TypeOfVehicleInService.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("VehicleInService")
            If Not xmlRecord Is Nothing Then
                _VehicleInService.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("TypeOfRandomParameter")
            If Not xmlRecord Is Nothing Then
                _TypeOfRandomParameter.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("RandomParameter")
            If Not xmlRecord Is Nothing Then
                _RandomParameter.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("AutoCycleTime")
            If Not xmlRecord Is Nothing Then
                _AutoCycleTime.ReadXml(xmlRecord)
            End If

            ' The MetaString and both data groups load with ReadXml; each is handed its whole
            ' element and reads what lies inside it.
            xmlRecord = xmlNode.SelectSingleNode("CycleTimeControllerStream")
            If Not xmlRecord Is Nothing Then
                _CycleTimeControllerStream.ReadXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("CycleTime")
            If Not xmlRecord Is Nothing Then
                _CycleTime.LoadFromXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
            If Not xmlRecord Is Nothing Then
                _AnalysisSetDataGroup.ReadXml(xmlRecord)
            End If

            xmlRecord = xmlNode.SelectSingleNode("DemandSetDataGroup")
            If Not xmlRecord Is Nothing Then
                _DemandSetDataGroup.ReadXml(xmlRecord)
            End If

        End Sub

        ''' <summary>
        ''' Writes this object as an Advanced element with the children in declaration order under
        ''' the names WriteXml looks for. The opening and closing tags use WriteLine and each child
        ''' uses Write, so all children end up on one line between them.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            Dim strXML As String
            ' When the permission check returns False nothing at all is written, not even an empty
            ' Advanced element; loading such output finds no child elements, so every child keeps
            ' its current value.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.WriteLine("<" + "Advanced" + ">")

                ' The child's text is inserted as-is between the tags, so it must already be valid
                ' XML content; an empty string becomes a self-closing element. For example, a
                ' result of 3 gives <NormalDispersalType>3</NormalDispersalType>, and an empty
                ' result gives <NormalDispersalType/>.
                strXML = _NormalDispersalType.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<NormalDispersalType/>")
                Else
                    streamWriter.Write("<NormalDispersalType>" + strXML + "</NormalDispersalType>")
                End If


                strXML = _NormalDispersalCoefficient.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<NormalDispersalCoefficient/>")
                Else
                    streamWriter.Write("<NormalDispersalCoefficient>" + strXML + "</NormalDispersalCoefficient>")
                End If


                strXML = _NormalTravelTimeCoefficient.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<NormalTravelTimeCoefficient/>")
                Else
                    streamWriter.Write("<NormalTravelTimeCoefficient>" + strXML + "</NormalTravelTimeCoefficient>")
                End If


                strXML = _BusDispersalType.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<BusDispersalType/>")
                Else
                    streamWriter.Write("<BusDispersalType>" + strXML + "</BusDispersalType>")
                End If


                strXML = _BusDispersionCoefficient1.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<BusDispersionCoefficient1/>")
                Else
                    streamWriter.Write("<BusDispersionCoefficient1>" + strXML + "</BusDispersionCoefficient1>")
                End If


                strXML = _BusDispersionCoefficient2.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<BusDispersionCoefficient2/>")
                Else
                    streamWriter.Write("<BusDispersionCoefficient2>" + strXML + "</BusDispersionCoefficient2>")
                End If


                strXML = _BusTravelTimeCoefficient1.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<BusTravelTimeCoefficient1/>")
                Else
                    streamWriter.Write("<BusTravelTimeCoefficient1>" + strXML + "</BusTravelTimeCoefficient1>")
                End If


                strXML = _BusTravelTimeCoefficient2.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<BusTravelTimeCoefficient2/>")
                Else
                    streamWriter.Write("<BusTravelTimeCoefficient2>" + strXML + "</BusTravelTimeCoefficient2>")
                End If


                strXML = _TramDispersalType.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<TramDispersalType/>")
                Else
                    streamWriter.Write("<TramDispersalType>" + strXML + "</TramDispersalType>")
                End If


                strXML = _TramDispersionCoefficient1.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<TramDispersionCoefficient1/>")
                Else
                    streamWriter.Write("<TramDispersionCoefficient1>" + strXML + "</TramDispersionCoefficient1>")
                End If


                strXML = _TramDispersionCoefficient2.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<TramDispersionCoefficient2/>")
                Else
                    streamWriter.Write("<TramDispersionCoefficient2>" + strXML + "</TramDispersionCoefficient2>")
                End If


                strXML = _TramTravelTimeCoefficient1.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<TramTravelTimeCoefficient1/>")
                Else
                    streamWriter.Write("<TramTravelTimeCoefficient1>" + strXML + "</TramTravelTimeCoefficient1>")
                End If


                strXML = _TramTravelTimeCoefficient2.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<TramTravelTimeCoefficient2/>")
                Else
                    streamWriter.Write("<TramTravelTimeCoefficient2>" + strXML + "</TramTravelTimeCoefficient2>")
                End If


                ' BoolDataItem children produce their text through WriteXml, the counterpart of
                ' the ReadXml used when loading.
                strXML = _UseBusNetworkDefaultAcceleration.WriteXml()
                If strXML = "" Then
                    streamWriter.Write("<UseBusNetworkDefaultAcceleration/>")
                Else
                    streamWriter.Write("<UseBusNetworkDefaultAcceleration>" + strXML + "</UseBusNetworkDefaultAcceleration>")
                End If


                ' DoubleField and ScalarNode children produce their text through ToXmlValue; an
                ' empty result takes the self-closing branch like every other child.
                strXML = _BusAcceleration.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<BusAcceleration/>")
                Else
                    streamWriter.Write("<BusAcceleration>" + strXML + "</BusAcceleration>")
                End If


                strXML = _UseTramNetworkDefaultAcceleration.WriteXml()
                If strXML = "" Then
                    streamWriter.Write("<UseTramNetworkDefaultAcceleration/>")
                Else
                    streamWriter.Write("<UseTramNetworkDefaultAcceleration>" + strXML + "</UseTramNetworkDefaultAcceleration>")
                End If


                strXML = _TramAcceleration.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<TramAcceleration/>")
                Else
                    streamWriter.Write("<TramAcceleration>" + strXML + "</TramAcceleration>")
                End If


                ' The ScalarNode's output also comes from ToXmlValue, unlike the IntNode children
                ' which use SaveToXml.
                strXML = _InitialQueue.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<InitialQueue/>")
                Else
                    streamWriter.Write("<InitialQueue>" + strXML + "</InitialQueue>")
                End If


                ' The three setting children use SaveToXml, matching the LoadFromXml call used on
                ' them when loading.
                strXML = _TypeOfVehicleInService.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<TypeOfVehicleInService/>")
                Else
                    streamWriter.Write("<TypeOfVehicleInService>" + strXML + "</TypeOfVehicleInService>")
                End If


                strXML = _VehicleInService.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<VehicleInService/>")
                Else
                    streamWriter.Write("<VehicleInService>" + strXML + "</VehicleInService>")
                End If


                strXML = _TypeOfRandomParameter.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<TypeOfRandomParameter/>")
                Else
                    streamWriter.Write("<TypeOfRandomParameter>" + strXML + "</TypeOfRandomParameter>")
                End If


                strXML = _RandomParameter.ToXmlValue()
                If strXML = "" Then
                    streamWriter.Write("<RandomParameter/>")
                Else
                    streamWriter.Write("<RandomParameter>" + strXML + "</RandomParameter>")
                End If


                strXML = _AutoCycleTime.WriteXml()
                If strXML = "" Then
                    streamWriter.Write("<AutoCycleTime/>")
                Else
                    streamWriter.Write("<AutoCycleTime>" + strXML + "</AutoCycleTime>")
                End If


                ' The MetaString and both data groups provide their text through GetXmlText, which
                ' is placed unchanged inside the wrapper element.
                strXML = _CycleTimeControllerStream.GetXmlText()
                If strXML = "" Then
                    streamWriter.Write("<CycleTimeControllerStream/>")
                Else
                    streamWriter.Write("<CycleTimeControllerStream>" + strXML + "</CycleTimeControllerStream>")
                End If


                ' CycleTime is an IntNode, so it is saved with SaveToXml like the coefficient
                ' children.
                strXML = _CycleTime.SaveToXml()
                If strXML = "" Then
                    streamWriter.Write("<CycleTime/>")
                Else
                    streamWriter.Write("<CycleTime>" + strXML + "</CycleTime>")
                End If


                strXML = _AnalysisSetDataGroup.GetXmlText()
                If strXML = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" + strXML + "</AnalysisSetDataGroup>")
                End If


                ' The last child written; a new child must be added here and in WriteXml under the
                ' same element name for its value to round-trip.
                strXML = _DemandSetDataGroup.GetXmlText()
                If strXML = "" Then
                    streamWriter.Write("<DemandSetDataGroup/>")
                Else
                    streamWriter.Write("<DemandSetDataGroup>" + strXML + "</DemandSetDataGroup>")
                End If

                ' Closed with WriteLine so whatever is written next to the same stream starts on a
                ' new line.
                streamWriter.WriteLine("</" + "Advanced" + ">")
            End If
        End Sub

#End Region 'Public Methods

#Region "  Event Handlers "

        ''' <summary>
        ''' One handler serves all twenty-seven children; a child added to the class needs its
        ''' DataChangedEvent listed here too, or its changes will not reach this object's listeners.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _
                _NormalDispersalType.DataChangedEvent, _NormalDispersalCoefficient.DataChangedEvent, _
                _NormalTravelTimeCoefficient.DataChangedEvent, _BusDispersalType.DataChangedEvent, _
                _BusDispersionCoefficient1.DataChangedEvent, _BusDispersionCoefficient2.DataChangedEvent, _
                _BusTravelTimeCoefficient1.DataChangedEvent, _BusTravelTimeCoefficient2.DataChangedEvent, _
                _TramDispersalType.DataChangedEvent, _TramDispersionCoefficient1.DataChangedEvent, _
                _TramDispersionCoefficient2.DataChangedEvent, _TramTravelTimeCoefficient1.DataChangedEvent, _
                _TramTravelTimeCoefficient2.DataChangedEvent, _UseBusNetworkDefaultAcceleration.DataChangedEvent, _
                _BusAcceleration.DataChangedEvent, _UseTramNetworkDefaultAcceleration.DataChangedEvent, _
                _TramAcceleration.DataChangedEvent, _InitialQueue.DataChangedEvent, _
                _TypeOfVehicleInService.DataChangedEvent, _VehicleInService.DataChangedEvent, _
                _TypeOfRandomParameter.DataChangedEvent, _RandomParameter.DataChangedEvent, _
                _AutoCycleTime.DataChangedEvent, _CycleTimeControllerStream.DataChangedEvent, _
                _CycleTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _
                _DemandSetDataGroup.DataChangedEvent
            ' The child's sender and arguments are passed on unchanged rather than replaced with
            ' Me, so each change keeps its origin as it reaches this object's listeners.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

#End Region 'Event Handlers

    End Class

End Namespace
