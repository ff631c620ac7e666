' Stores one ExitLinkModel's advanced settings as 27 child data nodes, each created with this
' object as its owner and named after its XML tag. A new instance either builds fresh children
' under the parent's "Advanced" schema, optionally applying defaults, or, through Merge, builds
' children from another instance's schemas and then copies that instance's values in with
' AddChild. WriteXml reads the matching child elements of an XML node into the children. WriteText
' writes them back inside an Advanced element using the same tag names, so saved output can be
' read again. Every child's DataChangedEvent is forwarded as this object's own, and Dispose
' releases all children and the parent link.
Imports System.IO

Imports Core
Imports DataTypes
Imports SchemaModel
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Data class holding TRANSYT network advanced data.
    ''' </summary>
    Public Class ExitLinkModellingAdvanced
        Implements IDisposable
        Implements IModelObject
        Implements IAdvancedOptions

#Region "Properties"

        ''' <summary>
        ''' Gets the parent item.
        ''' </summary>
        Public ReadOnly Property Parent() As ExitLinkModel
            Get
                ' Returns the same field as the private ParentNode. It is Nothing after
                ' Dispose(True).
                Return _Parent
            End Get
        End Property
        ''' <summary>
        ''' Set once by either constructor and cleared only by Dispose(True). The non-clone
        ''' constructor reads its Schema straight away, so a Nothing parent there throws a
        ''' NullReferenceException.
        ''' </summary>
        Private _Parent As ExitLinkModel

        ''' <summary>
        ''' Gets the parent item as a model object.
        ''' </summary>
        Private ReadOnly Property ParentNode() As IModelObject Implements IHierarchyNode.Parent
            Get
                ' Exposes the parent through IHierarchyNode.Parent, typed as IModelObject, so
                ' hierarchy code can walk upward without knowing ExitLinkModel. It returns the
                ' same object as Parent.
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Gets the schema object for this data class.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                ' This is the parent's "Advanced" child schema, or the source's schema for a
                ' clone. WriteText passes it to the permission check that decides whether anything
                ' is written at all.
                Return _Schema
            End Get
        End Property
        ''' <summary>
        ''' ReadOnly, so only a constructor sets it. Unlike the child nodes and the parent, Dispose
        ''' does not clear it.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' Gets the normal random parameter type.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property NormalDispersalType() As DispersionTypeNode Implements IAdvancedOptions.NormalDispersalType
            Get
                ' Returns the node itself rather than its value, so callers read and change the
                ' setting through the node. A change there raises the node's DataChangedEvent,
                ' which this object forwards. The property is ReadOnly and the field private, so
                ' outside code cannot swap the node.
                Return [_NormalDispersalType]
            End Get
        End Property
        ''' <summary>
        ''' Declared WithEvents so the Handles clause on ByPassDataChangedEventHandler hooks this
        ''' node's DataChangedEvent. In Visual Basic each assignment to a WithEvents field moves
        ''' that hookup to the new value, and that includes the Nothing assigned in Dispose.
        ''' </summary>
        Private WithEvents [_NormalDispersalType] As DispersionTypeNode

        ''' <summary>
        ''' Gets the normal random parameter dispersal coefficient.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property NormalDispersalCoefficient() As IntNode Implements IAdvancedOptions.NormalDispersalCoefficient
            Get
                ' Like every getter here, this hands out the live node, and after Dispose(True) it
                ' returns Nothing.
                Return [_NormalDispersalCoefficient]
            End Get
        End Property
        ''' <summary>
        ''' An IntNode loaded with LoadFromXml, saved with SaveToXml and copied with CopyFrom. When
        ''' SetDefaults is True, InitializeFieldValue also sets it.
        ''' </summary>
        Private WithEvents [_NormalDispersalCoefficient] As IntNode

        ''' <summary>
        ''' Gets the normal random travel time coefficient.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property NormalTravelTimeCoefficient() As IntNode Implements IAdvancedOptions.NormalTravelTimeCoefficient
            Get
                Return [_NormalTravelTimeCoefficient]
            End Get
        End Property
        ''' <summary>
        ''' Handled the same way as the dispersal coefficient above. Its tag,
        ''' NormalTravelTimeCoefficient, is the same string in reading and in writing.
        ''' </summary>
        Private WithEvents [_NormalTravelTimeCoefficient] As IntNode

        ''' <summary>
        ''' Gets the bus random parameter type.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property BusDispersalType() As DispersionTypeNode Implements IAdvancedOptions.BusDispersalType
            Get
                Return [_BusDispersalType]
            End Get
        End Property
        ''' <summary>
        ''' The bus settings are a type plus two numbered coefficients each for dispersion and
        ''' travel time, five fields in all. The tram fields further down follow the same five-field
        ''' layout.
        ''' </summary>
        Private WithEvents [_BusDispersalType] As DispersionTypeNode

        ''' <summary>
        ''' Gets the bus random parameter dispersion coefficient 1.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property BusDispersionCoefficient1() As IntNode Implements IAdvancedOptions.BusDispersionCoefficient1
            Get
                Return [_BusDispersionCoefficient1]
            End Get
        End Property
        ''' <summary>
        ''' Coefficients 1 and 2 are separate IntNodes with separate tags. One can therefore be
        ''' present in the XML while the other is missing and keeps its earlier value.
        ''' </summary>
        Private WithEvents [_BusDispersionCoefficient1] As IntNode

        ''' <summary>
        ''' Gets the bus random parameter dispersion coefficient 2.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property BusDispersionCoefficient2() As IntNode Implements IAdvancedOptions.BusDispersionCoefficient2
            Get
                Return [_BusDispersionCoefficient2]
            End Get
        End Property
        ''' <summary>
        ''' Created, defaulted, copied, saved and disposed in the step right after coefficient 1 in
        ''' every method.
        ''' </summary>
        Private WithEvents [_BusDispersionCoefficient2] As IntNode

        ''' <summary>
        ''' Gets the bus random travel time coefficient 1.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property BusTravelTimeCoefficient1() As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient1
            Get
                Return [_BusTravelTimeCoefficient1]
            End Get
        End Property
        ''' <summary>
        ''' An IntNode serialised with SaveToXml and LoadFromXml, like the other travel time
        ''' coefficients.
        ''' </summary>
        Private WithEvents [_BusTravelTimeCoefficient1] As IntNode

        ''' <summary>
        ''' Gets the bus random travel time coefficient 2.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property BusTravelTimeCoefficient2() As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient2
            Get
                Return [_BusTravelTimeCoefficient2]
            End Get
        End Property
        ''' <summary>
        ''' The second bus travel time coefficient, with its own BusTravelTimeCoefficient2 tag.
        ''' </summary>
        Private WithEvents [_BusTravelTimeCoefficient2] As IntNode

        ''' <summary>
        ''' Gets the tram random parameter type.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TramDispersalType() As DispersionTypeNode Implements IAdvancedOptions.TramDispersalType
            Get
                Return [_TramDispersalType]
            End Get
        End Property
        ''' <summary>
        ''' A DispersionTypeNode like the normal and bus types, serialised with SaveToXml and
        ''' LoadFromXml and copied with CopyFrom.
        ''' </summary>
        Private WithEvents [_TramDispersalType] As DispersionTypeNode

        ''' <summary>
        ''' Gets the tram random parameter dispersion coefficient 1.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TramDispersionCoefficient1() As IntNode Implements IAdvancedOptions.TramDispersionCoefficient1
            Get
                Return [_TramDispersionCoefficient1]
            End Get
        End Property
        ''' <summary>
        ''' The first tram dispersion coefficient, handled exactly like its bus counterpart.
        ''' </summary>
        Private WithEvents [_TramDispersionCoefficient1] As IntNode

        ''' <summary>
        ''' Gets the tram random parameter dispersion coefficient 2.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TramDispersionCoefficient2() As IntNode Implements IAdvancedOptions.TramDispersionCoefficient2
            Get
                Return [_TramDispersionCoefficient2]
            End Get
        End Property
        ''' <summary>
        ''' The second tram dispersion coefficient, with its own TramDispersionCoefficient2 tag.
        ''' </summary>
        Private WithEvents [_TramDispersionCoefficient2] As IntNode

        ''' <summary>
        ''' Gets the tram random travel time coefficient 1.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TramTravelTimeCoefficient1() As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient1
            Get
                Return [_TramTravelTimeCoefficient1]
            End Get
        End Property
        ''' <summary>
        ''' The first tram travel time coefficient, an IntNode using the SaveToXml and LoadFromXml
        ''' pair.
        ''' </summary>
        Private WithEvents [_TramTravelTimeCoefficient1] As IntNode

        ''' <summary>
        ''' Gets the tram random travel time coefficient 2.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TramTravelTimeCoefficient2() As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient2
            Get
                Return [_TramTravelTimeCoefficient2]
            End Get
        End Property
        ''' <summary>
        ''' The last of the five tram fields and the last IntNode before the acceleration group.
        ''' </summary>
        Private WithEvents [_TramTravelTimeCoefficient2] As IntNode

        ''' <summary>
        ''' Gets the use bus network default acceleration profile flag.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property UseBusNetworkDefaultAcceleration() As BoolDataItem Implements IAdvancedOptions.UseBusNetworkDefaultAcceleration
            Get
                Return [_UseBusNetworkDefaultAcceleration]
            End Get
        End Property
        ''' <summary>
        ''' Unlike the IntNode fields, this BoolDataItem is read with ReadXml and written with
        ''' WriteXml, though it is still copied with CopyFrom.
        ''' </summary>
        Private WithEvents [_UseBusNetworkDefaultAcceleration] As BoolDataItem

        ''' <summary>
        ''' Gets the bus acceleration.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property BusAcceleration() As DoubleField Implements IAdvancedOptions.BusAcceleration
            Get
                Return [_BusAcceleration]
            End Get
        End Property
        ''' <summary>
        ''' A DoubleField written with ToXmlValue but read back with LoadFromXml, so the two
        ''' directions go through differently named methods.
        ''' </summary>
        Private WithEvents [_BusAcceleration] As DoubleField

        ''' <summary>
        ''' Gets the use tram network default acceleration profile flag.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property UseTramNetworkDefaultAcceleration() As BoolDataItem Implements IAdvancedOptions.UseTramNetworkDefaultAcceleration
            Get
                Return [_UseTramNetworkDefaultAcceleration]
            End Get
        End Property
        ''' <summary>
        ''' The tram counterpart of the bus flag, using the same ReadXml and WriteXml pair.
        ''' </summary>
        Private WithEvents [_UseTramNetworkDefaultAcceleration] As BoolDataItem

        ''' <summary>
        ''' Gets the tram acceleration.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TramAcceleration() As DoubleField Implements IAdvancedOptions.TramAcceleration
            Get
                Return [_TramAcceleration]
            End Get
        End Property
        ''' <summary>
        ''' Handled like BusAcceleration: ToXmlValue on save, LoadFromXml on load and CopyFrom on
        ''' copy.
        ''' </summary>
        Private WithEvents [_TramAcceleration] As DoubleField

        ''' <summary>
        ''' Gets the initial queue.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property InitialQueue() As ScalarNode Implements IAdvancedOptions.InitialQueue
            Get
                Return [_InitialQueue]
            End Get
        End Property
        ''' <summary>
        ''' A ScalarNode that is serialised with ToXmlValue, like the DoubleField fields, and loaded
        ''' with LoadFromXml.
        ''' </summary>
        Private WithEvents [_InitialQueue] As ScalarNode

        ''' <summary>
        ''' Gets the type of vehicle in service.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TypeOfVehicleInService() As LinkVehicleInServiceSetting Implements IAdvancedOptions.TypeOfVehicleInService
            Get
                Return [_TypeOfVehicleInService]
            End Get
        End Property
        ''' <summary>
        ''' A LinkVehicleInServiceSetting that is saved with SaveToXml, loaded with LoadFromXml and
        ''' copied with CopyFrom, the same as the numeric nodes.
        ''' </summary>
        Private WithEvents [_TypeOfVehicleInService] As LinkVehicleInServiceSetting

        ''' <summary>
        ''' Gets the vehicle in service.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property VehicleInService() As VehicleInServiceInclusionSetting Implements IAdvancedOptions.VehicleInService
            Get
                Return [_VehicleInService]
            End Get
        End Property
        ''' <summary>
        ''' A VehicleInServiceInclusionSetting that follows the same SaveToXml, LoadFromXml and
        ''' CopyFrom pattern as the type field above.
        ''' </summary>
        Private WithEvents [_VehicleInService] As VehicleInServiceInclusionSetting

        ''' <summary>
        ''' Gets the type of random parameter.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property TypeOfRandomParameter() As RandomParameterSetting Implements IAdvancedOptions.TypeOfRandomParameter
            Get
                Return [_TypeOfRandomParameter]
            End Get
        End Property
        ''' <summary>
        ''' A RandomParameterSetting, serialised and copied like the two vehicle-in-service
        ''' settings.
        ''' </summary>
        Private WithEvents [_TypeOfRandomParameter] As RandomParameterSetting

        ''' <summary>
        ''' Gets the random parameter.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property RandomParameter() As DoubleField Implements IAdvancedOptions.RandomParameter
            Get
                Return [_RandomParameter]
            End Get
        End Property
        ''' <summary>
        ''' A DoubleField that pairs ToXmlValue on save with LoadFromXml on load.
        ''' </summary>
        Private WithEvents [_RandomParameter] As DoubleField

        ''' <summary>
        ''' Gets the auto cycle time value.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property AutoCycleTime() As BoolDataItem Implements IAdvancedOptions.AutoCycleTime
            Get
                Return [_AutoCycleTime]
            End Get
        End Property
        ''' <summary>
        ''' A BoolDataItem using ReadXml and WriteXml, like the two acceleration flags.
        ''' </summary>
        Private WithEvents [_AutoCycleTime] As BoolDataItem

        ''' <summary>
        ''' Gets the identifier of the stream which holds the current cycle time.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property CycleTimeControllerStream() As MetaString Implements IAdvancedOptions.CycleTimeControllerStream
            Get
                Return [_CycleTimeControllerStream]
            End Get
        End Property
        ''' <summary>
        ''' A MetaString that is read with ReadXml and written with GetXmlText, and copied with
        ''' CopyFrom.
        ''' </summary>
        Private WithEvents [_CycleTimeControllerStream] As MetaString

        ''' <summary>
        ''' Gets the cycle time value.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property CycleTime() As IntNode Implements IAdvancedOptions.CycleTime
            Get
                Return [_CycleTime]
            End Get
        End Property
        ''' <summary>
        ''' An IntNode saved with SaveToXml. It is the last field passed to InitializeFieldValue.
        ''' </summary>
        Private WithEvents [_CycleTime] As IntNode

        ''' <summary>
        ''' Gets the analysis set data group.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
            Get
                ' Exposed only as a public property and not through IAdvancedOptions, so code
                ' holding this object as IAdvancedOptions cannot reach it.
                Return [_AnalysisSetDataGroup]
            End Get
        End Property
        ''' <summary>
        ''' One of two group nodes that InitializeFieldValue skips. It is read with ReadXml, written
        ''' with GetXmlText and copied with AddChild rather than CopyFrom.
        ''' </summary>
        Private WithEvents [_AnalysisSetDataGroup] As SimpleDataItem

        ''' <summary>
        ''' Gets the demand set data group.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
            Get
                ' Like AnalysisSetDataGroup, this is outside IAdvancedOptions and is reached only
                ' through this class.
                Return [_DemandSetDataGroup]
            End Get
        End Property
        ''' <summary>
        ''' A DemandSetNode that shares the group-node handling: no default initialisation, ReadXml
        ''' and GetXmlText for XML, and AddChild for copying.
        ''' </summary>
        Private WithEvents [_DemandSetDataGroup] As DataTypes.DemandSetNode

#End Region ' Properties

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ExitLinkModellingAdvanced"/> class.
        ''' </summary>
        ''' <param name="parentIn">The parent.</param>
        Public Sub New(parentIn As ExitLinkModel)
            ' Delegates to the two-argument constructor with SetDefaults True. A node built this
            ' way has each of the 25 non-group fields passed through InitializeFieldValue.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ExitLinkModellingAdvanced"/> class.
        ''' </summary>
        ''' <param name="parentIn">The parent.</param>
        ''' <param name="SetDefaults">If <c>true</c> set default values automatically.</param>
        Public Sub New(parentIn As ExitLinkModel, SetDefaults As Boolean)

            ' Initialize data
            _Parent = parentIn

            ' Initialize schema
            _Schema = _Parent.Schema.Children("Advanced")

            ' Children are created only after _Parent and _Schema are assigned, so a child that
            ' consults this object while it is being built finds both in place. Each name string
            ' matches the tag used by WriteXml and WriteText.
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
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            ' After this line all 27 fields are non-Nothing. The later methods rely on that,
            ' because none of them checks a field before using it.
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

            ' With SetDefaults False, each child keeps whatever its own constructor set.
            ' AnalysisSetDataGroup and DemandSetDataGroup are never passed to InitializeFieldValue, even
            ' when SetDefaults is True.
            If SetDefaults = True Then
                ' Nothing loops over the fields, so a new field that needs a default must get its
                ' own call in this block.
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalDispersalType)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalDispersalCoefficient)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalTravelTimeCoefficient)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusDispersalType)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusDispersionCoefficient1)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusDispersionCoefficient2)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusTravelTimeCoefficient1)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusTravelTimeCoefficient2)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramDispersalType)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramDispersionCoefficient1)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramDispersionCoefficient2)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramTravelTimeCoefficient1)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramTravelTimeCoefficient2)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseBusNetworkDefaultAcceleration)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusAcceleration)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseTramNetworkDefaultAcceleration)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramAcceleration)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_InitialQueue)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TypeOfVehicleInService)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleInService)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TypeOfRandomParameter)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomParameter)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoCycleTime)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTimeControllerStream)
                ' CycleTime is the last field defaulted. The two group nodes that follow in
                ' declaration order are left as their constructors made them.
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTime)
            End If

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ExitLinkModellingAdvanced"/> class as a clone of the specified object.
        ''' </summary>
        ''' <param name="parentIn">The parent.</param>
        ''' <param name="itemToClone">The item to clone.</param>
        Public Sub New(parentIn As ExitLinkModel, itemToClone As ExitLinkModellingAdvanced)

            ' Initialize data
            _Parent = parentIn

            ' Initialize schema
            _Schema = itemToClone.Schema

            ' Each child is built from the Schema of the matching child in itemToClone rather than
            ' looked up by name, so the clone follows the source's schemas. No values are copied
            ' and no defaults are set here; Merge fills in the values by calling AddChild next.
            ' itemToClone must not have been disposed, because its fields would then be Nothing
            ' and reading .Schema from them would throw.
            _NormalDispersalType = New DispersionTypeNode(Me, itemToClone.[_NormalDispersalType].Schema)
            _NormalDispersalCoefficient = New IntNode(Me, itemToClone.[_NormalDispersalCoefficient].Schema)
            _NormalTravelTimeCoefficient = New IntNode(Me, itemToClone.[_NormalTravelTimeCoefficient].Schema)
            _BusDispersalType = New DispersionTypeNode(Me, itemToClone.[_BusDispersalType].Schema)
            _BusDispersionCoefficient1 = New IntNode(Me, itemToClone.[_BusDispersionCoefficient1].Schema)
            _BusDispersionCoefficient2 = New IntNode(Me, itemToClone.[_BusDispersionCoefficient2].Schema)
            _BusTravelTimeCoefficient1 = New IntNode(Me, itemToClone.[_BusTravelTimeCoefficient1].Schema)
            _BusTravelTimeCoefficient2 = New IntNode(Me, itemToClone.[_BusTravelTimeCoefficient2].Schema)
            _TramDispersalType = New DispersionTypeNode(Me, itemToClone.[_TramDispersalType].Schema)
            _TramDispersionCoefficient1 = New IntNode(Me, itemToClone.[_TramDispersionCoefficient1].Schema)
            _TramDispersionCoefficient2 = New IntNode(Me, itemToClone.[_TramDispersionCoefficient2].Schema)
            _TramTravelTimeCoefficient1 = New IntNode(Me, itemToClone.[_TramTravelTimeCoefficient1].Schema)
            _TramTravelTimeCoefficient2 = New IntNode(Me, itemToClone.[_TramTravelTimeCoefficient2].Schema)
            _UseBusNetworkDefaultAcceleration = New BoolDataItem(Me, itemToClone.[_UseBusNetworkDefaultAcceleration].Schema)
            _BusAcceleration = New DoubleField(Me, itemToClone.[_BusAcceleration].Schema)
            _UseTramNetworkDefaultAcceleration = New BoolDataItem(Me, itemToClone.[_UseTramNetworkDefaultAcceleration].Schema)
            _TramAcceleration = New DoubleField(Me, itemToClone.[_TramAcceleration].Schema)
            _InitialQueue = New ScalarNode(Me, itemToClone.[_InitialQueue].Schema)
            _TypeOfVehicleInService = New LinkVehicleInServiceSetting(Me, itemToClone.[_TypeOfVehicleInService].Schema)
            _VehicleInService = New VehicleInServiceInclusionSetting(Me, itemToClone.[_VehicleInService].Schema)
            _TypeOfRandomParameter = New RandomParameterSetting(Me, itemToClone.[_TypeOfRandomParameter].Schema)
            _RandomParameter = New DoubleField(Me, itemToClone.[_RandomParameter].Schema)
            _AutoCycleTime = New BoolDataItem(Me, itemToClone.[_AutoCycleTime].Schema)
            _CycleTimeControllerStream = New MetaString(Me, itemToClone.[_CycleTimeControllerStream].Schema)
            _CycleTime = New IntNode(Me, itemToClone.[_CycleTime].Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone.[_AnalysisSetDataGroup].Schema)
            ' The group nodes are also rebuilt from the source's schemas, so all 27 children exist
            ' before AddChild runs.
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone.[_DemandSetDataGroup].Schema)

        End Sub

#End Region ' Constructor

#Region "IDisposable"

        ''' <summary>
        ''' Gets a value that is <c>true</c> if the object has been disposed; otherwise <c>false</c>.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                ' True after any call to Dispose, whatever the disposing argument was.
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' False until Dispose runs. It is set on every path through Dispose(disposing).
        ''' </summary>
        Private _IsDisposed As Boolean

        ''' <summary>
        ''' Releases the unmanaged resources held by this object, and optionally managed resources.
        ''' </summary>
        ''' <param name="disposing"> If true releases both managed and unmanaged resources. If false releases only unmanaged resources held locally by this object.</param>
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            ' A second Dispose call skips the child release. Without this guard that call would
            ' invoke Dispose on fields already set to Nothing and throw a NullReferenceException.
            If Not _IsDisposed Then
                If disposing Then
                    ' Each child is disposed and then set to Nothing. Because the fields are
                    ' WithEvents, assigning Nothing also unhooks ByPassDataChangedEventHandler
                    ' from that child's event.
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
                    ' The group nodes are released here, even though default initialisation
                    ' skipped them, so all 27 children are disposed.
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _DemandSetDataGroup.Dispose()
                    _DemandSetDataGroup = Nothing

                    ' The parent reference is cleared last, after every child is gone. From here
                    ' on Parent and ParentNode return Nothing.
                    _Parent = Nothing
                End If
            End If
            ' This assignment is outside both If blocks. A call with disposing False therefore
            ' marks the object disposed too, and any later Dispose() call skips the child release.
            _IsDisposed = True
        End Sub

        ''' <summary>
        ''' Releases all resources held by this object.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Runs the full release path, then tells the garbage collector not to finalise this
            ' object. This class declares no finaliser, so the call matters only to a derived
            ' class that overrides Dispose(disposing) and adds one.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region ' IDisposable

