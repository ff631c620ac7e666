' Holds the advanced side-modelling settings of one SideModelling parent as 27 child data nodes,
' each created with Me as owner and either an element name or a schema taken from another
' instance. Values come in through WriteXml, which reads matching child elements of an XmlNode
' into the nodes, and go out through WriteText, which writes an <Advanced> block to a StreamWriter
' when PermittedTrafficChecker allows this schema. Merge makes a copy under a new parent in two
' steps: the cloning constructor recreates empty nodes, then AddChild copies the values across.
' Every child's DataChangedEvent is re-raised as this object's own event, and Dispose tears the
' nodes down and releases the parent.
Imports System.Xml
Imports Utilities
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class SideModellingAdvanced
Implements IDisposable
Implements Core.IModelObject
Implements IAdvancedOptions

#Region " Fields "
    '*************************************************************************************************************
    '*************************************************************************************************************
    Private _Parent As TRANSYTDataModel.TRANSYTData.SideModelling
    ''' <summary>
    ''' Set once per instance. The defaulting constructor takes the "Advanced" child of the parent's
    ''' schema, and the cloning constructor takes the schema of the instance being cloned. Being
    ''' ReadOnly, it survives Dispose.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement

    ''' <summary>
    ''' WithEvents lets OnChildDataChanged subscribe to each node's DataChangedEvent through its
    ''' Handles clause. Assigning a new value to one of these fields, including Nothing in Dispose,
    ''' moves that subscription off the old node. Every constructor creates all 27 node fields, and
    ''' they stay set until Dispose.
    ''' </summary>
    Private WithEvents _NormalDispersalType As DispersionTypeNode
    Private WithEvents _NormalDispersalCoefficient As IntNode
    Private WithEvents _NormalTravelTimeCoefficient As IntNode
    Private WithEvents _BusDispersalType As DispersionTypeNode
    ''' <summary>
    ''' Bus and tram each have two dispersion coefficients and two travel-time coefficients, while
    ''' normal traffic has one of each. Each is a separate IntNode with its own element name, event
    ''' and default.
    ''' </summary>
    Private WithEvents _BusDispersionCoefficient1 As IntNode
    Private WithEvents _BusDispersionCoefficient2 As IntNode
    Private WithEvents _BusTravelTimeCoefficient1 As IntNode
    Private WithEvents _BusTravelTimeCoefficient2 As IntNode
    Private WithEvents _TramDispersalType As DispersionTypeNode
    Private WithEvents _TramDispersionCoefficient1 As IntNode
    Private WithEvents _TramDispersionCoefficient2 As IntNode
    Private WithEvents _TramTravelTimeCoefficient1 As IntNode
    Private WithEvents _TramTravelTimeCoefficient2 As IntNode
    ''' <summary>
    ''' Each acceleration flag is a BoolDataItem stored next to its DoubleField acceleration. This
    ''' class applies no rule that links a flag to its value; the two are read, written, copied and
    ''' defaulted independently.
    ''' </summary>
    Private WithEvents _UseBusNetworkDefaultAcceleration As BoolDataItem
    Private WithEvents _BusAcceleration As DoubleField
    Private WithEvents _UseTramNetworkDefaultAcceleration As BoolDataItem
    Private WithEvents _TramAcceleration As DoubleField
    Private WithEvents _InitialQueue As ScalarNode
    Private WithEvents _TypeOfVehicleInService As LinkVehicleInServiceSetting
    Private WithEvents _VehicleInService As VehicleInServiceInclusionSetting
    ''' <summary>
    ''' TypeOfRandomParameter and RandomParameter are independent nodes. Nothing in this class reads
    ''' one of them to decide anything about the other.
    ''' </summary>
    Private WithEvents _TypeOfRandomParameter As RandomParameterSetting
    Private WithEvents _RandomParameter As DoubleField
    ''' <summary>
    ''' This class applies no rule linking AutoCycleTime to CycleTimeControllerStream or CycleTime.
    ''' The three are handled like any other setting.
    ''' </summary>
    Private WithEvents _AutoCycleTime As BoolDataItem
    Private WithEvents _CycleTimeControllerStream As Framework.DataModel.Types.MetaString
    Private WithEvents _CycleTime As IntNode
    ''' <summary>
    ''' These two group nodes are handled differently from the other 25 in four ways. They get no
    ''' default, they are merged through AddChild rather than CopyFrom, they are serialized through
    ''' GetXmlText or ReadXml, and they are not exposed through IAdvancedOptions.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

    ''' <summary>
    ''' Dispose(Boolean) sets this to True on its first call, whatever the disposing flag is. Once
    ''' it is True, later calls skip the teardown.
    ''' </summary>
    Private _IsDisposed As Boolean
