' Holds a diagram's link-drawing settings as a flat set of typed value items: doubles, colours,
' flags and two display options, owned by a DiagramSettings parent. Each constructor builds every
' item, either by name under the parent's "Links" schema or by reusing another instance's item
' schemas, and then hooks them so their change events surface through DataChangedEvent. Leaves and
' LeafNames are parallel arrays, and copying, loading from XML, writing text and disposal all walk
' them by index. Merge builds a schema-only clone and fills it with values through AddChild.
Namespace TransytResults
''' <summary>
''' How links, their connectors, stoplines, queues and cell boxes are drawn on the diagram.
''' </summary>
Public Class LinkSettings
    Implements IDisposable, Core.IModelObject

    ''' <summary>
    ''' Raised only by OnChildDataChanged, when one of the value items reports a change; nothing
    ''' else in this class raises it.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Dispose sets this to Nothing, so after disposal Parent and HierarchyParent both return
    ''' Nothing.
    ''' </summary>
    Private _Parent As DiagramSettings
    Public ReadOnly Property Parent As DiagramSettings
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Privately implements the interface's Parent with the same object that Parent returns.
    ''' Callers holding a LinkSettings get the typed DiagramSettings, while hierarchy code gets
    ''' Core.IModelObject.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Assigned only in the constructors: the named constructor looks it up from the parent's
    ''' schema, and the cloning constructor takes it from the instance being cloned.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    ''' <summary>
    ''' Backed by _IsDisposed, which Dispose(Boolean) sets to True on every call, whether or not the
    ''' items were released.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkWidth As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkIDSize As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkArrowSize As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConnectorArrowSize As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConnectorTailSize As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConnectorWidth As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StoplineTextSize As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StoplineThickness As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkQueueWidth As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkCTMOccupancyScaler As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkCTMFlowScaler As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CTMBladeWidth As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property QuantityScalingHeight3D As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property QuantityScalingBaseSize3D As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkTextNameSize As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkColourID As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkColourStdLinkArrows As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkColourPedLinkArrows As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConnectorColour As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConnectorStubColour As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConnectorColourFlowCone As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property QuantityBarColour3D As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkIDShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkTextNameShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkArrowsShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkUserArrowsShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkStoplineTextShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Connector As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConnectorFlowCone As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConnectorSignals As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConnectorBendHandles As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkBendHandles As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkSegmentSignals As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkStoplineSignals As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkStoplines As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PhaseSignals As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkLengths As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkMMQ2D As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkMMQ3D As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkUniformQ2D As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkUniformQ3D As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkCTMFlowArrows As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkCTMSources As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkTransparentQueues As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkCTMCellBoxes2D As LinkDisplayOption
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LinkCTMCellBoxes3D As LinkDisplayOption

    Public Sub New(ByVal parentIn As DiagramSettings)
        ' Passes SetDefaults True, so an instance built from a parent alone starts with every item
        ' initialised.
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Links" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As DiagramSettings, ByVal SetDefaults As Boolean)
        ' _Parent and _Schema are set before any item is built, so both are already in place when
        ' each item receives Me as its owner.
        _Parent = parentIn
        ' The items below are created from this Links schema node together with their element
        ' names.
        _Schema = parentIn.Schema.Children("Links")
        ' Each name given here is also the LeafNames entry at this item's position in Leaves, so
        ' the element written for an item is the one read back into it.
        _LinkWidth = New DataTypes.DoubleField(Me, "Link_Width")
        _LinkIDSize = New DataTypes.DoubleField(Me, "Link_IDSize")
        _LinkArrowSize = New DataTypes.DoubleField(Me, "Link_ArrowSize")
        _ConnectorArrowSize = New DataTypes.DoubleField(Me, "Connector_ArrowSize")
        _ConnectorTailSize = New DataTypes.DoubleField(Me, "Connector_TailSize")
        _ConnectorWidth = New DataTypes.DoubleField(Me, "Connector_Width")
        _StoplineTextSize = New DataTypes.DoubleField(Me, "Stopline_TextSize")
        _StoplineThickness = New DataTypes.DoubleField(Me, "Stopline_Thickness")
        _LinkQueueWidth = New DataTypes.DoubleField(Me, "Link_QueueWidth")
        _LinkCTMOccupancyScaler = New DataTypes.DoubleField(Me, "Link_CTMOccupancyScaler")
        _LinkCTMFlowScaler = New DataTypes.DoubleField(Me, "Link_CTMFlowScaler")
        _CTMBladeWidth = New DataTypes.DoubleField(Me, "CTM_BladeWidth")
        _QuantityScalingHeight3D = New DataTypes.DoubleField(Me, "Quantity_ScalingHeight3D")
        _QuantityScalingBaseSize3D = New DataTypes.DoubleField(Me, "Quantity_ScalingBaseSize3D")
        _LinkTextNameSize = New DataTypes.DoubleField(Me, "Link_TextNameSize")
        _LinkColourID = New DataTypes.ColourDataItem(Me, "Link_Colour_ID")
        _LinkColourStdLinkArrows = New DataTypes.ColourDataItem(Me, "Link_Colour_StdLinkArrows")
        _LinkColourPedLinkArrows = New DataTypes.ColourDataItem(Me, "Link_Colour_PedLinkArrows")
        _ConnectorColour = New DataTypes.ColourDataItem(Me, "Connector_Colour")
        _ConnectorStubColour = New DataTypes.ColourDataItem(Me, "Connector_Stub_Colour")
        _ConnectorColourFlowCone = New DataTypes.ColourDataItem(Me, "Connector_Colour_FlowCone")
        _QuantityBarColour3D = New DataTypes.ColourDataItem(Me, "Quantity_Bar_Colour_3D")
        _LinkIDShow = New DataTypes.BoolDataItem(Me, "Link_IDShow")
        _LinkTextNameShow = New DataTypes.BoolDataItem(Me, "Link_TextNameShow")
        _LinkArrowsShow = New DataTypes.BoolDataItem(Me, "Link_ArrowsShow")
        _LinkUserArrowsShow = New DataTypes.BoolDataItem(Me, "Link_UserArrowsShow")
        _LinkStoplineTextShow = New DataTypes.BoolDataItem(Me, "Link_StoplineTextShow")
        _Connector = New DataTypes.BoolDataItem(Me, "Connector")
        _ConnectorFlowCone = New DataTypes.BoolDataItem(Me, "Connector_FlowCone")
        _ConnectorSignals = New DataTypes.BoolDataItem(Me, "Connector_Signals")
        _ConnectorBendHandles = New DataTypes.BoolDataItem(Me, "Connector_BendHandles")
        _LinkBendHandles = New DataTypes.BoolDataItem(Me, "Link_BendHandles")
        _LinkSegmentSignals = New DataTypes.BoolDataItem(Me, "Link_SegmentSignals")
        _LinkStoplineSignals = New DataTypes.BoolDataItem(Me, "Link_StoplineSignals")
        _LinkStoplines = New DataTypes.BoolDataItem(Me, "Link_Stoplines")
        _PhaseSignals = New DataTypes.BoolDataItem(Me, "PhaseSignals")
        _LinkLengths = New DataTypes.BoolDataItem(Me, "Link_Lengths")
        _LinkMMQ2D = New DataTypes.BoolDataItem(Me, "Link_MMQ2D")
        _LinkMMQ3D = New DataTypes.BoolDataItem(Me, "Link_MMQ3D")
        _LinkUniformQ2D = New DataTypes.BoolDataItem(Me, "Link_UniformQ2D")
        _LinkUniformQ3D = New DataTypes.BoolDataItem(Me, "Link_UniformQ3D")
        _LinkCTMFlowArrows = New DataTypes.BoolDataItem(Me, "Link_CTMFlowArrows")
        _LinkCTMSources = New DataTypes.BoolDataItem(Me, "Link_CTMSources")
        _LinkTransparentQueues = New DataTypes.BoolDataItem(Me, "Link_TransparentQueues")
        _LinkCTMCellBoxes2D = New LinkDisplayOption(Me, "Link_CTMCellBoxes2D")
        _LinkCTMCellBoxes3D = New LinkDisplayOption(Me, "Link_CTMCellBoxes3D")
        ' Every item gets its initial value here, before HookChildren runs.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkWidth)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkIDSize)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkArrowSize)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorArrowSize)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorTailSize)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorWidth)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StoplineTextSize)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StoplineThickness)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkQueueWidth)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkCTMOccupancyScaler)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkCTMFlowScaler)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CTMBladeWidth)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_QuantityScalingHeight3D)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_QuantityScalingBaseSize3D)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkTextNameSize)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkColourID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkColourStdLinkArrows)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkColourPedLinkArrows)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorColour)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorStubColour)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorColourFlowCone)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_QuantityBarColour3D)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkIDShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkTextNameShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkArrowsShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkUserArrowsShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkStoplineTextShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Connector)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorFlowCone)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorSignals)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorBendHandles)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkBendHandles)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkSegmentSignals)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkStoplineSignals)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkStoplines)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PhaseSignals)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkLengths)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkMMQ2D)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkMMQ3D)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkUniformQ2D)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkUniformQ3D)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkCTMFlowArrows)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkCTMSources)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkTransparentQueues)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkCTMCellBoxes2D)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkCTMCellBoxes3D)
        End If
        ' Handlers are attached only after initialisation, so a change event an item raises while
        ' it receives its initial value does not reach this object's listeners.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As DiagramSettings, ByVal itemToClone As LinkSettings)
        ' Unlike the named constructor, this one never reads parentIn's schema; parentIn is only
        ' stored as the parent.
        _Parent = parentIn
        _Schema = itemToClone.Schema
        ' Each item reuses the schema object of the matching item in itemToClone instead of
        ' looking its name up again, so itemToClone must already have all of its items built.
        _LinkWidth = New DataTypes.DoubleField(Me, itemToClone._LinkWidth.Schema)
        _LinkIDSize = New DataTypes.DoubleField(Me, itemToClone._LinkIDSize.Schema)
        _LinkArrowSize = New DataTypes.DoubleField(Me, itemToClone._LinkArrowSize.Schema)
        _ConnectorArrowSize = New DataTypes.DoubleField(Me, itemToClone._ConnectorArrowSize.Schema)
        _ConnectorTailSize = New DataTypes.DoubleField(Me, itemToClone._ConnectorTailSize.Schema)
        _ConnectorWidth = New DataTypes.DoubleField(Me, itemToClone._ConnectorWidth.Schema)
        _StoplineTextSize = New DataTypes.DoubleField(Me, itemToClone._StoplineTextSize.Schema)
        _StoplineThickness = New DataTypes.DoubleField(Me, itemToClone._StoplineThickness.Schema)
        _LinkQueueWidth = New DataTypes.DoubleField(Me, itemToClone._LinkQueueWidth.Schema)
        _LinkCTMOccupancyScaler = New DataTypes.DoubleField(Me, itemToClone._LinkCTMOccupancyScaler.Schema)
        _LinkCTMFlowScaler = New DataTypes.DoubleField(Me, itemToClone._LinkCTMFlowScaler.Schema)
        _CTMBladeWidth = New DataTypes.DoubleField(Me, itemToClone._CTMBladeWidth.Schema)
        _QuantityScalingHeight3D = New DataTypes.DoubleField(Me, itemToClone._QuantityScalingHeight3D.Schema)
        _QuantityScalingBaseSize3D = New DataTypes.DoubleField(Me, itemToClone._QuantityScalingBaseSize3D.Schema)
        _LinkTextNameSize = New DataTypes.DoubleField(Me, itemToClone._LinkTextNameSize.Schema)
        _LinkColourID = New DataTypes.ColourDataItem(Me, itemToClone._LinkColourID.Schema)
        _LinkColourStdLinkArrows = New DataTypes.ColourDataItem(Me, itemToClone._LinkColourStdLinkArrows.Schema)
        _LinkColourPedLinkArrows = New DataTypes.ColourDataItem(Me, itemToClone._LinkColourPedLinkArrows.Schema)
        _ConnectorColour = New DataTypes.ColourDataItem(Me, itemToClone._ConnectorColour.Schema)
        _ConnectorStubColour = New DataTypes.ColourDataItem(Me, itemToClone._ConnectorStubColour.Schema)
        _ConnectorColourFlowCone = New DataTypes.ColourDataItem(Me, itemToClone._ConnectorColourFlowCone.Schema)
        _QuantityBarColour3D = New DataTypes.ColourDataItem(Me, itemToClone._QuantityBarColour3D.Schema)
        _LinkIDShow = New DataTypes.BoolDataItem(Me, itemToClone._LinkIDShow.Schema)
        _LinkTextNameShow = New DataTypes.BoolDataItem(Me, itemToClone._LinkTextNameShow.Schema)
        _LinkArrowsShow = New DataTypes.BoolDataItem(Me, itemToClone._LinkArrowsShow.Schema)
        _LinkUserArrowsShow = New DataTypes.BoolDataItem(Me, itemToClone._LinkUserArrowsShow.Schema)
        _LinkStoplineTextShow = New DataTypes.BoolDataItem(Me, itemToClone._LinkStoplineTextShow.Schema)
        _Connector = New DataTypes.BoolDataItem(Me, itemToClone._Connector.Schema)
        _ConnectorFlowCone = New DataTypes.BoolDataItem(Me, itemToClone._ConnectorFlowCone.Schema)
        _ConnectorSignals = New DataTypes.BoolDataItem(Me, itemToClone._ConnectorSignals.Schema)
        _ConnectorBendHandles = New DataTypes.BoolDataItem(Me, itemToClone._ConnectorBendHandles.Schema)
        _LinkBendHandles = New DataTypes.BoolDataItem(Me, itemToClone._LinkBendHandles.Schema)
        _LinkSegmentSignals = New DataTypes.BoolDataItem(Me, itemToClone._LinkSegmentSignals.Schema)
        _LinkStoplineSignals = New DataTypes.BoolDataItem(Me, itemToClone._LinkStoplineSignals.Schema)
        _LinkStoplines = New DataTypes.BoolDataItem(Me, itemToClone._LinkStoplines.Schema)
        _PhaseSignals = New DataTypes.BoolDataItem(Me, itemToClone._PhaseSignals.Schema)
        _LinkLengths = New DataTypes.BoolDataItem(Me, itemToClone._LinkLengths.Schema)
        _LinkMMQ2D = New DataTypes.BoolDataItem(Me, itemToClone._LinkMMQ2D.Schema)
        _LinkMMQ3D = New DataTypes.BoolDataItem(Me, itemToClone._LinkMMQ3D.Schema)
        _LinkUniformQ2D = New DataTypes.BoolDataItem(Me, itemToClone._LinkUniformQ2D.Schema)
        _LinkUniformQ3D = New DataTypes.BoolDataItem(Me, itemToClone._LinkUniformQ3D.Schema)
        _LinkCTMFlowArrows = New DataTypes.BoolDataItem(Me, itemToClone._LinkCTMFlowArrows.Schema)
        _LinkCTMSources = New DataTypes.BoolDataItem(Me, itemToClone._LinkCTMSources.Schema)
        _LinkTransparentQueues = New DataTypes.BoolDataItem(Me, itemToClone._LinkTransparentQueues.Schema)
        _LinkCTMCellBoxes2D = New LinkDisplayOption(Me, itemToClone._LinkCTMCellBoxes2D.Schema)
        _LinkCTMCellBoxes3D = New LinkDisplayOption(Me, itemToClone._LinkCTMCellBoxes3D.Schema)
        ' No values are set here; each item has only its schema until AddChild supplies values.
        ' Because handlers are already attached, any change an item reports while AddChild fills
        ' it is forwarded through this object.
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Builds a new array on every call from the current backing fields. Dispose, AddChild,
        ' WriteXml and WriteText pair this array by index with LeafNames or with another
        ' instance's Leaves. An entry added here without a matching name at the same index shifts
        ' every later pairing.
        Return New Core.IXmlTextSerializable() {_LinkWidth, _LinkIDSize, _LinkArrowSize, _ConnectorArrowSize, _ConnectorTailSize, _ConnectorWidth, _StoplineTextSize, _StoplineThickness, _LinkQueueWidth, _LinkCTMOccupancyScaler, _LinkCTMFlowScaler, _CTMBladeWidth, _QuantityScalingHeight3D, _QuantityScalingBaseSize3D, _LinkTextNameSize, _LinkColourID, _LinkColourStdLinkArrows, _LinkColourPedLinkArrows, _ConnectorColour, _ConnectorStubColour, _ConnectorColourFlowCone, _QuantityBarColour3D, _LinkIDShow, _LinkTextNameShow, _LinkArrowsShow, _LinkUserArrowsShow, _LinkStoplineTextShow, _Connector, _ConnectorFlowCone, _ConnectorSignals, _ConnectorBendHandles, _LinkBendHandles, _LinkSegmentSignals, _LinkStoplineSignals, _LinkStoplines, _PhaseSignals, _LinkLengths, _LinkMMQ2D, _LinkMMQ3D, _LinkUniformQ2D, _LinkUniformQ3D, _LinkCTMFlowArrows, _LinkCTMSources, _LinkTransparentQueues, _LinkCTMCellBoxes2D, _LinkCTMCellBoxes3D}
    End Function
    ''' <summary>
    ''' Element names read by WriteXml and written by WriteText; entry i names item i of Leaves. For
    ''' example, index 0 pairs Link_Width with _LinkWidth, and the last entry pairs
    ''' Link_CTMCellBoxes3D with _LinkCTMCellBoxes3D. WriteXml indexes this array up to the length
    ''' of Leaves, so it must be at least that long.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"Link_Width", "Link_IDSize", "Link_ArrowSize", "Connector_ArrowSize", "Connector_TailSize", "Connector_Width", "Stopline_TextSize", "Stopline_Thickness", "Link_QueueWidth", "Link_CTMOccupancyScaler", "Link_CTMFlowScaler", "CTM_BladeWidth", "Quantity_ScalingHeight3D", "Quantity_ScalingBaseSize3D", "Link_TextNameSize", "Link_Colour_ID", "Link_Colour_StdLinkArrows", "Link_Colour_PedLinkArrows", "Connector_Colour", "Connector_Stub_Colour", "Connector_Colour_FlowCone", "Quantity_Bar_Colour_3D", "Link_IDShow", "Link_TextNameShow", "Link_ArrowsShow", "Link_UserArrowsShow", "Link_StoplineTextShow", "Connector", "Connector_FlowCone", "Connector_Signals", "Connector_BendHandles", "Link_BendHandles", "Link_SegmentSignals", "Link_StoplineSignals", "Link_Stoplines", "PhaseSignals", "Link_Lengths", "Link_MMQ2D", "Link_MMQ3D", "Link_UniformQ2D", "Link_UniformQ3D", "Link_CTMFlowArrows", "Link_CTMSources", "Link_TransparentQueues", "Link_CTMCellBoxes2D", "Link_CTMCellBoxes3D"}
    ''' <summary>
    ''' Called once by each constructor. A second call would add another handler to every item, and
    ''' each change would then be forwarded twice.
    ''' </summary>
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    ''' <summary>
    ''' With disposing False only the flag is set: handlers stay attached, the items are not
    ''' disposed, and the parent reference is kept.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            ' Each item is unhooked before it is disposed, so anything it raises while being
            ' disposed is not forwarded.
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' Every item in Leaves must implement IDisposable. Otherwise the cast throws
                ' InvalidCastException partway through, and the items after that one stay hooked
                ' and undisposed.
                DirectCast(child, IDisposable).Dispose()
            Next
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Dispose(True) has already released the items, so the runtime is told to skip
        ' finalization for this object.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new LinkSettings under parentNode that carries this instance's values and leaves
    ''' this instance unchanged. parentNode must be a DiagramSettings, or the DirectCast throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' The cloning constructor gives the copy the same item schemas but no values yet.
        Dim cloneObject As New LinkSettings(DirectCast(parentNode, DiagramSettings), Me)
        ' Values then flow from this instance into the clone, item by item.
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a LinkSettings, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Any other IHierarchyNode type makes this DirectCast throw InvalidCastException before
        ' anything is copied.
        Dim dataToClone As LinkSettings = DirectCast(dataNode, LinkSettings)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Both arrays come from Leaves, so they have the same length and the same item type at
        ' each index. Item i of dataToClone goes into item i here; for example, its Link_Width
        ' item is copied into _LinkWidth.
        For index As Integer = 0 To myLeaves.Length - 1
            ' How a value is copied is decided by the item's own AddChild; this loop only pairs
            ' the items.
            myLeaves(index).AddChild(theirLeaves(index))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' A bare name finds the first child element of sourceNode with that name, for example
            ' Link_Width at index 0. A repeated element after the first is ignored.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            ' An element that is absent is skipped, so partial XML loads without touching the
            ' items it does not mention.
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Links element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' PermittedTrafficChecker decides for this object and its schema. When it refuses, nothing
        ' is written at all, not even an empty Links element.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        ' The opening and closing tags end with a line break, but items are written with Write, so
        ' all item elements share the single line between those tags.
        writer.WriteLine("<Links>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' The text is inserted as returned, so any escaping of markup characters must already
            ' be done by GetXmlText.
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' An empty result of any item type gives a self-closing element. On reading, WriteXml
            ' still finds that element and passes it to the item's ReadXml.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                ' For example, a dataString of 2.5 at index 0 gives <Link_Width>2.5</Link_Width>.
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Links>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        ' RaiseEvent runs every listener before returning, so this object's listeners finish
        ' before the item's own raise completes.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