#Region "IClone"

        ''' <summary>
        ''' Creates a new object that is a copy of the current instance.
        ''' </summary>
        ''' <param name="parentOrMum">The parentOrMum.</param>
        Public Function Merge(parentOrMum As IModelObject) As IModelObject Implements IModelObject.Merge
            ' parentOrMum must be an ExitLinkModel, or CType throws an InvalidCastException. The
            ' cloning constructor builds fresh children from this object's schemas, and AddChild
            ' then copies this object's values into them.
            Dim parentToCloneInto As ExitLinkModel = CType(parentOrMum, ExitLinkModel)
            Dim cmpNew As New ExitLinkModellingAdvanced(parentToCloneInto, Me)
            ' ... and assign
            cmpNew.AddChild(Me)
            ' The returned object owns its own 27 new child nodes and points at parentToCloneInto.
            ' This object and its parent are left unchanged.
            Return cmpNew
        End Function

#End Region ' IClone

#Region "IAssign"

        ''' <summary>
        ''' Copies the data from an object into this one.
        ''' </summary>
        ''' <param name="itemToCopyFromIn"></param>
        Public Sub AddChild(itemToCopyFromIn As IHierarchyNode) Implements IHierarchyNode.AddChild

            ' Take a copy of the item to copy data from
            Dim itemToCopyFrom As ExitLinkModellingAdvanced = CType(itemToCopyFromIn, ExitLinkModellingAdvanced)

            ' Assign data
            _NormalDispersalType.CopyFrom(itemToCopyFrom.[_NormalDispersalType])
            ' The copy call follows the member's type. IntNode, DoubleField and BoolDataItem use
            ' CopyFrom, and the other types use AddChild. A new member should use the call its
            ' type provides. itemToCopyFromIn must be an ExitLinkModellingAdvanced, or the cast above
            ' throws an InvalidCastException.
            _NormalDispersalCoefficient.CopyFrom(itemToCopyFrom.[_NormalDispersalCoefficient])
            ' Each field is copied from the field with the same name in the source. A field left
            ' out of this list keeps whatever value the cloning constructor gave it, so a Merge
            ' copy would not carry that field's value.
            _NormalTravelTimeCoefficient.CopyFrom(itemToCopyFrom.[_NormalTravelTimeCoefficient])
            ' DispersionTypeNode also copies through CopyFrom, as do ScalarNode and the three
            ' setting types further down.
            _BusDispersalType.CopyFrom(itemToCopyFrom.[_BusDispersalType])
            _BusDispersionCoefficient1.CopyFrom(itemToCopyFrom.[_BusDispersionCoefficient1])
            _BusDispersionCoefficient2.CopyFrom(itemToCopyFrom.[_BusDispersionCoefficient2])
            _BusTravelTimeCoefficient1.CopyFrom(itemToCopyFrom.[_BusTravelTimeCoefficient1])
            _BusTravelTimeCoefficient2.CopyFrom(itemToCopyFrom.[_BusTravelTimeCoefficient2])
            _TramDispersalType.CopyFrom(itemToCopyFrom.[_TramDispersalType])
            _TramDispersionCoefficient1.CopyFrom(itemToCopyFrom.[_TramDispersionCoefficient1])
            _TramDispersionCoefficient2.CopyFrom(itemToCopyFrom.[_TramDispersionCoefficient2])
            _TramTravelTimeCoefficient1.CopyFrom(itemToCopyFrom.[_TramTravelTimeCoefficient1])
            _TramTravelTimeCoefficient2.CopyFrom(itemToCopyFrom.[_TramTravelTimeCoefficient2])
            ' BoolDataItem fields copy through CopyFrom here, even though they use ReadXml and
            ' WriteXml for XML.
            _UseBusNetworkDefaultAcceleration.CopyFrom(itemToCopyFrom.[_UseBusNetworkDefaultAcceleration])
            _BusAcceleration.CopyFrom(itemToCopyFrom.[_BusAcceleration])
            _UseTramNetworkDefaultAcceleration.CopyFrom(itemToCopyFrom.[_UseTramNetworkDefaultAcceleration])
            _TramAcceleration.CopyFrom(itemToCopyFrom.[_TramAcceleration])
            _InitialQueue.CopyFrom(itemToCopyFrom.[_InitialQueue])
            _TypeOfVehicleInService.CopyFrom(itemToCopyFrom.[_TypeOfVehicleInService])
            _VehicleInService.CopyFrom(itemToCopyFrom.[_VehicleInService])
            _TypeOfRandomParameter.CopyFrom(itemToCopyFrom.[_TypeOfRandomParameter])
            _RandomParameter.CopyFrom(itemToCopyFrom.[_RandomParameter])
            _AutoCycleTime.CopyFrom(itemToCopyFrom.[_AutoCycleTime])
            _CycleTimeControllerStream.CopyFrom(itemToCopyFrom.[_CycleTimeControllerStream])
            _CycleTime.CopyFrom(itemToCopyFrom.[_CycleTime])
            ' These two group nodes are the only fields copied with AddChild. That is the same
            ' IHierarchyNode method this class implements for its own copying.
            _AnalysisSetDataGroup.AddChild(itemToCopyFrom.[_AnalysisSetDataGroup])
            _DemandSetDataGroup.AddChild(itemToCopyFrom.[_DemandSetDataGroup])

        End Sub