#End Region

#Region " Properties "
    '*************************************************************************************************************
    '*************************************************************************************************************
    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.SideModelling
        Get
            ' Typed access to the owning SideModelling. It returns Nothing after Dispose(True) has
            ' cleared the field.
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Private, so the parent is visible as Core.IModelObject only through the IHierarchyNode
    ''' interface. Callers working with this class directly use the strongly typed Parent instead;
    ''' both read the same field.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject _
    Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' WriteText passes this same schema to PermittedTrafficChecker. The cloning constructor also
    ''' reads it from the source instance, so a copy made by Merge shares it.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement _
    Implements Core.IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Each settings property carries the same CollectionItem(True, False) attribute and returns
    ''' the node held in its field, not a new object. Changes made through a property therefore
    ''' reach the very node whose DataChangedEvent OnChildDataChanged is wired to.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property NormalDispersalType() As DispersionTypeNode Implements IAdvancedOptions.NormalDispersalType
        Get
            Return _NormalDispersalType
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property NormalDispersalCoefficient() As IntNode Implements IAdvancedOptions.NormalDispersalCoefficient
        Get
            Return _NormalDispersalCoefficient
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property NormalTravelTimeCoefficient() As IntNode Implements IAdvancedOptions.NormalTravelTimeCoefficient
        Get
            Return _NormalTravelTimeCoefficient
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property BusDispersalType() As DispersionTypeNode Implements IAdvancedOptions.BusDispersalType
        Get
            Return _BusDispersalType
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property BusDispersionCoefficient1() As IntNode Implements IAdvancedOptions.BusDispersionCoefficient1
        Get
            Return _BusDispersionCoefficient1
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property BusDispersionCoefficient2() As IntNode Implements IAdvancedOptions.BusDispersionCoefficient2
        Get
            Return _BusDispersionCoefficient2
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property BusTravelTimeCoefficient1() As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient1
        Get
            Return _BusTravelTimeCoefficient1
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property BusTravelTimeCoefficient2() As IntNode Implements IAdvancedOptions.BusTravelTimeCoefficient2
        Get
            Return _BusTravelTimeCoefficient2
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TramDispersalType() As DispersionTypeNode Implements IAdvancedOptions.TramDispersalType
        Get
            Return _TramDispersalType
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TramDispersionCoefficient1() As IntNode Implements IAdvancedOptions.TramDispersionCoefficient1
        Get
            Return _TramDispersionCoefficient1
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TramDispersionCoefficient2() As IntNode Implements IAdvancedOptions.TramDispersionCoefficient2
        Get
            Return _TramDispersionCoefficient2
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TramTravelTimeCoefficient1() As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient1
        Get
            Return _TramTravelTimeCoefficient1
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TramTravelTimeCoefficient2() As IntNode Implements IAdvancedOptions.TramTravelTimeCoefficient2
        Get
            Return _TramTravelTimeCoefficient2
        End Get
    End Property

    ''' <summary>
    ''' Like the coefficient properties, this returns the live node. The flag and BusAcceleration
    ''' below are separate nodes, and reading one gives no information about the other.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property UseBusNetworkDefaultAcceleration() As BoolDataItem Implements IAdvancedOptions.UseBusNetworkDefaultAcceleration
        Get
            Return _UseBusNetworkDefaultAcceleration
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property BusAcceleration() As DoubleField Implements IAdvancedOptions.BusAcceleration
        Get
            Return _BusAcceleration
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property UseTramNetworkDefaultAcceleration() As BoolDataItem Implements IAdvancedOptions.UseTramNetworkDefaultAcceleration
        Get
            Return _UseTramNetworkDefaultAcceleration
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TramAcceleration() As DoubleField Implements IAdvancedOptions.TramAcceleration
        Get
            Return _TramAcceleration
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property InitialQueue() As ScalarNode Implements IAdvancedOptions.InitialQueue
        Get
            Return _InitialQueue
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TypeOfVehicleInService() As LinkVehicleInServiceSetting Implements IAdvancedOptions.TypeOfVehicleInService
        Get
            Return _TypeOfVehicleInService
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property VehicleInService() As VehicleInServiceInclusionSetting Implements IAdvancedOptions.VehicleInService
        Get
            Return _VehicleInService
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TypeOfRandomParameter() As RandomParameterSetting Implements IAdvancedOptions.TypeOfRandomParameter
        Get
            Return _TypeOfRandomParameter
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property RandomParameter() As DoubleField Implements IAdvancedOptions.RandomParameter
        Get
            Return _RandomParameter
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property AutoCycleTime() As BoolDataItem Implements IAdvancedOptions.AutoCycleTime
        Get
            Return _AutoCycleTime
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CycleTimeControllerStream() As Framework.DataModel.Types.MetaString Implements IAdvancedOptions.CycleTimeControllerStream
        Get
            Return _CycleTimeControllerStream
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CycleTime() As IntNode Implements IAdvancedOptions.CycleTime
        Get
            Return _CycleTime
        End Get
    End Property

    ''' <summary>
    ''' Not declared with Implements IAdvancedOptions, so code that holds this object only as
    ''' IAdvancedOptions cannot reach this group or DemandSetDataGroup.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
        Get
            Return _DemandSetDataGroup
        End Get
    End Property
#End Region

#Region " Constructors "
    '*************************************************************************************************************
    '*************************************************************************************************************
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SideModelling)

        ' Forwards to the two-argument constructor with SetDefaults = True, so callers using this
        ' overload always get a fully defaulted set of settings.
        Me.New(parentIn, True)

    End Sub
    '*************************************************************************************************************
    '*************************************************************************************************************
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SideModelling, ByVal SetDefaults As Boolean)

        ' parentIn must not be Nothing. The next line reads its Schema, which throws
        ' NullReferenceException before any node has been created.
        _Parent = parentIn
        ' WriteText later checks this schema with PermittedTrafficChecker. Instances cloned from
        ' this one reuse it instead of looking it up again.
        _Schema = _Parent.Schema.Children("Advanced")

        ' ------------------------------------------------------------------------------------------------------------------
        _NormalDispersalType = New DispersionTypeNode(Me, "NormalDispersalType")
        ' Each node gets Me as owner plus its element name. These strings match, character for
        ' character, the element names that WriteXml selects and WriteText emits. Renaming one
        ' here means changing it in both of those methods too.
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
        ' ------------------------------------------------------------------------------------------------------------------
        If SetDefaults Then
            ' Defaults go to 25 of the 27 nodes. AnalysisSetDataGroup and DemandSetDataGroup are
            ' not passed to InitializeFieldValue, so they keep whatever state their constructors give
            ' them. Defaults are applied only after every node exists, so no InitializeFieldValue call
            ' runs while a later field is still Nothing.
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

    '*************************************************************************************************************
    '*************************************************************************************************************
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SideModelling,
                   ByVal itemToClone As SideModellingAdvanced)

        ' Cloning constructor used by Merge. parentIn is only stored, never dereferenced, so
        ' Nothing is accepted. itemToClone, however, must be an undisposed instance, because every
        ' one of its node fields is read below.
        _Parent = parentIn
        ' Takes the source's schema rather than calling Children("Advanced") on parentIn. The copy
        ' therefore keeps the schema of the instance it came from, whatever the new parent's
        ' schema is.
        _Schema = itemToClone.Schema
        ' ------------------------------------------------------------------------------------------------------------------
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
        ' The two group nodes are recreated the same way. Their content arrives later through each
        ' group's own AddChild, not through CopyFrom.
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        ' ------------------------------------------------------------------------------------------------------------------

    End Sub

    '*************************************************************************************************************
    '*************************************************************************************************************
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            ' Reports the flag set by Dispose(Boolean). It is also True after a Dispose(False)
            ' call, in which case the child nodes were left in place.
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' With disposing True, this disposes every child node, drops the references and releases the
    ''' parent. With disposing False, it only marks the object as disposed and leaves the children
    ''' alone.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

        ' Prevents a second pass. After the first Dispose(True), all node fields are Nothing, so
        ' repeating the teardown would throw NullReferenceException on the first .Dispose() call.
        If Not _IsDisposed Then

            If disposing Then


                '-------------------------------------------------------------------------
                _NormalDispersalType.Dispose()
                ' Each node is disposed before its field is cleared; the reverse order would lose
                ' the reference. Setting a WithEvents field to Nothing also unhooks
                ' OnChildDataChanged from that node, so a disposed child can no longer forward
                ' events through this object.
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

                ' Once the last pair has run, every node property returns Nothing, and the parent
                ' is cleared next. Serializing, merging or calling AddChild after this
                ' dereferences those Nothing fields and throws.
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing

                _DemandSetDataGroup.Dispose()
                _DemandSetDataGroup = Nothing

                '-------------------------------------------------------------------------
                _Parent = Nothing

            End If


        End If

        ' This sits outside both If blocks. Even a Dispose(False) call leaves IsDisposed True, so
        ' any later Dispose(True) skips the node teardown.
        _IsDisposed = True

    End Sub

    '*************************************************************************************************************
    '*************************************************************************************************************
    Public Overloads Sub Dispose() _
    Implements IDisposable.Dispose

        ' Disposes the child nodes through Dispose(True), then tells the garbage collector not to
        ' finalize this object.
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    '*************************************************************************************************************
    '*************************************************************************************************************
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject _
    Implements Core.IModelObject.Merge

        ' parentIn must be a SideModelling, or DirectCast throws InvalidCastException. Nothing
        ' passes through the cast unchanged, and since the cloning constructor never dereferences
        ' the parent, the result is a copy with no parent.
        Dim NewParent As TRANSYTDataModel.TRANSYTData.SideModelling = DirectCast(parentIn, TRANSYTDataModel.TRANSYTData.SideModelling)
        ' Step one: build empty nodes that share this instance's schemas. They hold no values yet,
        ' so returning NewOutput without the next step would give a blank copy.
        Dim NewOutput As New SideModellingAdvanced(NewParent, Me)

        ' Step two: copy this instance's values into the new object. The original is neither
        ' modified nor detached, so afterwards two separate objects exist, each with its own nodes
        ' and its own DataChangedEvent.
        NewOutput.AddChild(Me)

        Return NewOutput

    End Function

    '*************************************************************************************************************
    '*************************************************************************************************************
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' source must be an SideModellingAdvanced, or DirectCast throws InvalidCastException. Every
        ' child of this object is overwritten from the matching child of source, so this call also
        ' serves as a full copy of the settings.
        Dim sourceSettings As SideModellingAdvanced = DirectCast(source, SideModellingAdvanced)

        ' Copies run in field order, and none depends on the result of another. The order only
        ' changes the sequence in which any DataChangedEvent raised by a node during copying
        ' reaches listeners.
        _NormalDispersalType.CopyFrom(sourceSettings._NormalDispersalType)
        _NormalDispersalCoefficient.CopyFrom(sourceSettings._NormalDispersalCoefficient)
        _NormalTravelTimeCoefficient.CopyFrom(sourceSettings._NormalTravelTimeCoefficient)
        _BusDispersalType.CopyFrom(sourceSettings._BusDispersalType)
        _BusDispersionCoefficient1.CopyFrom(sourceSettings._BusDispersionCoefficient1)
        _BusDispersionCoefficient2.CopyFrom(sourceSettings._BusDispersionCoefficient2)
        _BusTravelTimeCoefficient1.CopyFrom(sourceSettings._BusTravelTimeCoefficient1)
        _BusTravelTimeCoefficient2.CopyFrom(sourceSettings._BusTravelTimeCoefficient2)
        _TramDispersalType.CopyFrom(sourceSettings._TramDispersalType)
        _TramDispersionCoefficient1.CopyFrom(sourceSettings._TramDispersionCoefficient1)
        _TramDispersionCoefficient2.CopyFrom(sourceSettings._TramDispersionCoefficient2)
        _TramTravelTimeCoefficient1.CopyFrom(sourceSettings._TramTravelTimeCoefficient1)
        _TramTravelTimeCoefficient2.CopyFrom(sourceSettings._TramTravelTimeCoefficient2)
        _UseBusNetworkDefaultAcceleration.CopyFrom(sourceSettings._UseBusNetworkDefaultAcceleration)
        _BusAcceleration.CopyFrom(sourceSettings._BusAcceleration)
        _UseTramNetworkDefaultAcceleration.CopyFrom(sourceSettings._UseTramNetworkDefaultAcceleration)
        _TramAcceleration.CopyFrom(sourceSettings._TramAcceleration)
        _InitialQueue.CopyFrom(sourceSettings._InitialQueue)
        _TypeOfVehicleInService.CopyFrom(sourceSettings._TypeOfVehicleInService)
        _VehicleInService.CopyFrom(sourceSettings._VehicleInService)
        _TypeOfRandomParameter.CopyFrom(sourceSettings._TypeOfRandomParameter)
        _RandomParameter.CopyFrom(sourceSettings._RandomParameter)
        _AutoCycleTime.CopyFrom(sourceSettings._AutoCycleTime)
        _CycleTimeControllerStream.CopyFrom(sourceSettings._CycleTimeControllerStream)
        _CycleTime.CopyFrom(sourceSettings._CycleTime)
        ' The groups are combined through their own AddChild. What happens to content already in
        ' this object's groups is decided by those node types, not here.
        _AnalysisSetDataGroup.AddChild(sourceSettings._AnalysisSetDataGroup)
        _DemandSetDataGroup.AddChild(sourceSettings._DemandSetDataGroup)


    End Sub

    '**************************************************************************************************************
    '************************************************************************************************************** 
    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements Core.IModelObject.WriteXml
        ' Despite its name, this method reads. For each setting, it finds the child element of
        ' parentNode that has the same name and loads it into the matching node. SelectSingleNode
        ' with a bare name matches only direct child elements and returns the first one when a
        ' name repeats.
        Dim normalDispersalTypeNode As XmlNode = parentNode.SelectSingleNode("NormalDispersalType")

        ' An absent element is not an error; the node keeps its current value, whether that came
        ' from defaults, a clone or an earlier load. For example, XML containing only <CycleTime>
        ' changes CycleTime and leaves the other 26 nodes as they were.
        If normalDispersalTypeNode IsNot Nothing Then

            _NormalDispersalType.LoadFromXml(normalDispersalTypeNode)

        End If

        Dim normalDispersalCoefficientNode As XmlNode = parentNode.SelectSingleNode("NormalDispersalCoefficient")

        If normalDispersalCoefficientNode IsNot Nothing Then

            _NormalDispersalCoefficient.LoadFromXml(normalDispersalCoefficientNode)

        End If

        Dim normalTravelTimeCoefficientNode As XmlNode = parentNode.SelectSingleNode("NormalTravelTimeCoefficient")

        If normalTravelTimeCoefficientNode IsNot Nothing Then

            _NormalTravelTimeCoefficient.LoadFromXml(normalTravelTimeCoefficientNode)

        End If

        Dim busDispersalTypeNode As XmlNode = parentNode.SelectSingleNode("BusDispersalType")

        If busDispersalTypeNode IsNot Nothing Then

            _BusDispersalType.LoadFromXml(busDispersalTypeNode)

        End If

        Dim busDispersionCoefficient1Node As XmlNode = parentNode.SelectSingleNode("BusDispersionCoefficient1")

        If busDispersionCoefficient1Node IsNot Nothing Then

            _BusDispersionCoefficient1.LoadFromXml(busDispersionCoefficient1Node)

        End If
        Dim busDispersionCoefficient2Node As XmlNode = parentNode.SelectSingleNode("BusDispersionCoefficient2")

        If busDispersionCoefficient2Node IsNot Nothing Then

            _BusDispersionCoefficient2.LoadFromXml(busDispersionCoefficient2Node)

        End If

        Dim busTravelTimeCoefficient1Node As XmlNode = parentNode.SelectSingleNode("BusTravelTimeCoefficient1")

        If busTravelTimeCoefficient1Node IsNot Nothing Then

            _BusTravelTimeCoefficient1.LoadFromXml(busTravelTimeCoefficient1Node)

        End If

        Dim busTravelTimeCoefficient2Node As XmlNode = parentNode.SelectSingleNode("BusTravelTimeCoefficient2")

        If busTravelTimeCoefficient2Node IsNot Nothing Then

            _BusTravelTimeCoefficient2.LoadFromXml(busTravelTimeCoefficient2Node)

        End If

        Dim tramDispersalTypeNode As XmlNode = parentNode.SelectSingleNode("TramDispersalType")

        If tramDispersalTypeNode IsNot Nothing Then

            _TramDispersalType.LoadFromXml(tramDispersalTypeNode)

        End If

        Dim tramDispersionCoefficient1Node As XmlNode = parentNode.SelectSingleNode("TramDispersionCoefficient1")

        If tramDispersionCoefficient1Node IsNot Nothing Then

            _TramDispersionCoefficient1.LoadFromXml(tramDispersionCoefficient1Node)

        End If

        Dim tramDispersionCoefficient2Node As XmlNode = parentNode.SelectSingleNode("TramDispersionCoefficient2")

        If tramDispersionCoefficient2Node IsNot Nothing Then

            _TramDispersionCoefficient2.LoadFromXml(tramDispersionCoefficient2Node)

        End If

        Dim tramTravelTimeCoefficient1Node As XmlNode = parentNode.SelectSingleNode("TramTravelTimeCoefficient1")

        If tramTravelTimeCoefficient1Node IsNot Nothing Then

            _TramTravelTimeCoefficient1.LoadFromXml(tramTravelTimeCoefficient1Node)

        End If

        Dim tramTravelTimeCoefficient2Node As XmlNode = parentNode.SelectSingleNode("TramTravelTimeCoefficient2")

        If tramTravelTimeCoefficient2Node IsNot Nothing Then

            _TramTravelTimeCoefficient2.LoadFromXml(tramTravelTimeCoefficient2Node)

        End If

        Dim useBusNetworkDefaultAccelerationNode As XmlNode = parentNode.SelectSingleNode("UseBusNetworkDefaultAcceleration")

        If useBusNetworkDefaultAccelerationNode IsNot Nothing Then

            ' Boolean items load through ReadXml rather than LoadFromXml. The loading method
            ' depends on the node's type, not on the setting. ReadXml is also used for
            ' AutoCycleTime, CycleTimeControllerStream and the two group nodes.
            _UseBusNetworkDefaultAcceleration.ReadXml(useBusNetworkDefaultAccelerationNode)

        End If

        Dim busAccelerationNode As XmlNode = parentNode.SelectSingleNode("BusAcceleration")

        If busAccelerationNode IsNot Nothing Then

            _BusAcceleration.LoadFromXml(busAccelerationNode)

        End If

        Dim useTramNetworkDefaultAccelerationNode As XmlNode = parentNode.SelectSingleNode("UseTramNetworkDefaultAcceleration")

        If useTramNetworkDefaultAccelerationNode IsNot Nothing Then

            _UseTramNetworkDefaultAcceleration.ReadXml(useTramNetworkDefaultAccelerationNode)

        End If

        Dim tramAccelerationNode As XmlNode = parentNode.SelectSingleNode("TramAcceleration")

        If tramAccelerationNode IsNot Nothing Then

            _TramAcceleration.LoadFromXml(tramAccelerationNode)

        End If

        Dim initialQueueNode As XmlNode = parentNode.SelectSingleNode("InitialQueue")

        If initialQueueNode IsNot Nothing Then

            _InitialQueue.LoadFromXml(initialQueueNode)

        End If

        Dim typeOfVehicleInServiceNode As XmlNode = parentNode.SelectSingleNode("TypeOfVehicleInService")

        If typeOfVehicleInServiceNode IsNot Nothing Then

            _TypeOfVehicleInService.LoadFromXml(typeOfVehicleInServiceNode)

        End If

        Dim vehicleInServiceNode As XmlNode = parentNode.SelectSingleNode("VehicleInService")

        If vehicleInServiceNode IsNot Nothing Then

            _VehicleInService.LoadFromXml(vehicleInServiceNode)

        End If

        Dim typeOfRandomParameterNode As XmlNode = parentNode.SelectSingleNode("TypeOfRandomParameter")

        If typeOfRandomParameterNode IsNot Nothing Then

            _TypeOfRandomParameter.LoadFromXml(typeOfRandomParameterNode)

        End If

        Dim randomParameterNode As XmlNode = parentNode.SelectSingleNode("RandomParameter")

        If randomParameterNode IsNot Nothing Then

            _RandomParameter.LoadFromXml(randomParameterNode)

        End If

        Dim autoCycleTimeNode As XmlNode = parentNode.SelectSingleNode("AutoCycleTime")

        If autoCycleTimeNode IsNot Nothing Then

            _AutoCycleTime.ReadXml(autoCycleTimeNode)

        End If

        Dim cycleTimeControllerStreamNode As XmlNode = parentNode.SelectSingleNode("CycleTimeControllerStream")

        If cycleTimeControllerStreamNode IsNot Nothing Then

            _CycleTimeControllerStream.ReadXml(cycleTimeControllerStreamNode)

        End If

        Dim cycleTimeNode As XmlNode = parentNode.SelectSingleNode("CycleTime")

        If cycleTimeNode IsNot Nothing Then

            _CycleTime.LoadFromXml(cycleTimeNode)

        End If

        Dim analysisSetDataGroupNode As XmlNode = parentNode.SelectSingleNode("AnalysisSetDataGroup")

        If analysisSetDataGroupNode IsNot Nothing Then

            ' The whole group element goes to the node, so any nested content inside
            ' <AnalysisSetDataGroup> is interpreted by that node, not by this class.
            _AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)

        End If

        Dim demandSetDataGroupNode As XmlNode = parentNode.SelectSingleNode("DemandSetDataGroup")

        If demandSetDataGroupNode IsNot Nothing Then

            _DemandSetDataGroup.ReadXml(demandSetDataGroupNode)

        End If

    End Sub
    '***************************************************************************************************************
    '***************************************************************************************************************
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' If PermittedTrafficChecker rejects this schema, nothing is written, not even an empty
        ' <Advanced/> element. Anything that reads this output must treat the whole block as
        ' optional. Otherwise all 27 settings are written, one element each, in field order.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            ' WriteLine puts the opening tag on its own line. The child elements that follow use
            ' Write, so all 27 of them and the closing tag end up on a single line.
            writer.WriteLine("<Advanced>")

            ' Reused for every setting. Each step assigns it before testing it, so no value
            ' carries over from one element to the next.
            Dim value As String

            ' Each node returns only its inner text, and this method adds the tags. The method
            ' called depends on the node type: SaveToXml for IntNodes, DispersionTypeNodes and the
            ' three setting nodes; WriteXml for BoolDataItems; ToXmlValue for DoubleFields and the
            ' ScalarNode; GetXmlText for the MetaString and both groups.
            value = _NormalDispersalType.SaveToXml()

            ' An empty result gives a self-closing tag instead of leaving the element out. Each of
            ' the 27 element names therefore appears exactly once in the output, whether or not
            ' the node has a value.
            If value = "" Then

                writer.Write("<NormalDispersalType/>")

            Else

                ' The node's text is placed between the tags exactly as returned, so whatever a
                ' node returns must already be valid element content.
                writer.Write("<NormalDispersalType>" & value & "</NormalDispersalType>")

            End If

            value = _NormalDispersalCoefficient.SaveToXml()

            If value = "" Then

                writer.Write("<NormalDispersalCoefficient/>")

            Else

                writer.Write("<NormalDispersalCoefficient>" & value & "</NormalDispersalCoefficient>")

            End If

            value = _NormalTravelTimeCoefficient.SaveToXml()

            If value = "" Then

                writer.Write("<NormalTravelTimeCoefficient/>")

            Else

                writer.Write("<NormalTravelTimeCoefficient>" & value & "</NormalTravelTimeCoefficient>")

            End If

            value = _BusDispersalType.SaveToXml()

            If value = "" Then

                writer.Write("<BusDispersalType/>")

            Else

                writer.Write("<BusDispersalType>" & value & "</BusDispersalType>")

            End If

            value = _BusDispersionCoefficient1.SaveToXml()

            If value = "" Then

                writer.Write("<BusDispersionCoefficient1/>")

            Else

                writer.Write("<BusDispersionCoefficient1>" & value & "</BusDispersionCoefficient1>")

            End If

            value = _BusDispersionCoefficient2.SaveToXml()

            If value = "" Then

                writer.Write("<BusDispersionCoefficient2/>")

            Else

                writer.Write("<BusDispersionCoefficient2>" & value & "</BusDispersionCoefficient2>")

            End If

            value = _BusTravelTimeCoefficient1.SaveToXml()

            If value = "" Then

                writer.Write("<BusTravelTimeCoefficient1/>")

            Else

                writer.Write("<BusTravelTimeCoefficient1>" & value & "</BusTravelTimeCoefficient1>")

            End If

            value = _BusTravelTimeCoefficient2.SaveToXml()

            If value = "" Then

                writer.Write("<BusTravelTimeCoefficient2/>")

            Else

                writer.Write("<BusTravelTimeCoefficient2>" & value & "</BusTravelTimeCoefficient2>")

            End If

            value = _TramDispersalType.SaveToXml()

            If value = "" Then

                writer.Write("<TramDispersalType/>")

            Else

                writer.Write("<TramDispersalType>" & value & "</TramDispersalType>")

            End If

            value = _TramDispersionCoefficient1.SaveToXml()

            If value = "" Then

                writer.Write("<TramDispersionCoefficient1/>")

            Else

                writer.Write("<TramDispersionCoefficient1>" & value & "</TramDispersionCoefficient1>")

            End If

            value = _TramDispersionCoefficient2.SaveToXml()

            If value = "" Then

                writer.Write("<TramDispersionCoefficient2/>")

            Else

                writer.Write("<TramDispersionCoefficient2>" & value & "</TramDispersionCoefficient2>")

            End If

            value = _TramTravelTimeCoefficient1.SaveToXml()

            If value = "" Then

                writer.Write("<TramTravelTimeCoefficient1/>")

            Else

                writer.Write("<TramTravelTimeCoefficient1>" & value & "</TramTravelTimeCoefficient1>")

            End If

            value = _TramTravelTimeCoefficient2.SaveToXml()

            If value = "" Then

                writer.Write("<TramTravelTimeCoefficient2/>")

            Else

                writer.Write("<TramTravelTimeCoefficient2>" & value & "</TramTravelTimeCoefficient2>")

            End If

            ' Here WriteXml is BoolDataItem's method, and it returns a string used as element
            ' text. This class's own WriteXml, by contrast, loads values from a node.
            value = _UseBusNetworkDefaultAcceleration.WriteXml()

            If value = "" Then

                writer.Write("<UseBusNetworkDefaultAcceleration/>")

            Else

                writer.Write("<UseBusNetworkDefaultAcceleration>" & value & "</UseBusNetworkDefaultAcceleration>")

            End If

            ' DoubleField supplies its text through ToXmlValue. The same empty-or-wrapped rule
            ' applies as for every other element.
            value = _BusAcceleration.ToXmlValue()

            If value = "" Then

                writer.Write("<BusAcceleration/>")

            Else

                writer.Write("<BusAcceleration>" & value & "</BusAcceleration>")

            End If

            value = _UseTramNetworkDefaultAcceleration.WriteXml()

            If value = "" Then

                writer.Write("<UseTramNetworkDefaultAcceleration/>")

            Else

                writer.Write("<UseTramNetworkDefaultAcceleration>" & value & "</UseTramNetworkDefaultAcceleration>")

            End If

            value = _TramAcceleration.ToXmlValue()

            If value = "" Then

                writer.Write("<TramAcceleration/>")

            Else

                writer.Write("<TramAcceleration>" & value & "</TramAcceleration>")

            End If
            value = _InitialQueue.ToXmlValue()

            If value = "" Then

                writer.Write("<InitialQueue/>")

            Else

                writer.Write("<InitialQueue>" & value & "</InitialQueue>")

            End If

            value = _TypeOfVehicleInService.SaveToXml()

            If value = "" Then

                writer.Write("<TypeOfVehicleInService/>")

            Else

                writer.Write("<TypeOfVehicleInService>" & value & "</TypeOfVehicleInService>")

            End If

            value = _VehicleInService.SaveToXml()

            If value = "" Then

                writer.Write("<VehicleInService/>")

            Else

                writer.Write("<VehicleInService>" & value & "</VehicleInService>")

            End If
            value = _TypeOfRandomParameter.SaveToXml()

            If value = "" Then

                writer.Write("<TypeOfRandomParameter/>")

            Else

                writer.Write("<TypeOfRandomParameter>" & value & "</TypeOfRandomParameter>")

            End If
            value = _RandomParameter.ToXmlValue()

            If value = "" Then

                writer.Write("<RandomParameter/>")

            Else

                writer.Write("<RandomParameter>" & value & "</RandomParameter>")

            End If
            value = _AutoCycleTime.WriteXml()

            If value = "" Then

                writer.Write("<AutoCycleTime/>")

            Else

                writer.Write("<AutoCycleTime>" & value & "</AutoCycleTime>")

            End If
            ' MetaString supplies its text through GetXmlText, as do the two group nodes below.
            ' This method wraps that text without inspecting it.
            value = _CycleTimeControllerStream.GetXmlText()

            If value = "" Then

                writer.Write("<CycleTimeControllerStream/>")

            Else

                writer.Write("<CycleTimeControllerStream>" & value & "</CycleTimeControllerStream>")

            End If

            value = _CycleTime.SaveToXml()

            ' For example, if SaveToXml returns "90", the output is <CycleTime>90</CycleTime>; if
            ' it returns an empty string, the output is <CycleTime/>.
            If value = "" Then

                writer.Write("<CycleTime/>")

            Else

                writer.Write("<CycleTime>" & value & "</CycleTime>")

            End If
            ' The groups are written last, in the same order WriteXml reads them. WriteXml looks
            ' elements up by name, so it would accept them in any order.
            value = _AnalysisSetDataGroup.GetXmlText()

            If value = "" Then

                writer.Write("<AnalysisSetDataGroup/>")

            Else

                writer.Write("<AnalysisSetDataGroup>" & value & "</AnalysisSetDataGroup>")

            End If
            value = _DemandSetDataGroup.GetXmlText()

            If value = "" Then

                writer.Write("<DemandSetDataGroup/>")

            Else

                writer.Write("<DemandSetDataGroup>" & value & "</DemandSetDataGroup>")

            End If

            ' The closing tag is written only inside the permission check, so the opening and
            ' closing tags are always written as a pair or not at all.
            writer.WriteLine("</Advanced>")
        End If
    End Sub
#End Region

#Region " Events "
    '*************************************************************************************************************
    '*************************************************************************************************************
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler _
    Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' One handler for all 27 children, wired up by the Handles clause through the WithEvents
    ''' fields. It re-raises with the child as sender, so a listener on this object learns which
    ''' node changed. Events raised inside the constructors also pass through here, but no outside
    ''' listener can have subscribed by then.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) _
    Handles _NormalDispersalType.DataChangedEvent, _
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

        ' The event is forwarded with no filtering or change, one event out for each child event
        ' in. A single AddChild or WriteXml call can therefore produce several events here, one
        ' for each node that raises one.
        RaiseEvent DataChangedEvent(sender, e)

    End Sub


#End Region

End Class
End Namespace
