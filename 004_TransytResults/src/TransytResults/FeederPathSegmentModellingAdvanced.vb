' Holds one block of advanced modelling settings as a set of typed child nodes, each tied to an
' element name, and moves their values between memory, XML and other instances. A constructor
' builds every node under the owning ModellingSettings and can apply defaults. WriteXml then fills
' the nodes from matching child elements, and WriteText emits them again inside an <Advanced>
' element, using the same names in the same fixed order, so the two form a round trip. Merge and
' AddChild copy values into a fresh instance built from this one's schemas. Change notices from
' every child are forwarded through one event, and Dispose releases and detaches the nodes.
Imports Framework.DataModel
Imports Framework.DataModel.Types

Namespace TransytResults
''' <summary>
''' Each setting is exposed through a read-only property that returns its node, so callers change
''' values through the node and cannot swap the node itself. Twenty-five of these properties
''' implement IAdvancedOptions members. AnalysisSetDataGroup and DemandSetDataGroup have no
''' Implements clause and can be reached only through the class type.
''' </summary>
Public Class FeederPathSegmentModellingAdvanced
    Implements System.IDisposable, Core.IModelObject, IAdvancedOptions

#Region " Constructors "

    ''' <summary>
    ''' Delegates to the two-argument overload with SetDefaults True, so each of the 25 nodes in the
    ''' defaulting list starts from its default value.
    ''' </summary>
    Public Sub New(ByVal parentIn As ModellingSettings)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds a fresh instance below parentIn. Passing SetDefaults False leaves each node in the
    ''' state its own constructor gives it, which is enough when values are about to be loaded from
    ''' XML or copied in.
    ''' </summary>
    Public Sub New(ByVal parentIn As ModellingSettings, ByVal SetDefaults As Boolean)
        ' parentIn must not be Nothing: the next line reads its Schema, so a missing parent ends
        ' in NullReferenceException.
        Me.mParent = parentIn
        ' This block's schema is the parent schema's child named "Advanced", the same name
        ' WriteText uses for its wrapping element. It is assigned before any node is built, so a
        ' node that consults its owner's schema while being constructed finds it in place.
        Me.mSchema = Me.mParent.Schema.Children("Advanced")

        ' Each node receives this object as owner plus an element name. These names match the
        ' names WriteXml looks up and WriteText writes, so renaming one here means renaming it in
        ' both of those places as well.
        _NormalDispersalType = New DispersionTypeNode(Me, "NormalDispersalType")
        _NormalDispersalCoefficient = New DataTypes.IntNode(Me, "NormalDispersalCoefficient")
        _NormalTravelTimeCoefficient = New DataTypes.IntNode(Me, "NormalTravelTimeCoefficient")
        _BusDispersalType = New DispersionTypeNode(Me, "BusDispersalType")
        _BusDispersionCoefficient1 = New DataTypes.IntNode(Me, "BusDispersionCoefficient1")
        _BusDispersionCoefficient2 = New DataTypes.IntNode(Me, "BusDispersionCoefficient2")
        _BusTravelTimeCoefficient1 = New DataTypes.IntNode(Me, "BusTravelTimeCoefficient1")
        _BusTravelTimeCoefficient2 = New DataTypes.IntNode(Me, "BusTravelTimeCoefficient2")
        _TramDispersalType = New DispersionTypeNode(Me, "TramDispersalType")
        _TramDispersionCoefficient1 = New DataTypes.IntNode(Me, "TramDispersionCoefficient1")
        _TramDispersionCoefficient2 = New DataTypes.IntNode(Me, "TramDispersionCoefficient2")
        _TramTravelTimeCoefficient1 = New DataTypes.IntNode(Me, "TramTravelTimeCoefficient1")
        _TramTravelTimeCoefficient2 = New DataTypes.IntNode(Me, "TramTravelTimeCoefficient2")
        _UseBusNetworkDefaultAcceleration = New DataTypes.BoolDataItem(Me, "UseBusNetworkDefaultAcceleration")
        _BusAcceleration = New DataTypes.DoubleField(Me, "BusAcceleration")
        _UseTramNetworkDefaultAcceleration = New DataTypes.BoolDataItem(Me, "UseTramNetworkDefaultAcceleration")
        _TramAcceleration = New DataTypes.DoubleField(Me, "TramAcceleration")
        _InitialQueue = New DataTypes.ScalarNode(Me, "InitialQueue")
        _TypeOfVehicleInService = New LinkVehicleInServiceSetting(Me, "TypeOfVehicleInService")
        _VehicleInService = New VehicleInServiceInclusionSetting(Me, "VehicleInService")
        _TypeOfRandomParameter = New RandomParameterSetting(Me, "TypeOfRandomParameter")
        _RandomParameter = New DataTypes.DoubleField(Me, "RandomParameter")
        _AutoCycleTime = New DataTypes.BoolDataItem(Me, "AutoCycleTime")
        _CycleTimeControllerStream = New MetaString(Me, "CycleTimeControllerStream")
        _CycleTime = New DataTypes.IntNode(Me, "CycleTime")
        ' AnalysisSetDataGroup and DemandSetDataGroup are constructed here but are not in the
        ' InitializeFieldValue list below. They keep whatever state their constructors give them until
        ' loaded or copied.
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

        ' Defaults are applied only after all 27 nodes exist. If this block were moved above the
        ' construction lines, the calls would receive Nothing.
        If SetDefaults Then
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
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTime)
        End If
    End Sub

    ''' <summary>
    ''' Clone constructor used by Merge. It builds new nodes of the same types, owned by this
    ''' instance but described by itemToClone's schemas, without applying defaults or copying any
    ''' value. Values arrive afterwards through AddChild; used on its own, it yields nodes in their
    ''' constructor state.
    ''' </summary>
    Public Sub New(ByVal parentIn As ModellingSettings, ByVal itemToClone As FeederPathSegmentModellingAdvanced)
        Me.mParent = parentIn
        ' The schema comes from the source, not from parentIn, so this constructor does not fail
        ' when parentIn is Nothing or belongs to another tree. itemToClone itself must not be
        ' Nothing.
        Me.mSchema = itemToClone.Schema

        ' Each node takes the schema of the matching node in itemToClone. A disposed source holds
        ' Nothing in these fields, so cloning one fails here with NullReferenceException.
        _NormalDispersalType = New DispersionTypeNode(Me, itemToClone._NormalDispersalType.Schema)
        _NormalDispersalCoefficient = New DataTypes.IntNode(Me, itemToClone._NormalDispersalCoefficient.Schema)
        _NormalTravelTimeCoefficient = New DataTypes.IntNode(Me, itemToClone._NormalTravelTimeCoefficient.Schema)
        _BusDispersalType = New DispersionTypeNode(Me, itemToClone._BusDispersalType.Schema)
        _BusDispersionCoefficient1 = New DataTypes.IntNode(Me, itemToClone._BusDispersionCoefficient1.Schema)
        _BusDispersionCoefficient2 = New DataTypes.IntNode(Me, itemToClone._BusDispersionCoefficient2.Schema)
        _BusTravelTimeCoefficient1 = New DataTypes.IntNode(Me, itemToClone._BusTravelTimeCoefficient1.Schema)
        _BusTravelTimeCoefficient2 = New DataTypes.IntNode(Me, itemToClone._BusTravelTimeCoefficient2.Schema)
        _TramDispersalType = New DispersionTypeNode(Me, itemToClone._TramDispersalType.Schema)
        _TramDispersionCoefficient1 = New DataTypes.IntNode(Me, itemToClone._TramDispersionCoefficient1.Schema)
        _TramDispersionCoefficient2 = New DataTypes.IntNode(Me, itemToClone._TramDispersionCoefficient2.Schema)
        _TramTravelTimeCoefficient1 = New DataTypes.IntNode(Me, itemToClone._TramTravelTimeCoefficient1.Schema)
        _TramTravelTimeCoefficient2 = New DataTypes.IntNode(Me, itemToClone._TramTravelTimeCoefficient2.Schema)
        _UseBusNetworkDefaultAcceleration = New DataTypes.BoolDataItem(Me, itemToClone._UseBusNetworkDefaultAcceleration.Schema)
        _BusAcceleration = New DataTypes.DoubleField(Me, itemToClone._BusAcceleration.Schema)
        _UseTramNetworkDefaultAcceleration = New DataTypes.BoolDataItem(Me, itemToClone._UseTramNetworkDefaultAcceleration.Schema)
        _TramAcceleration = New DataTypes.DoubleField(Me, itemToClone._TramAcceleration.Schema)
        _InitialQueue = New DataTypes.ScalarNode(Me, itemToClone._InitialQueue.Schema)
        _TypeOfVehicleInService = New LinkVehicleInServiceSetting(Me, itemToClone._TypeOfVehicleInService.Schema)
        _VehicleInService = New VehicleInServiceInclusionSetting(Me, itemToClone._VehicleInService.Schema)
        _TypeOfRandomParameter = New RandomParameterSetting(Me, itemToClone._TypeOfRandomParameter.Schema)
        _RandomParameter = New DataTypes.DoubleField(Me, itemToClone._RandomParameter.Schema)
        _AutoCycleTime = New DataTypes.BoolDataItem(Me, itemToClone._AutoCycleTime.Schema)
        _CycleTimeControllerStream = New MetaString(Me, itemToClone._CycleTimeControllerStream.Schema)
        _CycleTime = New DataTypes.IntNode(Me, itemToClone._CycleTime.Schema)
        ' Unlike the defaulting constructor, this one treats the two data groups exactly like the
        ' other 25 nodes, since no node receives a default here.
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

#End Region

#Region " Parent "

    ''' <summary>
    ''' Owning settings object. The constructors set it and Dispose clears it, and both Parent
    ''' properties return it, so they yield Nothing after a disposing pass.
    ''' </summary>
    Private mParent As ModellingSettings

    ''' <summary>
    ''' Get Parent
    ''' </summary>
    Public ReadOnly Property Parent() As ModellingSettings
        Get
            Return Me.mParent
        End Get
    End Property

    ''' <summary>
    ''' Private implementation of Core.IHierarchyNode.Parent. It returns the same owner typed as
    ''' Core.IModelObject, so hierarchy code can walk upward without knowing the ModellingSettings
    ''' type.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return Me.mParent
        End Get
    End Property