#End Region ' IAssign

#Region "Load"

        ''' <summary>
        ''' Loads object data using an xml node.
        ''' </summary>
        ''' <param name="xmlNodeIn"></param>
        Public Sub WriteXml(xmlNodeIn As Xml.XmlNode) Implements IModelObject.WriteXml

            ' Read parameters
            Dim AdvancedNode As Xml.XmlNode = Nothing

            ' NormalDispersalType
            AdvancedNode = xmlNodeIn.SelectSingleNode("NormalDispersalType")
            ' Despite its name, this method reads from XML. It looks up each setting as a child
            ' element of xmlNodeIn by tag name. A bare name in SelectSingleNode takes the first
            ' matching child, so any later duplicate is ignored. An absent element leaves that
            ' field at its current value, which lets a partial fragment load over the defaults. A
            ' Nothing xmlNodeIn throws at the first lookup.
            If AdvancedNode Is Nothing = False Then
                ' LoadFromXml receives the element itself, not its text, so each node parses its
                ' own content.
                [_NormalDispersalType].LoadFromXml(AdvancedNode)
            End If

            ' NormalDispersalCoefficient
            AdvancedNode = xmlNodeIn.SelectSingleNode("NormalDispersalCoefficient")
            If AdvancedNode Is Nothing = False Then
                ' AdvancedNode is reassigned before every Nothing test, so one lookup's result
                ' never carries over to the next field.
                [_NormalDispersalCoefficient].LoadFromXml(AdvancedNode)
            End If

            ' NormalTravelTimeCoefficient
            AdvancedNode = xmlNodeIn.SelectSingleNode("NormalTravelTimeCoefficient")
            If AdvancedNode Is Nothing = False Then
                [_NormalTravelTimeCoefficient].LoadFromXml(AdvancedNode)
            End If

            ' BusDispersalType
            AdvancedNode = xmlNodeIn.SelectSingleNode("BusDispersalType")
            If AdvancedNode Is Nothing = False Then
                [_BusDispersalType].LoadFromXml(AdvancedNode)
            End If

            ' BusDispersionCoefficient1
            AdvancedNode = xmlNodeIn.SelectSingleNode("BusDispersionCoefficient1")
            If AdvancedNode Is Nothing = False Then
                [_BusDispersionCoefficient1].LoadFromXml(AdvancedNode)
            End If

            ' BusDispersionCoefficient2
            AdvancedNode = xmlNodeIn.SelectSingleNode("BusDispersionCoefficient2")
            If AdvancedNode Is Nothing = False Then
                [_BusDispersionCoefficient2].LoadFromXml(AdvancedNode)
            End If

            ' BusTravelTimeCoefficient1
            AdvancedNode = xmlNodeIn.SelectSingleNode("BusTravelTimeCoefficient1")
            If AdvancedNode Is Nothing = False Then
                [_BusTravelTimeCoefficient1].LoadFromXml(AdvancedNode)
            End If

            ' BusTravelTimeCoefficient2
            AdvancedNode = xmlNodeIn.SelectSingleNode("BusTravelTimeCoefficient2")
            If AdvancedNode Is Nothing = False Then
                [_BusTravelTimeCoefficient2].LoadFromXml(AdvancedNode)
            End If

            ' TramDispersalType
            AdvancedNode = xmlNodeIn.SelectSingleNode("TramDispersalType")
            If AdvancedNode Is Nothing = False Then
                [_TramDispersalType].LoadFromXml(AdvancedNode)
            End If

            ' TramDispersionCoefficient1
            AdvancedNode = xmlNodeIn.SelectSingleNode("TramDispersionCoefficient1")
            If AdvancedNode Is Nothing = False Then
                [_TramDispersionCoefficient1].LoadFromXml(AdvancedNode)
            End If

            ' TramDispersionCoefficient2
            AdvancedNode = xmlNodeIn.SelectSingleNode("TramDispersionCoefficient2")
            If AdvancedNode Is Nothing = False Then
                [_TramDispersionCoefficient2].LoadFromXml(AdvancedNode)
            End If

            ' TramTravelTimeCoefficient1
            AdvancedNode = xmlNodeIn.SelectSingleNode("TramTravelTimeCoefficient1")
            If AdvancedNode Is Nothing = False Then
                [_TramTravelTimeCoefficient1].LoadFromXml(AdvancedNode)
            End If

            ' TramTravelTimeCoefficient2
            AdvancedNode = xmlNodeIn.SelectSingleNode("TramTravelTimeCoefficient2")
            If AdvancedNode Is Nothing = False Then
                [_TramTravelTimeCoefficient2].LoadFromXml(AdvancedNode)
            End If

            ' UseBusNetworkDefaultAcceleration
            AdvancedNode = xmlNodeIn.SelectSingleNode("UseBusNetworkDefaultAcceleration")
            If AdvancedNode Is Nothing = False Then
                ' BoolDataItem reads through ReadXml instead of LoadFromXml. The same split
                ' applies to the other BoolDataItem fields, the MetaString and the two group
                ' nodes.
                [_UseBusNetworkDefaultAcceleration].ReadXml(AdvancedNode)
            End If

            ' BusAcceleration
            AdvancedNode = xmlNodeIn.SelectSingleNode("BusAcceleration")
            If AdvancedNode Is Nothing = False Then
                [_BusAcceleration].LoadFromXml(AdvancedNode)
            End If

            ' UseTramNetworkDefaultAcceleration
            AdvancedNode = xmlNodeIn.SelectSingleNode("UseTramNetworkDefaultAcceleration")
            If AdvancedNode Is Nothing = False Then
                [_UseTramNetworkDefaultAcceleration].ReadXml(AdvancedNode)
            End If

            ' TramAcceleration
            AdvancedNode = xmlNodeIn.SelectSingleNode("TramAcceleration")
            If AdvancedNode Is Nothing = False Then
                [_TramAcceleration].LoadFromXml(AdvancedNode)
            End If

            ' InitialQueue
            AdvancedNode = xmlNodeIn.SelectSingleNode("InitialQueue")
            If AdvancedNode Is Nothing = False Then
                ' The ScalarNode uses LoadFromXml on load, even though WriteText saves it with
                ' ToXmlValue.
                [_InitialQueue].LoadFromXml(AdvancedNode)
            End If

            ' TypeOfVehicleInService
            AdvancedNode = xmlNodeIn.SelectSingleNode("TypeOfVehicleInService")
            If AdvancedNode Is Nothing = False Then
                [_TypeOfVehicleInService].LoadFromXml(AdvancedNode)
            End If

            ' VehicleInService
            AdvancedNode = xmlNodeIn.SelectSingleNode("VehicleInService")
            If AdvancedNode Is Nothing = False Then
                [_VehicleInService].LoadFromXml(AdvancedNode)
            End If

            ' TypeOfRandomParameter
            AdvancedNode = xmlNodeIn.SelectSingleNode("TypeOfRandomParameter")
            If AdvancedNode Is Nothing = False Then
                [_TypeOfRandomParameter].LoadFromXml(AdvancedNode)
            End If

            ' RandomParameter
            AdvancedNode = xmlNodeIn.SelectSingleNode("RandomParameter")
            If AdvancedNode Is Nothing = False Then
                [_RandomParameter].LoadFromXml(AdvancedNode)
            End If

            ' AutoCycleTime
            AdvancedNode = xmlNodeIn.SelectSingleNode("AutoCycleTime")
            If AdvancedNode Is Nothing = False Then
                [_AutoCycleTime].ReadXml(AdvancedNode)
            End If

            ' CycleTimeControllerStream
            AdvancedNode = xmlNodeIn.SelectSingleNode("CycleTimeControllerStream")
            If AdvancedNode Is Nothing = False Then
                ' The MetaString loads through ReadXml, the counterpart of the GetXmlText call in
                ' WriteText.
                [_CycleTimeControllerStream].ReadXml(AdvancedNode)
            End If

            ' CycleTime
            AdvancedNode = xmlNodeIn.SelectSingleNode("CycleTime")
            If AdvancedNode Is Nothing = False Then
                [_CycleTime].LoadFromXml(AdvancedNode)
            End If

            ' AnalysisSetDataGroup
            AdvancedNode = xmlNodeIn.SelectSingleNode("AnalysisSetDataGroup")
            If AdvancedNode Is Nothing = False Then
                ' The group nodes receive their whole element through ReadXml, and any nested
                ' content is left for them to interpret.
                [_AnalysisSetDataGroup].ReadXml(AdvancedNode)
            End If

            ' DemandSetDataGroup
            AdvancedNode = xmlNodeIn.SelectSingleNode("DemandSetDataGroup")
            If AdvancedNode Is Nothing = False Then
                ' This is the last lookup. The order of the lookups does not matter, since each
                ' reads only its own tag.
                [_DemandSetDataGroup].ReadXml(AdvancedNode)
            End If

        End Sub

