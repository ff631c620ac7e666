' Holds one link's block of advanced modelling options as a fixed set of typed child nodes, all
' owned by a single LinkModelling parent and described by that parent's "Advanced" schema element.
' A constructor builds every child node and can seed defaults. Merge pairs the cloning constructor
' with AddChild to produce an independent copy under a new parent. WriteXml pulls values in from
' matching XML child elements, WriteText streams them out as an <Advanced> block, and Changed
' relays every child's change notification upward. Every constructor must create all children
' before any other member runs, and after Dispose every child and the parent are Nothing, so the
' object cannot be used again.
#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region "Imports Statements"

Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

#End Region

Namespace TRANSYTDataModel.TRANSYTData

''' <summary>
''' Implements IModelObject for the tree, and IAdvancedOptions so callers can reach the options
''' through the interface. Most public properties map one to one onto an IAdvancedOptions member.
''' AnalysisSetDataGroup and DemandSetDataGroup are exposed only on this class.
''' </summary>
Public Class LinkModellingAdvanced
    Implements IDisposable
    Implements IModelObject
    Implements IAdvancedOptions

#Region "Events"

    ''' <summary>
    ''' Raised only from Changed. It passes on the child's own sender and arguments, so a listener
    ''' sees which leaf node changed rather than this container.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region "Properties"

    ''' <summary>
    ''' Set once by a constructor and cleared only by Dispose(True). Each child node receives Me,
    ''' not the parent, as its owner.
    ''' </summary>
    Private _Parent As LinkModelling

    ''' <summary>
    ''' Typed access to the owning LinkModelling. It returns Nothing after Dispose.
    ''' </summary>
    Public ReadOnly Property Parent As LinkModelling
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Explicit implementation of IHierarchyNode.Parent that returns the same object as Parent,
    ''' widened to IModelObject. It is Private, so callers reach it only through the interface.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Read-only auto-property, assigned only in the constructors. The default constructor looks it
    ''' up by name under the parent's schema, while the cloning constructor reuses the source
    ''' object's schema instance.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema

    ''' <summary>
    ''' Every child field is declared WithEvents so that the Handles list on Changed can attach to
    ''' it. In VB, assigning such a field detaches the handler from the old object and attaches it
    ''' to the new one. Setting it to Nothing in Dispose therefore also unhooks Changed.
    ''' </summary>
    Private WithEvents _NormalDispersalType As DispersionTypeNode

    <CollectionItem(True, False)>
    Public ReadOnly Property NormalDispersalType As DispersionTypeNode Implements IAdvancedOptions.NormalDispersalType
        Get
            Return _NormalDispersalType
        End Get
    End Property

    Private WithEvents _NormalDispersalCoefficient As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property NormalDispersalCoefficient As IntNode Implements IAdvancedOptions.NormalDispersalCoefficient
        Get
            Return _NormalDispersalCoefficient
        End Get
    End Property

    Private WithEvents _NormalTravelTimeCoefficient As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property NormalTravelTimeCoefficient As IntNode Implements IAdvancedOptions.NormalTravelTimeCoefficient
        Get
            Return _NormalTravelTimeCoefficient
        End Get
    End Property

    ''' <summary>
    ''' The bus group mirrors the tram group that starts at _TramDispersalType: one
    ''' DispersionTypeNode followed by four IntNode coefficients, numbered 1 and 2. The normal group
    ''' above has only one coefficient of each kind.
    ''' </summary>
    Private WithEvents _BusDispersalType As DispersionTypeNode

    <CollectionItem(True, False)>
    Public ReadOnly Property BusDispersalType As DispersionTypeNode Implements IAdvancedOptions.BusDispersalType
        Get
            Return _BusDispersalType
        End Get
    End Property

    Private WithEvents _BusDispersionCoefficient1 As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property BusDispersionCoefficient1 As IntNode Implements IAdvancedOptions.BusDispersionCoefficient1
        Get
            Return _BusDispersionCoefficient1
        End Get
    End Property

    Private WithEvents _BusDispersionCoefficient2 As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property BusDispersionCoefficient2 As IntNode Implements IAdvancedOptions.BusDispersionCoefficient2
        Get
            Return _BusDispersionCoefficient2
        End Get
    End Property

    Private WithEvents _BusTravelTimeCoefficient1 As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property BusTravelTimeCoefficient1 As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient1
        Get
            Return _BusTravelTimeCoefficient1
        End Get
    End Property

    Private WithEvents _BusTravelTimeCoefficient2 As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property BusTravelTimeCoefficient2 As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient2
        Get
            Return _BusTravelTimeCoefficient2
        End Get
    End Property

    Private WithEvents _TramDispersalType As DispersionTypeNode

    <CollectionItem(True, False)>
    Public ReadOnly Property TramDispersalType As DispersionTypeNode Implements IAdvancedOptions.TramDispersalType
        Get
            Return _TramDispersalType
        End Get
    End Property

    Private WithEvents _TramDispersionCoefficient1 As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property TramDispersionCoefficient1 As IntNode Implements IAdvancedOptions.TramDispersionCoefficient1
        Get
            Return _TramDispersionCoefficient1
        End Get
    End Property

    Private WithEvents _TramDispersionCoefficient2 As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property TramDispersionCoefficient2 As IntNode Implements IAdvancedOptions.TramDispersionCoefficient2
        Get
            Return _TramDispersionCoefficient2
        End Get
    End Property

    Private WithEvents _TramTravelTimeCoefficient1 As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property TramTravelTimeCoefficient1 As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient1
        Get
            Return _TramTravelTimeCoefficient1
        End Get
    End Property

    Private WithEvents _TramTravelTimeCoefficient2 As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property TramTravelTimeCoefficient2 As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient2
        Get
            Return _TramTravelTimeCoefficient2
        End Get
    End Property

    ''' <summary>
    ''' This flag and BusAcceleration are stored independently. No code in this class reads the flag
    ''' to enable, clear or ignore the acceleration value. The tram pair below is handled the same
    ''' way.
    ''' </summary>
    Private WithEvents _UseBusNetworkDefaultAcceleration As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property UseBusNetworkDefaultAcceleration As BoolDataItem Implements IAdvancedOptions.UseBusNetworkDefaultAcceleration
        Get
            Return _UseBusNetworkDefaultAcceleration
        End Get
    End Property

    Private WithEvents _BusAcceleration As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property BusAcceleration As DoubleField Implements IAdvancedOptions.BusAcceleration
        Get
            Return _BusAcceleration
        End Get
    End Property

    Private WithEvents _UseTramNetworkDefaultAcceleration As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property UseTramNetworkDefaultAcceleration As BoolDataItem Implements IAdvancedOptions.UseTramNetworkDefaultAcceleration
        Get
            Return _UseTramNetworkDefaultAcceleration
        End Get
    End Property

    Private WithEvents _TramAcceleration As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property TramAcceleration As DoubleField Implements IAdvancedOptions.TramAcceleration
        Get
            Return _TramAcceleration
        End Get
    End Property

    ''' <summary>
    ''' A ScalarNode, unlike the IntNode and DoubleField children. WriteText serialises it with
    ''' ToXmlValue, and WriteXml loads it with LoadFromXml.
    ''' </summary>
    Private WithEvents _InitialQueue As ScalarNode

    <CollectionItem(True, False)>
    Public ReadOnly Property InitialQueue As ScalarNode Implements IAdvancedOptions.InitialQueue
        Get
            Return _InitialQueue
        End Get
    End Property

    ''' <summary>
    ''' The two in-service settings and the random-parameter pair are separate nodes. This class
    ''' applies no rule tying a setting to its companion value.
    ''' </summary>
    Private WithEvents _TypeOfVehicleInService As LinkVehicleInServiceSetting

    <CollectionItem(True, False)>
    Public ReadOnly Property TypeOfVehicleInService As LinkVehicleInServiceSetting Implements IAdvancedOptions.TypeOfVehicleInService
        Get
            Return _TypeOfVehicleInService
        End Get
    End Property

    Private WithEvents _VehicleInService As VehicleInServiceInclusionSetting

    <CollectionItem(True, False)>
    Public ReadOnly Property VehicleInService As VehicleInServiceInclusionSetting Implements IAdvancedOptions.VehicleInService
        Get
            Return _VehicleInService
        End Get
    End Property

    Private WithEvents _TypeOfRandomParameter As RandomParameterSetting

    <CollectionItem(True, False)>
    Public ReadOnly Property TypeOfRandomParameter As RandomParameterSetting Implements IAdvancedOptions.TypeOfRandomParameter
        Get
            Return _TypeOfRandomParameter
        End Get
    End Property

    Private WithEvents _RandomParameter As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property RandomParameter As DoubleField Implements IAdvancedOptions.RandomParameter
        Get
            Return _RandomParameter
        End Get
    End Property

    ''' <summary>
    ''' AutoCycleTime, CycleTimeControllerStream and CycleTime are stored side by side with no
    ''' interlock here. CycleTimeControllerStream is a MetaString, so WriteText uses GetXmlText for
    ''' it and WriteXml uses ReadXml.
    ''' </summary>
    Private WithEvents _AutoCycleTime As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property AutoCycleTime As BoolDataItem Implements IAdvancedOptions.AutoCycleTime
        Get
            Return _AutoCycleTime
        End Get
    End Property

    Private WithEvents _CycleTimeControllerStream As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property CycleTimeControllerStream As MetaString Implements IAdvancedOptions.CycleTimeControllerStream
        Get
            Return _CycleTimeControllerStream
        End Get
    End Property

    Private WithEvents _CycleTime As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property CycleTime As IntNode Implements IAdvancedOptions.CycleTime
        Get
            Return _CycleTime
        End Get
    End Property

    ''' <summary>
    ''' This group and DemandSetDataGroup differ from the other children in three ways. They are not
    ''' part of IAdvancedOptions, they are skipped by default initialisation, and AddChild merges
    ''' them with AddChild instead of CopyFrom.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

    <CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Convenience overload for a brand-new object. It delegates with SetDefaults True, so every
    ''' initialised field starts at its default value.
    ''' </summary>
    Public Sub New(parentIn As LinkModelling)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds all 27 children by name, then seeds defaults if SetDefaults is set. Passing False
    ''' suits a caller that will immediately overwrite the values, for example by loading from XML,
    ''' and wants to avoid the initialisation work and its change events.
    ''' </summary>
    Public Sub New(parentIn As LinkModelling, SetDefaults As Boolean)
        _Parent = parentIn
        ' Requires parentIn to be non-Nothing with a schema that has an "Advanced" child. The same
        ' name is used for the wrapper element written by WriteText.
        Schema = _Parent.Schema.Children("Advanced")

        ' Each child gets Me as owner and a string name. That string matches the element name
        ' searched for in WriteXml and the tag written in WriteText, so renaming a field means
        ' changing all three places together.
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
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

        ' Defaults are applied only after every child exists. Because the fields are WithEvents,
        ' any change event raised by InitializeFieldValue already passes through Changed.
        If SetDefaults Then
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
            ' AnalysisSetDataGroup and DemandSetDataGroup are not passed to InitializeFieldValue. They
            ' start as their constructors leave them even when SetDefaults is True.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTime)
        End If

    End Sub

    ''' <summary>
    ''' Cloning constructor used by Merge. It creates fresh child nodes owned by the new object,
    ''' each built from the matching child's schema in itemToClone. No values are copied here and no
    ''' defaults are set, so until AddChild runs the children hold whatever their schema
    ''' constructors leave.
    ''' </summary>
    Public Sub New(parentIn As LinkModelling, itemToClone As LinkModellingAdvanced)
        _Parent = parentIn
        ' Shares the source's schema object instead of looking it up again, so the clone matches
        ' the source even if parentIn's schema differs.
        Schema = itemToClone.Schema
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
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

#End Region

#Region "IDispose"

    ''' <summary>
    ''' Becomes True after the first Dispose call and is never reset.
    ''' </summary>
    Private _IsDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Standard dispose pattern. Child nodes are released only when Disposing is True. The flag is
    ''' set either way, so a second call does nothing beyond setting it again.
    ''' </summary>
    Protected Overridable Sub Dispose(Disposing As Boolean)
        If Not IsDisposed Then
            If Disposing Then
                ' Each child is disposed and then set to Nothing. Clearing the WithEvents field
                ' also removes the Changed handler, so a disposed child can no longer raise events
                ' through this object. Any later call to WriteText, WriteXml, AddChild or Merge
                ' would hit Nothing.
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
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing
                _DemandSetDataGroup.Dispose()
                _DemandSetDataGroup = Nothing
                ' The parent is only released, not disposed, because LinkModelling owns this
                ' object and not the reverse.
                _Parent = Nothing
            End If
        End If
        ' Outside the Not IsDisposed check, so it also runs on a repeated call, which leaves it
        ' True.
        _IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' The class declares no finalizer, so this call only stops the runtime from running any
        ' finalizer that a derived type might add.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Clone"

    ''' <summary>
    ''' Produces a copy of this object under parentIn in two steps. The cloning constructor builds
    ''' empty children with matching schemas, then AddChild(Me) copies the values in. This object is
    ''' read but not changed.
    ''' </summary>
    Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        ' CType throws InvalidCastException if parentIn is not a LinkModelling. Nothing has been
        ' created at that point.
        Dim parentInTyped As LinkModelling = CType(parentIn, LinkModelling)

        Dim myClone As New LinkModellingAdvanced(parentInTyped, Me)

        ' Must come after construction, because AddChild writes into the clone's children, which
        ' exist only once the constructor has run.
        myClone.AddChild(Me)

        Return myClone

    End Function

    ''' <summary>
    ''' Despite its name, this copies every child value from itemToCopyFrom into this object's
    ''' existing children. It adds no new nodes. The source must be a LinkModellingAdvanced,
    ''' otherwise CType throws before anything is copied.
    ''' </summary>
    Sub AddChild(itemToCopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim itemToCopyFromTyped As LinkModellingAdvanced = CType(itemToCopyFrom, LinkModellingAdvanced)

        ' CopyFrom is called on the scalar and setting children. If one throws partway through,
        ' the children already copied keep their new values and the rest keep their old ones.
        _NormalDispersalType.CopyFrom(itemToCopyFromTyped._NormalDispersalType)
        _NormalDispersalCoefficient.CopyFrom(itemToCopyFromTyped._NormalDispersalCoefficient)
        _NormalTravelTimeCoefficient.CopyFrom(itemToCopyFromTyped._NormalTravelTimeCoefficient)
        _BusDispersalType.CopyFrom(itemToCopyFromTyped._BusDispersalType)
        _BusDispersionCoefficient1.CopyFrom(itemToCopyFromTyped._BusDispersionCoefficient1)
        _BusDispersionCoefficient2.CopyFrom(itemToCopyFromTyped._BusDispersionCoefficient2)
        _BusTravelTimeCoefficient1.CopyFrom(itemToCopyFromTyped._BusTravelTimeCoefficient1)
        _BusTravelTimeCoefficient2.CopyFrom(itemToCopyFromTyped._BusTravelTimeCoefficient2)
        _TramDispersalType.CopyFrom(itemToCopyFromTyped._TramDispersalType)
        _TramDispersionCoefficient1.CopyFrom(itemToCopyFromTyped._TramDispersionCoefficient1)
        _TramDispersionCoefficient2.CopyFrom(itemToCopyFromTyped._TramDispersionCoefficient2)
        _TramTravelTimeCoefficient1.CopyFrom(itemToCopyFromTyped._TramTravelTimeCoefficient1)
        _TramTravelTimeCoefficient2.CopyFrom(itemToCopyFromTyped._TramTravelTimeCoefficient2)
        _UseBusNetworkDefaultAcceleration.CopyFrom(itemToCopyFromTyped._UseBusNetworkDefaultAcceleration)
        _BusAcceleration.CopyFrom(itemToCopyFromTyped._BusAcceleration)
        _UseTramNetworkDefaultAcceleration.CopyFrom(itemToCopyFromTyped._UseTramNetworkDefaultAcceleration)
        _TramAcceleration.CopyFrom(itemToCopyFromTyped._TramAcceleration)
        _InitialQueue.CopyFrom(itemToCopyFromTyped._InitialQueue)
        _TypeOfVehicleInService.CopyFrom(itemToCopyFromTyped._TypeOfVehicleInService)
        _VehicleInService.CopyFrom(itemToCopyFromTyped._VehicleInService)
        _TypeOfRandomParameter.CopyFrom(itemToCopyFromTyped._TypeOfRandomParameter)
        _RandomParameter.CopyFrom(itemToCopyFromTyped._RandomParameter)
        _AutoCycleTime.CopyFrom(itemToCopyFromTyped._AutoCycleTime)
        _CycleTimeControllerStream.CopyFrom(itemToCopyFromTyped._CycleTimeControllerStream)
        _CycleTime.CopyFrom(itemToCopyFromTyped._CycleTime)
        ' The two data groups are passed to their own AddChild instead of CopyFrom. This recurses
        ' into their merge logic rather than doing a flat value copy.
        _AnalysisSetDataGroup.AddChild(itemToCopyFromTyped._AnalysisSetDataGroup)
        _DemandSetDataGroup.AddChild(itemToCopyFromTyped._DemandSetDataGroup)

    End Sub

#End Region

#Region "Serialisation"

    ''' <summary>
    ''' Despite its name, this reads. For each known child name it looks up the direct child element
    ''' of xmlNodeIn with that name and loads it into the matching node. A missing element leaves
    ''' that node at its current value, either the default or the previously loaded one. Unknown
    ''' elements are ignored, and because lookup is by name, element order in the input does not
    ''' matter.
    ''' </summary>
    Sub WriteXml(xmlNodeIn As XmlNode) Implements IModelObject.WriteXml

        Dim NodeTemp As XmlNode

        ' SelectSingleNode with a bare name is a relative XPath for a direct child element. If
        ' there are duplicates, only the first is used.
        NodeTemp = xmlNodeIn.SelectSingleNode("NormalDispersalType")
        If Not NodeTemp Is Nothing Then _NormalDispersalType.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("NormalDispersalCoefficient")
        If Not NodeTemp Is Nothing Then _NormalDispersalCoefficient.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("NormalTravelTimeCoefficient")
        If Not NodeTemp Is Nothing Then _NormalTravelTimeCoefficient.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("BusDispersalType")
        If Not NodeTemp Is Nothing Then _BusDispersalType.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("BusDispersionCoefficient1")
        If Not NodeTemp Is Nothing Then _BusDispersionCoefficient1.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("BusDispersionCoefficient2")
        If Not NodeTemp Is Nothing Then _BusDispersionCoefficient2.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("BusTravelTimeCoefficient1")
        If Not NodeTemp Is Nothing Then _BusTravelTimeCoefficient1.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("BusTravelTimeCoefficient2")
        If Not NodeTemp Is Nothing Then _BusTravelTimeCoefficient2.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("TramDispersalType")
        If Not NodeTemp Is Nothing Then _TramDispersalType.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("TramDispersionCoefficient1")
        If Not NodeTemp Is Nothing Then _TramDispersionCoefficient1.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("TramDispersionCoefficient2")
        If Not NodeTemp Is Nothing Then _TramDispersionCoefficient2.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("TramTravelTimeCoefficient1")
        If Not NodeTemp Is Nothing Then _TramTravelTimeCoefficient1.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("TramTravelTimeCoefficient2")
        If Not NodeTemp Is Nothing Then _TramTravelTimeCoefficient2.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("UseBusNetworkDefaultAcceleration")
        ' BoolDataItem, MetaString, SimpleDataItem and DemandSetNode are loaded with ReadXml. The
        ' IntNode, DoubleField, ScalarNode, DispersionTypeNode and setting children use
        ' LoadFromXml. The method has to match the node type, mirroring the writer used for each
        ' node in WriteText.
        If Not NodeTemp Is Nothing Then _UseBusNetworkDefaultAcceleration.ReadXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("BusAcceleration")
        If Not NodeTemp Is Nothing Then _BusAcceleration.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("UseTramNetworkDefaultAcceleration")
        If Not NodeTemp Is Nothing Then _UseTramNetworkDefaultAcceleration.ReadXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("TramAcceleration")
        If Not NodeTemp Is Nothing Then _TramAcceleration.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("InitialQueue")
        If Not NodeTemp Is Nothing Then _InitialQueue.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("TypeOfVehicleInService")
        If Not NodeTemp Is Nothing Then _TypeOfVehicleInService.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("VehicleInService")
        If Not NodeTemp Is Nothing Then _VehicleInService.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("TypeOfRandomParameter")
        If Not NodeTemp Is Nothing Then _TypeOfRandomParameter.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("RandomParameter")
        If Not NodeTemp Is Nothing Then _RandomParameter.LoadFromXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("AutoCycleTime")
        If Not NodeTemp Is Nothing Then _AutoCycleTime.ReadXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("CycleTimeControllerStream")
        If Not NodeTemp Is Nothing Then _CycleTimeControllerStream.ReadXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("CycleTime")
        If Not NodeTemp Is Nothing Then _CycleTime.LoadFromXml(NodeTemp)

        ' The data groups are loaded last. Since every lookup is independent, moving them earlier
        ' would not change the result.
        NodeTemp = xmlNodeIn.SelectSingleNode("AnalysisSetDataGroup")
        If Not NodeTemp Is Nothing Then _AnalysisSetDataGroup.ReadXml(NodeTemp)

        NodeTemp = xmlNodeIn.SelectSingleNode("DemandSetDataGroup")
        If Not NodeTemp Is Nothing Then _DemandSetDataGroup.ReadXml(NodeTemp)

    End Sub

    ''' <summary>
    ''' Writes the whole block as raw XML text to sw, or writes nothing if the schema is not
    ''' permitted for this object. Every child is written in a fixed order, the same order used by
    ''' the constructors and AddChild.
    ''' </summary>
    Sub WriteText(sw As IO.StreamWriter) Implements IModelObject.WriteText

        ' When this check fails, no <Advanced> wrapper or child element is emitted at all. A
        ' reader such as WriteXml would then keep its defaults for every field.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then

            ' WriteLine puts a line break after the opening and closing wrapper tags only. The
            ' child elements are written with Write, so they all run together on one line between
            ' them.
            sw.WriteLine("<Advanced>")

            Dim TempString As String

            ' Pattern repeated for each child. An empty serialised value becomes a self-closing
            ' tag, for example <NormalDispersalType/>. Any other value, for example "3", becomes
            ' <NormalDispersalType>3</NormalDispersalType>.
            TempString = _NormalDispersalType.SaveToXml
            If TempString = "" Then
                sw.Write("<NormalDispersalType/>")
            Else
                sw.Write("<NormalDispersalType>" & TempString & "</NormalDispersalType>")
            End If

            TempString = _NormalDispersalCoefficient.SaveToXml
            If TempString = "" Then
                sw.Write("<NormalDispersalCoefficient/>")
            Else
                sw.Write("<NormalDispersalCoefficient>" & TempString & "</NormalDispersalCoefficient>")
            End If

            TempString = _NormalTravelTimeCoefficient.SaveToXml
            If TempString = "" Then
                sw.Write("<NormalTravelTimeCoefficient/>")
            Else
                sw.Write("<NormalTravelTimeCoefficient>" & TempString & "</NormalTravelTimeCoefficient>")
            End If

            TempString = _BusDispersalType.SaveToXml
            If TempString = "" Then
                sw.Write("<BusDispersalType/>")
            Else
                sw.Write("<BusDispersalType>" & TempString & "</BusDispersalType>")
            End If

            TempString = _BusDispersionCoefficient1.SaveToXml
            If TempString = "" Then
                sw.Write("<BusDispersionCoefficient1/>")
            Else
                sw.Write("<BusDispersionCoefficient1>" & TempString & "</BusDispersionCoefficient1>")
            End If

            TempString = _BusDispersionCoefficient2.SaveToXml
            If TempString = "" Then
                sw.Write("<BusDispersionCoefficient2/>")
            Else
                sw.Write("<BusDispersionCoefficient2>" & TempString & "</BusDispersionCoefficient2>")
            End If

            TempString = _BusTravelTimeCoefficient1.SaveToXml
            If TempString = "" Then
                sw.Write("<BusTravelTimeCoefficient1/>")
            Else
                sw.Write("<BusTravelTimeCoefficient1>" & TempString & "</BusTravelTimeCoefficient1>")
            End If

            TempString = _BusTravelTimeCoefficient2.SaveToXml
            If TempString = "" Then
                sw.Write("<BusTravelTimeCoefficient2/>")
            Else
                sw.Write("<BusTravelTimeCoefficient2>" & TempString & "</BusTravelTimeCoefficient2>")
            End If

            TempString = _TramDispersalType.SaveToXml
            If TempString = "" Then
                sw.Write("<TramDispersalType/>")
            Else
                sw.Write("<TramDispersalType>" & TempString & "</TramDispersalType>")
            End If

            TempString = _TramDispersionCoefficient1.SaveToXml
            If TempString = "" Then
                sw.Write("<TramDispersionCoefficient1/>")
            Else
                sw.Write("<TramDispersionCoefficient1>" & TempString & "</TramDispersionCoefficient1>")
            End If

            TempString = _TramDispersionCoefficient2.SaveToXml
            If TempString = "" Then
                sw.Write("<TramDispersionCoefficient2/>")
            Else
                sw.Write("<TramDispersionCoefficient2>" & TempString & "</TramDispersionCoefficient2>")
            End If

            TempString = _TramTravelTimeCoefficient1.SaveToXml
            If TempString = "" Then
                sw.Write("<TramTravelTimeCoefficient1/>")
            Else
                sw.Write("<TramTravelTimeCoefficient1>" & TempString & "</TramTravelTimeCoefficient1>")
            End If

            TempString = _TramTravelTimeCoefficient2.SaveToXml
            If TempString = "" Then
                sw.Write("<TramTravelTimeCoefficient2/>")
            Else
                sw.Write("<TramTravelTimeCoefficient2>" & TempString & "</TramTravelTimeCoefficient2>")
            End If

            ' Each node type has its own text method. BoolDataItem uses WriteXml, DoubleField and
            ' ScalarNode use ToXmlValue, and MetaString, SimpleDataItem and DemandSetNode use
            ' GetXmlText. Calling the wrong one would not compile against that type.
            TempString = _UseBusNetworkDefaultAcceleration.WriteXml
            If TempString = "" Then
                sw.Write("<UseBusNetworkDefaultAcceleration/>")
            Else
                sw.Write("<UseBusNetworkDefaultAcceleration>" & TempString & "</UseBusNetworkDefaultAcceleration>")
            End If

            TempString = _BusAcceleration.ToXmlValue
            If TempString = "" Then
                sw.Write("<BusAcceleration/>")
            Else
                sw.Write("<BusAcceleration>" & TempString & "</BusAcceleration>")
            End If

            TempString = _UseTramNetworkDefaultAcceleration.WriteXml
            If TempString = "" Then
                sw.Write("<UseTramNetworkDefaultAcceleration/>")
            Else
                sw.Write("<UseTramNetworkDefaultAcceleration>" & TempString & "</UseTramNetworkDefaultAcceleration>")
            End If

            TempString = _TramAcceleration.ToXmlValue
            If TempString = "" Then
                sw.Write("<TramAcceleration/>")
            Else
                sw.Write("<TramAcceleration>" & TempString & "</TramAcceleration>")
            End If

            TempString = _InitialQueue.ToXmlValue
            If TempString = "" Then
                sw.Write("<InitialQueue/>")
            Else
                sw.Write("<InitialQueue>" & TempString & "</InitialQueue>")
            End If

            TempString = _TypeOfVehicleInService.SaveToXml
            If TempString = "" Then
                sw.Write("<TypeOfVehicleInService/>")
            Else
                sw.Write("<TypeOfVehicleInService>" & TempString & "</TypeOfVehicleInService>")
            End If

            TempString = _VehicleInService.SaveToXml
            If TempString = "" Then
                sw.Write("<VehicleInService/>")
            Else
                sw.Write("<VehicleInService>" & TempString & "</VehicleInService>")
            End If

            TempString = _TypeOfRandomParameter.SaveToXml
            If TempString = "" Then
                sw.Write("<TypeOfRandomParameter/>")
            Else
                sw.Write("<TypeOfRandomParameter>" & TempString & "</TypeOfRandomParameter>")
            End If

            TempString = _RandomParameter.ToXmlValue
            If TempString = "" Then
                sw.Write("<RandomParameter/>")
            Else
                sw.Write("<RandomParameter>" & TempString & "</RandomParameter>")
            End If

            TempString = _AutoCycleTime.WriteXml
            If TempString = "" Then
                sw.Write("<AutoCycleTime/>")
            Else
                sw.Write("<AutoCycleTime>" & TempString & "</AutoCycleTime>")
            End If

            TempString = _CycleTimeControllerStream.GetXmlText
            If TempString = "" Then
                sw.Write("<CycleTimeControllerStream/>")
            Else
                sw.Write("<CycleTimeControllerStream>" & TempString & "</CycleTimeControllerStream>")
            End If

            ' CycleTime is an IntNode, so it uses SaveToXml like the other integer coefficients.
            TempString = _CycleTime.SaveToXml
            If TempString = "" Then
                sw.Write("<CycleTime/>")
            Else
                sw.Write("<CycleTime>" & TempString & "</CycleTime>")
            End If

            ' The data group's text is inserted inside its wrapper tag exactly as returned by
            ' GetXmlText, so any nested markup it produces appears verbatim within
            ' <AnalysisSetDataGroup>.
            TempString = _AnalysisSetDataGroup.GetXmlText
            If TempString = "" Then
                sw.Write("<AnalysisSetDataGroup/>")
            Else
                sw.Write("<AnalysisSetDataGroup>" & TempString & "</AnalysisSetDataGroup>")
            End If

            TempString = _DemandSetDataGroup.GetXmlText
            If TempString = "" Then
                sw.Write("<DemandSetDataGroup/>")
            Else
                sw.Write("<DemandSetDataGroup>" & TempString & "</DemandSetDataGroup>")
            End If

            ' The closing tag is inside the permission check, so the wrapper is always either
            ' written whole or left out entirely.
            sw.WriteLine("</Advanced>")

        End If

    End Sub

#End Region

#Region "Change Events"

    ''' <summary>
    ''' A single handler wired by Handles to the DataChangedEvent of all 27 WithEvents children. A
    ''' new child field must be added to this list, or its changes will not propagate.
    ''' </summary>
    Private Sub Changed(sender As IHierarchyNode, e As IDataChangeArgs) Handles _
        _NormalDispersalType.DataChangedEvent,
        _NormalDispersalCoefficient.DataChangedEvent,
        _NormalTravelTimeCoefficient.DataChangedEvent,
        _BusDispersalType.DataChangedEvent,
        _BusDispersionCoefficient1.DataChangedEvent,
        _BusDispersionCoefficient2.DataChangedEvent,
        _BusTravelTimeCoefficient1.DataChangedEvent,
        _BusTravelTimeCoefficient2.DataChangedEvent,
        _TramDispersalType.DataChangedEvent,
        _TramDispersionCoefficient1.DataChangedEvent,
        _TramDispersionCoefficient2.DataChangedEvent,
        _TramTravelTimeCoefficient1.DataChangedEvent,
        _TramTravelTimeCoefficient2.DataChangedEvent,
        _UseBusNetworkDefaultAcceleration.DataChangedEvent,
        _BusAcceleration.DataChangedEvent,
        _UseTramNetworkDefaultAcceleration.DataChangedEvent,
        _TramAcceleration.DataChangedEvent,
        _InitialQueue.DataChangedEvent,
        _TypeOfVehicleInService.DataChangedEvent,
        _VehicleInService.DataChangedEvent,
        _TypeOfRandomParameter.DataChangedEvent,
        _RandomParameter.DataChangedEvent,
        _AutoCycleTime.DataChangedEvent,
        _CycleTimeControllerStream.DataChangedEvent,
        _CycleTime.DataChangedEvent,
        _AnalysisSetDataGroup.DataChangedEvent,
        _DemandSetDataGroup.DataChangedEvent

        ' Forwards the child's original sender and arguments unchanged. Nothing is recorded
        ' locally, so whoever subscribed to DataChangedEvent does all the work of reacting to the
        ' change.
        RaiseEvent DataChangedEvent(sender, e)

    End Sub

#End Region
End Class

End Namespace