#End Region

#Region " Schema "

    ''' <summary>
    ''' ReadOnly, so only the constructors set it and an instance keeps one schema for its whole
    ''' life. Clones made through Merge are given the source's Schema value rather than looking
    ''' theirs up again.
    ''' </summary>
    Private ReadOnly mSchema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Get Schema
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Schema = mSchema
        End Get
    End Property

#End Region

#Region " NormalDispersalType "

    ''' <summary>
    ''' WithEvents lets the Handles clause on OnChildDataChanged subscribe to this node whenever the
    ''' field is assigned and unsubscribe when it is set to Nothing. The same holds for every node
    ''' field below.
    ''' </summary>
    Dim WithEvents _NormalDispersalType As DispersionTypeNode
    ''' <summary>
    ''' Get _NormalDispersalType
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property NormalDispersalType() As DispersionTypeNode Implements IAdvancedOptions.NormalDispersalType
        Get
            Return Me._NormalDispersalType
        End Get
    End Property

#End Region

#Region " NormalDispersalCoefficient "

    Dim WithEvents _NormalDispersalCoefficient As DataTypes.IntNode
    ''' <summary>
    ''' Get _NormalDispersalCoefficient
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property NormalDispersalCoefficient() As DataTypes.IntNode Implements IAdvancedOptions.NormalDispersalCoefficient
        Get
            Return Me._NormalDispersalCoefficient
        End Get
    End Property

#End Region

#Region " NormalTravelTimeCoefficient "

    Dim WithEvents _NormalTravelTimeCoefficient As DataTypes.IntNode
    ''' <summary>
    ''' Get _NormalTravelTimeCoefficient
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property NormalTravelTimeCoefficient() As DataTypes.IntNode Implements IAdvancedOptions.NormalTravelTimeCoefficient
        Get
            Return Me._NormalTravelTimeCoefficient
        End Get
    End Property

#End Region

#Region " BusDispersalType "

    ''' <summary>
    ''' The three dispersion-type nodes are written through a cast to DataTypes.StringNodeBase in
    ''' WriteText, and read back with LoadFromXml like the integer nodes.
    ''' </summary>
    Dim WithEvents _BusDispersalType As DispersionTypeNode
    ''' <summary>
    ''' Get _BusDispersalType
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property BusDispersalType() As DispersionTypeNode Implements IAdvancedOptions.BusDispersalType
        Get
            Return Me._BusDispersalType
        End Get
    End Property