#End Region ' Load

#Region "Save"

        ''' <summary>
        ''' Saves object data to stream as an xml fragment.
        ''' </summary>
        ''' <param name="streamWriter">Stream to write data to.</param>
        Public Sub WriteText(streamWriter As StreamWriter) Implements IModelObject.WriteText

            ' When the permission check rejects this object with _Schema, nothing is written, not
            ' even the Advanced wrapper, and the method returns without output.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

                ' The wrapper tags use WriteLine while each setting uses Write, so all settings
                ' end up on one line between them. The element names are the same strings WriteXml
                ' looks up, which keeps the output loadable.
                streamWriter.WriteLine("<Advanced>")

                ' NormalDispersalType
                Dim dataToSave As String = [_NormalDispersalType].SaveToXml()
                ' An empty result becomes a self-closing tag. If SaveToXml returns "" the output
                ' is <NormalDispersalType/>, and if it returns 3 the output is
                ' <NormalDispersalType>3</NormalDispersalType>. In Visual Basic, a string compared
                ' with = treats Nothing as equal to "", so a Nothing result also gives the
                ' self-closing form.
                If dataToSave = "" Then
                    streamWriter.Write("<NormalDispersalType/>")
                Else
                    ' dataToSave is inserted as it is. Any escaping of XML special characters must
                    ' already be present in the string the node returns.
                    streamWriter.Write("<NormalDispersalType>" & dataToSave & "</NormalDispersalType>")
                End If

                ' NormalDispersalCoefficient
                dataToSave = [_NormalDispersalCoefficient].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<NormalDispersalCoefficient/>")
                Else
                    streamWriter.Write("<NormalDispersalCoefficient>" & dataToSave & "</NormalDispersalCoefficient>")
                End If

                ' NormalTravelTimeCoefficient
                dataToSave = [_NormalTravelTimeCoefficient].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<NormalTravelTimeCoefficient/>")
                Else
                    streamWriter.Write("<NormalTravelTimeCoefficient>" & dataToSave & "</NormalTravelTimeCoefficient>")
                End If

                ' BusDispersalType
                dataToSave = [_BusDispersalType].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<BusDispersalType/>")
                Else
                    streamWriter.Write("<BusDispersalType>" & dataToSave & "</BusDispersalType>")
                End If

                ' BusDispersionCoefficient1
                dataToSave = [_BusDispersionCoefficient1].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<BusDispersionCoefficient1/>")
                Else
                    streamWriter.Write("<BusDispersionCoefficient1>" & dataToSave & "</BusDispersionCoefficient1>")
                End If

                ' BusDispersionCoefficient2
                dataToSave = [_BusDispersionCoefficient2].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<BusDispersionCoefficient2/>")
                Else
                    streamWriter.Write("<BusDispersionCoefficient2>" & dataToSave & "</BusDispersionCoefficient2>")
                End If

                ' BusTravelTimeCoefficient1
                dataToSave = [_BusTravelTimeCoefficient1].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<BusTravelTimeCoefficient1/>")
                Else
                    streamWriter.Write("<BusTravelTimeCoefficient1>" & dataToSave & "</BusTravelTimeCoefficient1>")
                End If

                ' BusTravelTimeCoefficient2
                dataToSave = [_BusTravelTimeCoefficient2].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<BusTravelTimeCoefficient2/>")
                Else
                    streamWriter.Write("<BusTravelTimeCoefficient2>" & dataToSave & "</BusTravelTimeCoefficient2>")
                End If

                ' TramDispersalType
                dataToSave = [_TramDispersalType].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<TramDispersalType/>")
                Else
                    streamWriter.Write("<TramDispersalType>" & dataToSave & "</TramDispersalType>")
                End If

                ' TramDispersionCoefficient1
                dataToSave = [_TramDispersionCoefficient1].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<TramDispersionCoefficient1/>")
                Else
                    streamWriter.Write("<TramDispersionCoefficient1>" & dataToSave & "</TramDispersionCoefficient1>")
                End If

                ' TramDispersionCoefficient2
                dataToSave = [_TramDispersionCoefficient2].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<TramDispersionCoefficient2/>")
                Else
                    streamWriter.Write("<TramDispersionCoefficient2>" & dataToSave & "</TramDispersionCoefficient2>")
                End If

                ' TramTravelTimeCoefficient1
                dataToSave = [_TramTravelTimeCoefficient1].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<TramTravelTimeCoefficient1/>")
                Else
                    streamWriter.Write("<TramTravelTimeCoefficient1>" & dataToSave & "</TramTravelTimeCoefficient1>")
                End If

                ' TramTravelTimeCoefficient2
                dataToSave = [_TramTravelTimeCoefficient2].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<TramTravelTimeCoefficient2/>")
                Else
                    streamWriter.Write("<TramTravelTimeCoefficient2>" & dataToSave & "</TramTravelTimeCoefficient2>")
                End If

                ' UseBusNetworkDefaultAcceleration
                dataToSave = [_UseBusNetworkDefaultAcceleration].WriteXml()
                ' BoolDataItem saves through WriteXml, the counterpart of the ReadXml used when
                ' loading.
                If dataToSave = "" Then
                    streamWriter.Write("<UseBusNetworkDefaultAcceleration/>")
                Else
                    streamWriter.Write("<UseBusNetworkDefaultAcceleration>" & dataToSave & "</UseBusNetworkDefaultAcceleration>")
                End If

                ' BusAcceleration
                dataToSave = [_BusAcceleration].ToXmlValue()
                ' DoubleField saves through ToXmlValue. For example, a result of 1.5 is written as
                ' <BusAcceleration>1.5</BusAcceleration>, which LoadFromXml later receives as the
                ' element.
                If dataToSave = "" Then
                    streamWriter.Write("<BusAcceleration/>")
                Else
                    streamWriter.Write("<BusAcceleration>" & dataToSave & "</BusAcceleration>")
                End If

                ' UseTramNetworkDefaultAcceleration
                dataToSave = [_UseTramNetworkDefaultAcceleration].WriteXml()
                If dataToSave = "" Then
                    streamWriter.Write("<UseTramNetworkDefaultAcceleration/>")
                Else
                    streamWriter.Write("<UseTramNetworkDefaultAcceleration>" & dataToSave & "</UseTramNetworkDefaultAcceleration>")
                End If

                ' TramAcceleration
                dataToSave = [_TramAcceleration].ToXmlValue()
                If dataToSave = "" Then
                    streamWriter.Write("<TramAcceleration/>")
                Else
                    streamWriter.Write("<TramAcceleration>" & dataToSave & "</TramAcceleration>")
                End If

                ' InitialQueue
                dataToSave = [_InitialQueue].ToXmlValue()
                ' The ScalarNode also saves through ToXmlValue, following the same
                ' empty-or-wrapped rule.
                If dataToSave = "" Then
                    streamWriter.Write("<InitialQueue/>")
                Else
                    streamWriter.Write("<InitialQueue>" & dataToSave & "</InitialQueue>")
                End If

                ' TypeOfVehicleInService
                dataToSave = [_TypeOfVehicleInService].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<TypeOfVehicleInService/>")
                Else
                    streamWriter.Write("<TypeOfVehicleInService>" & dataToSave & "</TypeOfVehicleInService>")
                End If

                ' VehicleInService
                dataToSave = [_VehicleInService].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<VehicleInService/>")
                Else
                    streamWriter.Write("<VehicleInService>" & dataToSave & "</VehicleInService>")
                End If

                ' TypeOfRandomParameter
                dataToSave = [_TypeOfRandomParameter].SaveToXml()
                If dataToSave = "" Then
                    streamWriter.Write("<TypeOfRandomParameter/>")
                Else
                    streamWriter.Write("<TypeOfRandomParameter>" & dataToSave & "</TypeOfRandomParameter>")
                End If

                ' RandomParameter
                dataToSave = [_RandomParameter].ToXmlValue()
                If dataToSave = "" Then
                    streamWriter.Write("<RandomParameter/>")
                Else
                    streamWriter.Write("<RandomParameter>" & dataToSave & "</RandomParameter>")
                End If

                ' AutoCycleTime
                dataToSave = [_AutoCycleTime].WriteXml()
                If dataToSave = "" Then
                    streamWriter.Write("<AutoCycleTime/>")
                Else
                    streamWriter.Write("<AutoCycleTime>" & dataToSave & "</AutoCycleTime>")
                End If

                ' CycleTimeControllerStream
                dataToSave = [_CycleTimeControllerStream].GetXmlText()
                ' The MetaString saves through GetXmlText, the same method the group nodes use.
                If dataToSave = "" Then
                    streamWriter.Write("<CycleTimeControllerStream/>")
                Else
                    streamWriter.Write("<CycleTimeControllerStream>" & dataToSave & "</CycleTimeControllerStream>")
                End If

                ' CycleTime
                dataToSave = [_CycleTime].SaveToXml()
                ' CycleTime uses SaveToXml like the other IntNode fields.
                If dataToSave = "" Then
                    streamWriter.Write("<CycleTime/>")
                Else
                    streamWriter.Write("<CycleTime>" & dataToSave & "</CycleTime>")
                End If

                ' AnalysisSetDataGroup
                dataToSave = [_AnalysisSetDataGroup].GetXmlText()
                ' Group content from GetXmlText is placed as the element's content in the same way
                ' as a scalar value.
                If dataToSave = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & dataToSave & "</AnalysisSetDataGroup>")
                End If

                ' DemandSetDataGroup
                dataToSave = [_DemandSetDataGroup].GetXmlText()
                If dataToSave = "" Then
                    streamWriter.Write("<DemandSetDataGroup/>")
                Else
                    streamWriter.Write("<DemandSetDataGroup>" & dataToSave & "</DemandSetDataGroup>")
                End If

                ' The closing tag is written only inside the permission branch, so the output
                ' contains either both wrapper tags or neither.
                streamWriter.WriteLine("</Advanced>")

            End If

        End Sub

#End Region ' Save

#Region "Data Changed Event Handler"

        ''' <summary>
        ''' Raised whenever any of the 27 children raises its own event. This is the only path by
        ''' which their changes reach listeners on this object.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' One handler serves every child through the Handles list. A new WithEvents field must be
        ''' added to this list, or its changes will not be forwarded.
        ''' </summary>
        Private Sub ByPassDataChangedEventHandler(sender As IHierarchyNode, eventData As IDataChangeArgs) Handles _
                [_NormalDispersalType].DataChangedEvent, _
                [_NormalDispersalCoefficient].DataChangedEvent, _
                [_NormalTravelTimeCoefficient].DataChangedEvent, _
                [_BusDispersalType].DataChangedEvent, _
                [_BusDispersionCoefficient1].DataChangedEvent, _
                [_BusDispersionCoefficient2].DataChangedEvent, _
                [_BusTravelTimeCoefficient1].DataChangedEvent, _
                [_BusTravelTimeCoefficient2].DataChangedEvent, _
                [_TramDispersalType].DataChangedEvent, _
                [_TramDispersionCoefficient1].DataChangedEvent, _
                [_TramDispersionCoefficient2].DataChangedEvent, _
                [_TramTravelTimeCoefficient1].DataChangedEvent, _
                [_TramTravelTimeCoefficient2].DataChangedEvent, _
                [_UseBusNetworkDefaultAcceleration].DataChangedEvent, _
                [_BusAcceleration].DataChangedEvent, _
                [_UseTramNetworkDefaultAcceleration].DataChangedEvent, _
                [_TramAcceleration].DataChangedEvent, _
                [_InitialQueue].DataChangedEvent, _
                [_TypeOfVehicleInService].DataChangedEvent, _
                [_VehicleInService].DataChangedEvent, _
                [_TypeOfRandomParameter].DataChangedEvent, _
                [_RandomParameter].DataChangedEvent, _
                [_AutoCycleTime].DataChangedEvent, _
                [_CycleTimeControllerStream].DataChangedEvent, _
                [_CycleTime].DataChangedEvent, _
                [_AnalysisSetDataGroup].DataChangedEvent, _
                [_DemandSetDataGroup].DataChangedEvent
            ' The original sender and arguments are passed on unchanged, so a listener sees the
            ' child node that changed rather than this object.
            RaiseEvent DataChangedEvent(sender, eventData)
        End Sub

#End Region ' Data Changed Event Handler

    End Class

End Namespace