#End Region

#Region " BusDispersionCoefficient1 "

    ''' <summary>
    ''' The integer coefficient nodes all follow one pattern: they are defaulted in the constructor,
    ''' copied with CopyFrom, loaded with LoadFromXml and saved with SaveToXml.
    ''' </summary>
    Dim WithEvents _BusDispersionCoefficient1 As DataTypes.IntNode
    ''' <summary>
    ''' Get _BusDispersionCoefficient1
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property BusDispersionCoefficient1() As DataTypes.IntNode Implements IAdvancedOptions.BusDispersionCoefficient1
        Get
            Return Me._BusDispersionCoefficient1
        End Get
    End Property

#End Region

#Region " BusDispersionCoefficient2 "

    Dim WithEvents _BusDispersionCoefficient2 As DataTypes.IntNode
    ''' <summary>
    ''' Get _BusDispersionCoefficient2
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property BusDispersionCoefficient2() As DataTypes.IntNode Implements IAdvancedOptions.BusDispersionCoefficient2
        Get
            Return Me._BusDispersionCoefficient2
        End Get
    End Property

#End Region

#Region " BusTravelTimeCoefficient1 "

    Dim WithEvents _BusTravelTimeCoefficient1 As DataTypes.IntNode
    ''' <summary>
    ''' Get _BusTravelTimeCoefficient1
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property BusTravelTimeCoefficient1() As DataTypes.IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient1
        Get
            Return Me._BusTravelTimeCoefficient1
        End Get
    End Property

#End Region

#Region " BusTravelTimeCoefficient2 "

    Dim WithEvents _BusTravelTimeCoefficient2 As DataTypes.IntNode
    ''' <summary>
    ''' Get _BusTravelTimeCoefficient2
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property BusTravelTimeCoefficient2() As DataTypes.IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient2
        Get
            Return Me._BusTravelTimeCoefficient2
        End Get
    End Property

#End Region

#Region " TramDispersalType "

    Dim WithEvents _TramDispersalType As DispersionTypeNode
    ''' <summary>
    ''' Get _TramDispersalType
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TramDispersalType() As DispersionTypeNode Implements IAdvancedOptions.TramDispersalType
        Get
            Return Me._TramDispersalType
        End Get
    End Property

#End Region

#Region " TramDispersionCoefficient1 "

    Dim WithEvents _TramDispersionCoefficient1 As DataTypes.IntNode
    ''' <summary>
    ''' Get _TramDispersionCoefficient1
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TramDispersionCoefficient1() As DataTypes.IntNode Implements IAdvancedOptions.TramDispersionCoefficient1
        Get
            Return Me._TramDispersionCoefficient1
        End Get
    End Property

#End Region

#Region " TramDispersionCoefficient2 "

    Dim WithEvents _TramDispersionCoefficient2 As DataTypes.IntNode
    ''' <summary>
    ''' Get _TramDispersionCoefficient2
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TramDispersionCoefficient2() As DataTypes.IntNode Implements IAdvancedOptions.TramDispersionCoefficient2
        Get
            Return Me._TramDispersionCoefficient2
        End Get
    End Property

#End Region

#Region " TramTravelTimeCoefficient1 "

    Dim WithEvents _TramTravelTimeCoefficient1 As DataTypes.IntNode
    ''' <summary>
    ''' Get _TramTravelTimeCoefficient1
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TramTravelTimeCoefficient1() As DataTypes.IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient1
        Get
            Return Me._TramTravelTimeCoefficient1
        End Get
    End Property

#End Region

#Region " TramTravelTimeCoefficient2 "

    Dim WithEvents _TramTravelTimeCoefficient2 As DataTypes.IntNode
    ''' <summary>
    ''' Get _TramTravelTimeCoefficient2
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TramTravelTimeCoefficient2() As DataTypes.IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient2
        Get
            Return Me._TramTravelTimeCoefficient2
        End Get
    End Property

#End Region

#Region " UseBusNetworkDefaultAcceleration "

    ''' <summary>
    ''' Boolean items differ from the integer nodes in their I/O: they load with ReadXml and save
    ''' through their own WriteXml function, which returns a string.
    ''' </summary>
    Dim WithEvents _UseBusNetworkDefaultAcceleration As DataTypes.BoolDataItem
    ''' <summary>
    ''' Get _UseBusNetworkDefaultAcceleration
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UseBusNetworkDefaultAcceleration() As DataTypes.BoolDataItem Implements IAdvancedOptions.UseBusNetworkDefaultAcceleration
        Get
            Return Me._UseBusNetworkDefaultAcceleration
        End Get
    End Property

#End Region

#Region " BusAcceleration "

    ''' <summary>
    ''' DoubleField values are loaded with LoadFromXml but saved through ToXmlValue, so the reader
    ''' and the writer call differently named members for the same element.
    ''' </summary>
    Dim WithEvents _BusAcceleration As DataTypes.DoubleField
    ''' <summary>
    ''' Get _BusAcceleration
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property BusAcceleration() As DataTypes.DoubleField Implements IAdvancedOptions.BusAcceleration
        Get
            Return Me._BusAcceleration
        End Get
    End Property

#End Region

#Region " UseTramNetworkDefaultAcceleration "

    Dim WithEvents _UseTramNetworkDefaultAcceleration As DataTypes.BoolDataItem
    ''' <summary>
    ''' Get _UseTramNetworkDefaultAcceleration
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UseTramNetworkDefaultAcceleration() As DataTypes.BoolDataItem Implements IAdvancedOptions.UseTramNetworkDefaultAcceleration
        Get
            Return Me._UseTramNetworkDefaultAcceleration
        End Get
    End Property

#End Region

#Region " TramAcceleration "

    Dim WithEvents _TramAcceleration As DataTypes.DoubleField
    ''' <summary>
    ''' Get _TramAcceleration
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TramAcceleration() As DataTypes.DoubleField Implements IAdvancedOptions.TramAcceleration
        Get
            Return Me._TramAcceleration
        End Get
    End Property

#End Region

#Region " InitialQueue "

    ''' <summary>
    ''' ScalarNode follows the same pairing as DoubleField: LoadFromXml on the way in, ToXmlValue on
    ''' the way out.
    ''' </summary>
    Dim WithEvents _InitialQueue As DataTypes.ScalarNode
    ''' <summary>
    ''' Get _InitialQueue
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property InitialQueue() As DataTypes.ScalarNode Implements IAdvancedOptions.InitialQueue
        Get
            Return Me._InitialQueue
        End Get
    End Property

#End Region

#Region " TypeOfVehicleInService "

    ''' <summary>
    ''' The three setting nodes of this group (vehicle-in-service type, inclusion and
    ''' random-parameter type) use LoadFromXml and SaveToXml and are defaulted with the rest.
    ''' </summary>
    Dim WithEvents _TypeOfVehicleInService As LinkVehicleInServiceSetting
    ''' <summary>
    ''' Get _TypeOfVehicleInService
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TypeOfVehicleInService() As LinkVehicleInServiceSetting Implements IAdvancedOptions.TypeOfVehicleInService
        Get
            Return Me._TypeOfVehicleInService
        End Get
    End Property

#End Region

#Region " VehicleInService "

    Dim WithEvents _VehicleInService As VehicleInServiceInclusionSetting
    ''' <summary>
    ''' Get _VehicleInService
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property VehicleInService() As VehicleInServiceInclusionSetting Implements IAdvancedOptions.VehicleInService
        Get
            Return Me._VehicleInService
        End Get
    End Property

#End Region

#Region " TypeOfRandomParameter "

    Dim WithEvents _TypeOfRandomParameter As RandomParameterSetting
    ''' <summary>
    ''' Get _TypeOfRandomParameter
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TypeOfRandomParameter() As RandomParameterSetting Implements IAdvancedOptions.TypeOfRandomParameter
        Get
            Return Me._TypeOfRandomParameter
        End Get
    End Property

#End Region

#Region " RandomParameter "

    Dim WithEvents _RandomParameter As DataTypes.DoubleField
    ''' <summary>
    ''' Get _RandomParameter
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property RandomParameter() As DataTypes.DoubleField Implements IAdvancedOptions.RandomParameter
        Get
            Return Me._RandomParameter
        End Get
    End Property

#End Region

#Region " AutoCycleTime "

    Dim WithEvents _AutoCycleTime As DataTypes.BoolDataItem
    ''' <summary>
    ''' Get _AutoCycleTime
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AutoCycleTime() As DataTypes.BoolDataItem Implements IAdvancedOptions.AutoCycleTime
        Get
            Return Me._AutoCycleTime
        End Get
    End Property

#End Region

#Region " CycleTimeControllerStream "

    ''' <summary>
    ''' MetaString is read with ReadXml and written with GetXmlText, the same pair used by the two
    ''' data groups.
    ''' </summary>
    Dim WithEvents _CycleTimeControllerStream As MetaString
    ''' <summary>
    ''' Get _CycleTimeControllerStream
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CycleTimeControllerStream() As MetaString Implements IAdvancedOptions.CycleTimeControllerStream
        Get
            Return Me._CycleTimeControllerStream
        End Get
    End Property

#End Region

#Region " CycleTime "

    Dim WithEvents _CycleTime As DataTypes.IntNode
    ''' <summary>
    ''' Get _CycleTime
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CycleTime() As DataTypes.IntNode Implements IAdvancedOptions.CycleTime
        Get
            Return Me._CycleTime
        End Get
    End Property

#End Region

#Region " AnalysisSetDataGroup "

    ''' <summary>
    ''' Receives no default in the constructor, and AddChild merges it through its own AddChild
    ''' rather than overwriting it with CopyFrom.
    ''' </summary>
    Dim WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    ''' <summary>
    ''' Get _AnalysisSetDataGroup
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem
        Get
            Return Me._AnalysisSetDataGroup
        End Get
    End Property

#End Region

#Region " DemandSetDataGroup "

    ''' <summary>
    ''' Handled like AnalysisSetDataGroup: not defaulted, merged through AddChild, read with ReadXml
    ''' and written with GetXmlText.
    ''' </summary>
    Dim WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    ''' <summary>
    ''' Get _DemandSetDataGroup
    ''' </summary>
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
        Get
            Return Me._DemandSetDataGroup
        End Get
    End Property

#End Region


#Region " Changed Event "

    ''' <summary>
    ''' This event signals that Data within this item, or an item that it owns (recursively) has changed.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Single handler for all 27 child nodes. It re-raises DataChangedEvent with the original
    ''' sender and arguments untouched, so a listener on this object learns which child changed
    ''' instead of seeing this object as the source. Because subscription comes from the Handles
    ''' clause, a node added as a new field must also be listed here or its changes will not
    ''' propagate.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal item As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _NormalDispersalType.DataChangedEvent, _NormalDispersalCoefficient.DataChangedEvent, _NormalTravelTimeCoefficient.DataChangedEvent, _BusDispersalType.DataChangedEvent, _BusDispersionCoefficient1.DataChangedEvent, _BusDispersionCoefficient2.DataChangedEvent, _BusTravelTimeCoefficient1.DataChangedEvent, _BusTravelTimeCoefficient2.DataChangedEvent, _TramDispersalType.DataChangedEvent, _TramDispersionCoefficient1.DataChangedEvent, _TramDispersionCoefficient2.DataChangedEvent, _TramTravelTimeCoefficient1.DataChangedEvent, _TramTravelTimeCoefficient2.DataChangedEvent, _UseBusNetworkDefaultAcceleration.DataChangedEvent, _BusAcceleration.DataChangedEvent, _UseTramNetworkDefaultAcceleration.DataChangedEvent, _TramAcceleration.DataChangedEvent, _InitialQueue.DataChangedEvent, _TypeOfVehicleInService.DataChangedEvent, _VehicleInService.DataChangedEvent, _TypeOfRandomParameter.DataChangedEvent, _RandomParameter.DataChangedEvent, _AutoCycleTime.DataChangedEvent, _CycleTimeControllerStream.DataChangedEvent, _CycleTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(item, e)
    End Sub

#End Region

#Region " Disposal "

    ''' <summary>
    ''' Set by Dispose(Boolean) and never cleared. Once it is True, any further Dispose call skips
    ''' all clean-up.
    ''' </summary>
    Private bIsDisposed As Boolean

    ''' <summary>
    ''' Exposed through IAdvancedOptions so holders of the interface can check it before touching
    ''' nodes, which read as Nothing after a disposing pass.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements IAdvancedOptions.IsDisposed
        Get
            Return bIsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Dispose pattern: disposing True releases the child nodes and the parent link, while False
    ''' only marks the instance. In both cases the flag is set, so calling Dispose(False) first
    ''' means a later Dispose(True) no longer frees the children.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.bIsDisposed Then
            If disposing Then

                ' Each child is disposed before its field is set to Nothing. Clearing a WithEvents
                ' field also removes its OnChildDataChanged subscription, so a disposed node can
                ' no longer raise events through this object. After this block every node property
                ' returns Nothing.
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


                ' The back reference to the owner is dropped last, after every child has been
                ' released.
                Me.mParent = Nothing
            End If
        End If
        ' Sits outside both Ifs, so the flag is set even when disposing is False. The guard above
        ' keeps a repeat call from calling Dispose on fields that are already Nothing.
        Me.bIsDisposed = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Always passes disposing True, so a public Dispose releases the children as well as
        ' marking the instance.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object, because the disposing pass has
        ' already run.
        System.GC.SuppressFinalize(Me)
    End Sub

    'Cloning - This code will clone all of the Data values
    Public Function Merge(ByVal ToParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' CType throws InvalidCastException when ToParent is some other kind of model object. A
        ' Nothing ToParent passes through and produces an instance with no parent, which the clone
        ' constructor accepts.
        Dim newItem As FeederPathSegmentModellingAdvanced = New FeederPathSegmentModellingAdvanced(CType(ToParent, ModellingSettings), Me)
        ' The clone constructor only shapes the new nodes, so this call is what carries the values
        ' across. Without it, Merge would return an instance holding constructor-state values.
        newItem.AddChild(Me)
        ' The returned instance is owned by ToParent; this instance is left unchanged by the
        ' merge.
        Return newItem
    End Function

    ''' <summary>
    ''' Merge relies on this method to fill a freshly cloned instance. If either this instance or
    ''' Source has been disposed, its node fields are Nothing and the first CopyFrom throws
    ''' NullReferenceException.
    ''' </summary>
    Public Sub AddChild(ByVal ToCopyFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Values are copied from ToCopyFrom into the child nodes this object already holds. No
        ' node is replaced, so the WithEvents bindings stay in place. DirectCast throws
        ' InvalidCastException unless ToCopyFrom is an FeederPathSegmentModellingAdvanced. Nothing fails with
        ' NullReferenceException at the first Source field read.
        Dim Source As FeederPathSegmentModellingAdvanced = DirectCast(ToCopyFrom, FeederPathSegmentModellingAdvanced)

        ' Nodes are copied in declaration order, one field at a time. Each CopyFrom may raise a
        ' DataChangedEvent that OnChildDataChanged forwards, so listeners can see the copy happen
        ' field by field.
        _NormalDispersalType.CopyFrom(Source._NormalDispersalType)

        _NormalDispersalCoefficient.CopyFrom(Source._NormalDispersalCoefficient)

        _NormalTravelTimeCoefficient.CopyFrom(Source._NormalTravelTimeCoefficient)

        _BusDispersalType.CopyFrom(Source._BusDispersalType)

        _BusDispersionCoefficient1.CopyFrom(Source._BusDispersionCoefficient1)

        _BusDispersionCoefficient2.CopyFrom(Source._BusDispersionCoefficient2)

        _BusTravelTimeCoefficient1.CopyFrom(Source._BusTravelTimeCoefficient1)

        _BusTravelTimeCoefficient2.CopyFrom(Source._BusTravelTimeCoefficient2)

        _TramDispersalType.CopyFrom(Source._TramDispersalType)

        _TramDispersionCoefficient1.CopyFrom(Source._TramDispersionCoefficient1)

        _TramDispersionCoefficient2.CopyFrom(Source._TramDispersionCoefficient2)

        _TramTravelTimeCoefficient1.CopyFrom(Source._TramTravelTimeCoefficient1)

        _TramTravelTimeCoefficient2.CopyFrom(Source._TramTravelTimeCoefficient2)

        _UseBusNetworkDefaultAcceleration.CopyFrom(Source._UseBusNetworkDefaultAcceleration)

        _BusAcceleration.CopyFrom(Source._BusAcceleration)

        _UseTramNetworkDefaultAcceleration.CopyFrom(Source._UseTramNetworkDefaultAcceleration)

        _TramAcceleration.CopyFrom(Source._TramAcceleration)

        _InitialQueue.CopyFrom(Source._InitialQueue)

        _TypeOfVehicleInService.CopyFrom(Source._TypeOfVehicleInService)

        _VehicleInService.CopyFrom(Source._VehicleInService)

        _TypeOfRandomParameter.CopyFrom(Source._TypeOfRandomParameter)

        _RandomParameter.CopyFrom(Source._RandomParameter)

        _AutoCycleTime.CopyFrom(Source._AutoCycleTime)

        _CycleTimeControllerStream.CopyFrom(Source._CycleTimeControllerStream)

        _CycleTime.CopyFrom(Source._CycleTime)

        ' The two data groups are merged through their own AddChild instead of CopyFrom. Whatever
        ' those nodes do with incoming children therefore governs how the groups combine.
        _AnalysisSetDataGroup.AddChild(Source._AnalysisSetDataGroup)

        _DemandSetDataGroup.AddChild(Source._DemandSetDataGroup)
    End Sub


#End Region

#Region " Reader "

    ''' <summary>
    ''' Despite its name, this method reads: it fills the existing nodes from the child elements of
    ''' xmlNode_In and writes nothing back. Elements are found by name, so their order in the XML
    ''' does not matter. A missing element leaves that node's current value unchanged, whether that
    ''' is a default or the result of an earlier load. xmlNode_In must not be Nothing, or the first
    ''' SelectSingleNode call throws NullReferenceException.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode_In As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml


        'Get the Children of xmlNode_In
        Dim normalDispersalTypeNode As System.Xml.XmlNode

        ' A bare name is a relative XPath that matches only direct children of xmlNode_In. If
        ' several children share the name, the first in document order is used and the rest are
        ' ignored.
        normalDispersalTypeNode = xmlNode_In.SelectSingleNode("NormalDispersalType")

        ' Skipping absent elements lets partial XML load. For example, a block containing only a
        ' CycleTime element hands that element to _CycleTime and leaves the other 26 nodes exactly
        ' as they were.
        If Not (normalDispersalTypeNode Is Nothing) Then
            _NormalDispersalType.LoadFromXml(normalDispersalTypeNode)
        End If

        Dim normalDispersalCoefficientNode As System.Xml.XmlNode

        normalDispersalCoefficientNode = xmlNode_In.SelectSingleNode("NormalDispersalCoefficient")

        If Not (normalDispersalCoefficientNode Is Nothing) Then
            _NormalDispersalCoefficient.LoadFromXml(normalDispersalCoefficientNode)
        End If

        Dim normalTravelTimeCoefficientNode As System.Xml.XmlNode

        normalTravelTimeCoefficientNode = xmlNode_In.SelectSingleNode("NormalTravelTimeCoefficient")

        If Not (normalTravelTimeCoefficientNode Is Nothing) Then
            _NormalTravelTimeCoefficient.LoadFromXml(normalTravelTimeCoefficientNode)
        End If

        Dim busDispersalTypeNode As System.Xml.XmlNode

        busDispersalTypeNode = xmlNode_In.SelectSingleNode("BusDispersalType")

        If Not (busDispersalTypeNode Is Nothing) Then
            _BusDispersalType.LoadFromXml(busDispersalTypeNode)
        End If

        Dim busDispersionCoefficient1Node As System.Xml.XmlNode

        busDispersionCoefficient1Node = xmlNode_In.SelectSingleNode("BusDispersionCoefficient1")

        If Not (busDispersionCoefficient1Node Is Nothing) Then
            _BusDispersionCoefficient1.LoadFromXml(busDispersionCoefficient1Node)
        End If

        Dim busDispersionCoefficient2Node As System.Xml.XmlNode

        busDispersionCoefficient2Node = xmlNode_In.SelectSingleNode("BusDispersionCoefficient2")

        If Not (busDispersionCoefficient2Node Is Nothing) Then
            _BusDispersionCoefficient2.LoadFromXml(busDispersionCoefficient2Node)
        End If

        Dim busTravelTimeCoefficient1Node As System.Xml.XmlNode

        busTravelTimeCoefficient1Node = xmlNode_In.SelectSingleNode("BusTravelTimeCoefficient1")

        If Not (busTravelTimeCoefficient1Node Is Nothing) Then
            _BusTravelTimeCoefficient1.LoadFromXml(busTravelTimeCoefficient1Node)
        End If

        Dim busTravelTimeCoefficient2Node As System.Xml.XmlNode

        busTravelTimeCoefficient2Node = xmlNode_In.SelectSingleNode("BusTravelTimeCoefficient2")

        If Not (busTravelTimeCoefficient2Node Is Nothing) Then
            _BusTravelTimeCoefficient2.LoadFromXml(busTravelTimeCoefficient2Node)
        End If

        Dim tramDispersalTypeNode As System.Xml.XmlNode

        tramDispersalTypeNode = xmlNode_In.SelectSingleNode("TramDispersalType")

        If Not (tramDispersalTypeNode Is Nothing) Then
            _TramDispersalType.LoadFromXml(tramDispersalTypeNode)
        End If

        Dim tramDispersionCoefficient1Node As System.Xml.XmlNode

        tramDispersionCoefficient1Node = xmlNode_In.SelectSingleNode("TramDispersionCoefficient1")

        If Not (tramDispersionCoefficient1Node Is Nothing) Then
            _TramDispersionCoefficient1.LoadFromXml(tramDispersionCoefficient1Node)
        End If

        Dim tramDispersionCoefficient2Node As System.Xml.XmlNode

        tramDispersionCoefficient2Node = xmlNode_In.SelectSingleNode("TramDispersionCoefficient2")

        If Not (tramDispersionCoefficient2Node Is Nothing) Then
            _TramDispersionCoefficient2.LoadFromXml(tramDispersionCoefficient2Node)
        End If

        Dim tramTravelTimeCoefficient1Node As System.Xml.XmlNode

        tramTravelTimeCoefficient1Node = xmlNode_In.SelectSingleNode("TramTravelTimeCoefficient1")

        If Not (tramTravelTimeCoefficient1Node Is Nothing) Then
            _TramTravelTimeCoefficient1.LoadFromXml(tramTravelTimeCoefficient1Node)
        End If

        Dim tramTravelTimeCoefficient2Node As System.Xml.XmlNode

        tramTravelTimeCoefficient2Node = xmlNode_In.SelectSingleNode("TramTravelTimeCoefficient2")

        If Not (tramTravelTimeCoefficient2Node Is Nothing) Then
            _TramTravelTimeCoefficient2.LoadFromXml(tramTravelTimeCoefficient2Node)
        End If

        Dim useBusNetworkDefaultAccelerationNode As System.Xml.XmlNode

        useBusNetworkDefaultAccelerationNode = xmlNode_In.SelectSingleNode("UseBusNetworkDefaultAcceleration")

        If Not (useBusNetworkDefaultAccelerationNode Is Nothing) Then
            ' The boolean items, the MetaString and the two data groups load through ReadXml,
            ' while every other node uses LoadFromXml. The member called for each element must fit
            ' its node type, and it pairs with the serializer WriteText calls for the same
            ' element.
            _UseBusNetworkDefaultAcceleration.ReadXml(useBusNetworkDefaultAccelerationNode)
        End If

        Dim busAccelerationNode As System.Xml.XmlNode

        busAccelerationNode = xmlNode_In.SelectSingleNode("BusAcceleration")

        If Not (busAccelerationNode Is Nothing) Then
            _BusAcceleration.LoadFromXml(busAccelerationNode)
        End If

        Dim useTramNetworkDefaultAccelerationNode As System.Xml.XmlNode

        useTramNetworkDefaultAccelerationNode = xmlNode_In.SelectSingleNode("UseTramNetworkDefaultAcceleration")

        If Not (useTramNetworkDefaultAccelerationNode Is Nothing) Then
            _UseTramNetworkDefaultAcceleration.ReadXml(useTramNetworkDefaultAccelerationNode)
        End If

        Dim tramAccelerationNode As System.Xml.XmlNode

        tramAccelerationNode = xmlNode_In.SelectSingleNode("TramAcceleration")

        If Not (tramAccelerationNode Is Nothing) Then
            _TramAcceleration.LoadFromXml(tramAccelerationNode)
        End If

        Dim initialQueueNode As System.Xml.XmlNode

        initialQueueNode = xmlNode_In.SelectSingleNode("InitialQueue")

        If Not (initialQueueNode Is Nothing) Then
            _InitialQueue.LoadFromXml(initialQueueNode)
        End If

        Dim typeOfVehicleInServiceNode As System.Xml.XmlNode

        typeOfVehicleInServiceNode = xmlNode_In.SelectSingleNode("TypeOfVehicleInService")

        If Not (typeOfVehicleInServiceNode Is Nothing) Then
            _TypeOfVehicleInService.LoadFromXml(typeOfVehicleInServiceNode)
        End If

        Dim vehicleInServiceNode As System.Xml.XmlNode

        vehicleInServiceNode = xmlNode_In.SelectSingleNode("VehicleInService")

        If Not (vehicleInServiceNode Is Nothing) Then
            _VehicleInService.LoadFromXml(vehicleInServiceNode)
        End If

        Dim typeOfRandomParameterNode As System.Xml.XmlNode

        typeOfRandomParameterNode = xmlNode_In.SelectSingleNode("TypeOfRandomParameter")

        If Not (typeOfRandomParameterNode Is Nothing) Then
            _TypeOfRandomParameter.LoadFromXml(typeOfRandomParameterNode)
        End If

        Dim randomParameterNode As System.Xml.XmlNode

        randomParameterNode = xmlNode_In.SelectSingleNode("RandomParameter")

        If Not (randomParameterNode Is Nothing) Then
            _RandomParameter.LoadFromXml(randomParameterNode)
        End If

        Dim autoCycleTimeNode As System.Xml.XmlNode

        autoCycleTimeNode = xmlNode_In.SelectSingleNode("AutoCycleTime")

        If Not (autoCycleTimeNode Is Nothing) Then
            _AutoCycleTime.ReadXml(autoCycleTimeNode)
        End If

        Dim cycleTimeControllerStreamNode As System.Xml.XmlNode

        cycleTimeControllerStreamNode = xmlNode_In.SelectSingleNode("CycleTimeControllerStream")

        If Not (cycleTimeControllerStreamNode Is Nothing) Then
            _CycleTimeControllerStream.ReadXml(cycleTimeControllerStreamNode)
        End If

        Dim cycleTimeNode As System.Xml.XmlNode

        cycleTimeNode = xmlNode_In.SelectSingleNode("CycleTime")

        If Not (cycleTimeNode Is Nothing) Then
            _CycleTime.LoadFromXml(cycleTimeNode)
        End If

        Dim analysisSetDataGroupNode As System.Xml.XmlNode

        analysisSetDataGroupNode = xmlNode_In.SelectSingleNode("AnalysisSetDataGroup")

        If Not (analysisSetDataGroupNode Is Nothing) Then
            _AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)
        End If

        Dim demandSetDataGroupNode As System.Xml.XmlNode

        demandSetDataGroupNode = xmlNode_In.SelectSingleNode("DemandSetDataGroup")

        If Not (demandSetDataGroupNode Is Nothing) Then
            ' Last lookup. Afterwards the instance reflects the XML for every element present and
            ' its prior state for every element absent.
            _DemandSetDataGroup.ReadXml(demandSetDataGroupNode)
        End If
    End Sub

#End Region

#Region " Writer "

    ''' <summary>
    ''' Serialises the block as XML text: an &lt;Advanced&gt; element holding one child element per
    ''' node, using the names and order that WriteXml reads, so text written here can be read back.
    ''' Each serializer's string is placed between the tags exactly as returned.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter_In As System.IO.StreamWriter) Implements Core.IModelObject.WriteText


        ' When PermittedTrafficChecker rejects this schema, the method writes nothing at all, not
        ' even an empty <Advanced/>, so the whole block is absent from the output. streamWriter_In
        ' is touched only inside this branch.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.mSchema) Then
            ' WriteLine puts the opening and closing tags on their own lines. The child elements
            ' use Write, so they run together on one line between them.
            streamWriter_In.WriteLine("<Advanced>")

            ' The dispersion-type nodes are serialised through DataTypes.StringNodeBase. A
            ' SaveToXml that DispersionTypeNode declared with Shadows would be bypassed here,
            ' while an Overrides version would still run.
            Dim SaveString As String = CType(Me._NormalDispersalType, DataTypes.StringNodeBase).SaveToXml()
            ' An empty result becomes a self-closing element; any other string is wrapped. For
            ' example, a result of "3" is written as <NormalDispersalType>3</NormalDispersalType>.
            ' The same empty-or-wrapped choice repeats for every element below.
            If (SaveString = "") Then
                streamWriter_In.Write("<NormalDispersalType/>")
            Else
                streamWriter_In.Write("<NormalDispersalType>" & SaveString & "</NormalDispersalType>")
            End If

            SaveString = Me._NormalDispersalCoefficient.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<NormalDispersalCoefficient/>")
            Else
                streamWriter_In.Write("<NormalDispersalCoefficient>" & SaveString & "</NormalDispersalCoefficient>")
            End If

            SaveString = Me._NormalTravelTimeCoefficient.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<NormalTravelTimeCoefficient/>")
            Else
                streamWriter_In.Write("<NormalTravelTimeCoefficient>" & SaveString & "</NormalTravelTimeCoefficient>")
            End If

            SaveString = CType(Me._BusDispersalType, DataTypes.StringNodeBase).SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<BusDispersalType/>")
            Else
                streamWriter_In.Write("<BusDispersalType>" & SaveString & "</BusDispersalType>")
            End If

            SaveString = Me._BusDispersionCoefficient1.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<BusDispersionCoefficient1/>")
            Else
                streamWriter_In.Write("<BusDispersionCoefficient1>" & SaveString & "</BusDispersionCoefficient1>")
            End If

            SaveString = Me._BusDispersionCoefficient2.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<BusDispersionCoefficient2/>")
            Else
                streamWriter_In.Write("<BusDispersionCoefficient2>" & SaveString & "</BusDispersionCoefficient2>")
            End If

            SaveString = Me._BusTravelTimeCoefficient1.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<BusTravelTimeCoefficient1/>")
            Else
                streamWriter_In.Write("<BusTravelTimeCoefficient1>" & SaveString & "</BusTravelTimeCoefficient1>")
            End If

            SaveString = Me._BusTravelTimeCoefficient2.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<BusTravelTimeCoefficient2/>")
            Else
                streamWriter_In.Write("<BusTravelTimeCoefficient2>" & SaveString & "</BusTravelTimeCoefficient2>")
            End If

            SaveString = CType(Me._TramDispersalType, DataTypes.StringNodeBase).SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<TramDispersalType/>")
            Else
                streamWriter_In.Write("<TramDispersalType>" & SaveString & "</TramDispersalType>")
            End If

            SaveString = Me._TramDispersionCoefficient1.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<TramDispersionCoefficient1/>")
            Else
                streamWriter_In.Write("<TramDispersionCoefficient1>" & SaveString & "</TramDispersionCoefficient1>")
            End If

            SaveString = Me._TramDispersionCoefficient2.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<TramDispersionCoefficient2/>")
            Else
                streamWriter_In.Write("<TramDispersionCoefficient2>" & SaveString & "</TramDispersionCoefficient2>")
            End If

            SaveString = Me._TramTravelTimeCoefficient1.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<TramTravelTimeCoefficient1/>")
            Else
                streamWriter_In.Write("<TramTravelTimeCoefficient1>" & SaveString & "</TramTravelTimeCoefficient1>")
            End If

            SaveString = Me._TramTravelTimeCoefficient2.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<TramTravelTimeCoefficient2/>")
            Else
                streamWriter_In.Write("<TramTravelTimeCoefficient2>" & SaveString & "</TramTravelTimeCoefficient2>")
            End If

            ' Boolean items produce their text through a WriteXml function that returns a string;
            ' it does not write to the stream.
            SaveString = Me._UseBusNetworkDefaultAcceleration.WriteXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<UseBusNetworkDefaultAcceleration/>")
            Else
                streamWriter_In.Write("<UseBusNetworkDefaultAcceleration>" & SaveString & "</UseBusNetworkDefaultAcceleration>")
            End If

            ' A DoubleField that yields an empty string produces <BusAcceleration/>, and WriteXml
            ' will later hand that empty element to LoadFromXml.
            SaveString = Me._BusAcceleration.ToXmlValue()
            If (SaveString = "") Then
                streamWriter_In.Write("<BusAcceleration/>")
            Else
                streamWriter_In.Write("<BusAcceleration>" & SaveString & "</BusAcceleration>")
            End If

            SaveString = Me._UseTramNetworkDefaultAcceleration.WriteXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<UseTramNetworkDefaultAcceleration/>")
            Else
                streamWriter_In.Write("<UseTramNetworkDefaultAcceleration>" & SaveString & "</UseTramNetworkDefaultAcceleration>")
            End If

            SaveString = Me._TramAcceleration.ToXmlValue()
            If (SaveString = "") Then
                streamWriter_In.Write("<TramAcceleration/>")
            Else
                streamWriter_In.Write("<TramAcceleration>" & SaveString & "</TramAcceleration>")
            End If

            SaveString = Me._InitialQueue.ToXmlValue()
            If (SaveString = "") Then
                streamWriter_In.Write("<InitialQueue/>")
            Else
                streamWriter_In.Write("<InitialQueue>" & SaveString & "</InitialQueue>")
            End If

            ' The setting nodes use SaveToXml like the integer nodes, with no cast, unlike the
            ' dispersion types above.
            SaveString = Me._TypeOfVehicleInService.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<TypeOfVehicleInService/>")
            Else
                streamWriter_In.Write("<TypeOfVehicleInService>" & SaveString & "</TypeOfVehicleInService>")
            End If

            SaveString = Me._VehicleInService.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<VehicleInService/>")
            Else
                streamWriter_In.Write("<VehicleInService>" & SaveString & "</VehicleInService>")
            End If

            SaveString = Me._TypeOfRandomParameter.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<TypeOfRandomParameter/>")
            Else
                streamWriter_In.Write("<TypeOfRandomParameter>" & SaveString & "</TypeOfRandomParameter>")
            End If

            SaveString = Me._RandomParameter.ToXmlValue()
            If (SaveString = "") Then
                streamWriter_In.Write("<RandomParameter/>")
            Else
                streamWriter_In.Write("<RandomParameter>" & SaveString & "</RandomParameter>")
            End If

            SaveString = Me._AutoCycleTime.WriteXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<AutoCycleTime/>")
            Else
                streamWriter_In.Write("<AutoCycleTime>" & SaveString & "</AutoCycleTime>")
            End If

            ' MetaString and the two data groups use GetXmlText, whose counterpart in the reader
            ' is ReadXml.
            SaveString = Me._CycleTimeControllerStream.GetXmlText()
            If (SaveString = "") Then
                streamWriter_In.Write("<CycleTimeControllerStream/>")
            Else
                streamWriter_In.Write("<CycleTimeControllerStream>" & SaveString & "</CycleTimeControllerStream>")
            End If

            SaveString = Me._CycleTime.SaveToXml()
            If (SaveString = "") Then
                streamWriter_In.Write("<CycleTime/>")
            Else
                streamWriter_In.Write("<CycleTime>" & SaveString & "</CycleTime>")
            End If

            ' The data groups are written even though the constructor gives them no defaults. An
            ' untouched group therefore appears as whatever GetXmlText returns for its constructor
            ' state, or as an empty element when that text is empty.
            SaveString = Me._AnalysisSetDataGroup.GetXmlText()
            If (SaveString = "") Then
                streamWriter_In.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter_In.Write("<AnalysisSetDataGroup>" & SaveString & "</AnalysisSetDataGroup>")
            End If

            SaveString = Me._DemandSetDataGroup.GetXmlText()
            If (SaveString = "") Then
                streamWriter_In.Write("<DemandSetDataGroup/>")
            Else
                streamWriter_In.Write("<DemandSetDataGroup>" & SaveString & "</DemandSetDataGroup>")
            End If

            ' The closing tag is also written only inside the permission check, so the output is
            ' either the complete block or nothing.
            streamWriter_In.WriteLine("</Advanced>")
        End If
    End Sub

#End Region

End Class
End Namespace
