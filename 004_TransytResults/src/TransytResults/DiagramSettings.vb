' Holds the display settings of a diagram layout as one node in a model hierarchy under a
' NetconRoot. It has seven child collections (links, locations, nodes, arms, overlay boxes, texts
' and text styles) and fourteen single-value items such as colours and on/off flags. Every child
' is a WithEvents field, so any data change a child raises is forwarded upward through one handler
' as this object's own DataChangedEvent. Copying takes two steps: Merge builds a fresh object with
' the clone constructor, then AddChild pulls the values across. The element names given to the
' leaf items at construction are the same names WriteXml looks up and WriteText emits, so the
' three lists must change together.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports BendContracts
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Several settings are also exposed through IViewerSettings: the colours, grid, key, tooltips, 3D
''' models, background style and scaling, and overlay boxes. The remaining settings are reachable
''' only through this class's own properties.
''' </summary>
Public Class DiagramSettings
    Implements IDisposable, IModelObject, IViewerSettings

    ''' <summary>
    ''' Raised only from DataChangedPropogate, carrying the sender and arguments of the child that
    ''' changed rather than this object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set once in a constructor, either as the "Settings" child of the parent's schema or taken
    ''' from the item being cloned. WriteText checks it before writing anything.
    ''' </summary>
    Private ReadOnly _schema As SchemaElement

    Public ReadOnly Property Parent As NetconRoot
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Returns the same NetconRoot as Parent, typed as IModelObject for the hierarchy interface.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Cleared to Nothing by Dispose, after which both Parent properties return Nothing.
    ''' </summary>
    Private _parent As NetconRoot

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property
#Region "Child Items"

    ''' <summary>
    ''' Each child collection is built with this object as owner. It is constructed, merged, written
    ''' and disposed in the same fixed order as the other six collections.
    ''' </summary>
    Private WithEvents _Links As LinkSettings
    ''' <summary>
    ''' The list of links in the layout
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Links As LinkSettings
        Get
            Return _Links
        End Get
    End Property
    Private WithEvents _Locations As LocationSettings
    ''' <summary>
    ''' The list of location points to display on the layout
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Locations As LocationSettings
        Get
            Return _Locations
        End Get
    End Property
    Private WithEvents _Nodes As NodeItem
    ''' <summary>
    ''' The list of nodes
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Nodes As NodeItem
        Get
            Return _Nodes
        End Get
    End Property
    Private WithEvents _Arms As ArmCollection
    ''' <summary>
    ''' The list of arms
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Arms As ArmCollection
        Get
            Return _Arms
        End Get
    End Property
    Private WithEvents _OverlayBoxes As OverlayBoxSet
    ''' <summary>
    ''' The list of overlay boxes
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property OverlayBoxes As OverlayBoxSet
        Get
            Return _OverlayBoxes
        End Get
    End Property
    ''' <summary>
    ''' Returns the same overlay box set under the interface type, so code that only knows
    ''' IViewerSettings can reach it.
    ''' </summary>
    Private ReadOnly Property IViewerSettings_OverlayBoxes As IOverlayBoxes Implements IViewerSettings.OverlayBoxes
        Get
            Return _OverlayBoxes
        End Get
    End Property
    Private WithEvents _Texts As TextSet
    ''' <summary>
    ''' The list of text boxes
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Texts As TextSet
        Get
            Return _Texts
        End Get
    End Property
    Private WithEvents _TextStyles As TextStyles
    ''' <summary>
    ''' The list of named text styles
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property TextStyles As TextStyles
        Get
            Return _TextStyles
        End Get
    End Property
#End Region
#Region "Properties"

    ''' <summary>
    ''' Each leaf item is created from an element name or a cloned schema and holds one value. It is
    ''' filled by ReadXml, LoadFromXml or CopyFrom, and its value is emitted through WriteXml or
    ''' SaveToXml.
    ''' </summary>
    Private WithEvents _BackgroundColour As ColourDataItem
    ''' <summary>
    ''' Colour for background
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property BackgroundColour As ColourDataItem Implements IViewerSettings.BackgroundColour
        Get
            Return _BackgroundColour
        End Get
    End Property
    Private WithEvents _ForegroundColour As ColourDataItem
    ''' <summary>
    ''' Colour for foreground
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property ForegroundColour As ColourDataItem Implements IViewerSettings.ForegroundColour
        Get
            Return _ForegroundColour
        End Get
    End Property
    Private WithEvents _OverrideStoplineColour As BoolDataItem
    ''' <summary>
    ''' Override stopline colour
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property OverrideStoplineColour As BoolDataItem
        Get
            Return _OverrideStoplineColour
        End Get
    End Property
    Private WithEvents _StoplineColour As ColourDataItem
    ''' <summary>
    ''' Stopline colour
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property StoplineColour As ColourDataItem
        Get
            Return _StoplineColour
        End Get
    End Property
    Private WithEvents _Grid As BoolDataItem
    ''' <summary>
    ''' Grid
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Grid As BoolDataItem Implements IViewerSettings.Grid
        Get
            Return _Grid
        End Get
    End Property
    Private WithEvents _Key As BoolDataItem
    ''' <summary>
    ''' Key
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Key As BoolDataItem Implements IViewerSettings.Key
        Get
            Return _Key
        End Get
    End Property
    Private WithEvents _Tooltips As BoolDataItem
    ''' <summary>
    ''' Tooltips
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Tooltips As BoolDataItem Implements IViewerSettings.Tooltips
        Get
            Return _Tooltips
        End Get
    End Property
    Private WithEvents _Camera3DMode As BoolDataItem
    ''' <summary>
    ''' Camera 3D Mode
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Camera3DMode As BoolDataItem
        Get
            Return _Camera3DMode
        End Get
    End Property
    Private WithEvents _InterpolateValues As BoolDataItem
    ''' <summary>
    ''' Interpolate Values
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property InterpolateValues As BoolDataItem
        Get
            Return _InterpolateValues
        End Get
    End Property
    Private WithEvents _Show3DModels As BoolDataItem
    ''' <summary>
    ''' Show 3D Models
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Show3DModels As BoolDataItem Implements IViewerSettings.Show3DModels
        Get
            Return _Show3DModels
        End Get
    End Property
    Private WithEvents _BackgroundStyle As BackgroundStyle
    ''' <summary>
    ''' Background Style
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property BackgroundStyle As BackgroundStyle Implements IViewerSettings.BackgroundStyle
        Get
            Return _BackgroundStyle
        End Get
    End Property
    Private WithEvents _SelectionHighlightAlpha As IntNode
    ''' <summary>
    ''' Selection Highlight Alpha
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property SelectionHighlightAlpha As IntNode
        Get
            Return _SelectionHighlightAlpha
        End Get
    End Property
    Private WithEvents _AlwaysStraightConnectorView As BoolDataItem
    ''' <summary>
    ''' Always Straight Connector View
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property AlwaysStraightConnectorView As BoolDataItem
        Get
            Return _AlwaysStraightConnectorView
        End Get
    End Property
    Private WithEvents _ScaleBackgroundWithDrawing As BoolDataItem
    ''' <summary>
    ''' Scale Background With Drawing
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property ScaleBackgroundWithDrawing As BoolDataItem Implements IViewerSettings.ScaleBackgroundWithDrawing
        Get
            Return _ScaleBackgroundWithDrawing
        End Get
    End Property

#End Region
#Region "Construction"
    ''' <summary>
    ''' Shortcut that always applies defaults; it is the same as calling New(parentIn, True).
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconRoot)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' Builds a new settings tree. SetDefaults decides whether the leaf items get their initial
    ''' values, and it is passed on so each collection makes the same choice for itself. parentIn
    ''' must not be Nothing, and its schema must have a "Settings" child, because the schema lookup
    ''' runs before anything else.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconRoot, ByVal SetDefaults As Boolean)
        _parent = parentIn
        ' Assigned before any child is created, so the schema is already set when Me is handed to
        ' each child constructor.
        _schema = Me._parent.Schema.Children("Settings")
        Me._Links = New LinkSettings(Me, SetDefaults)
        Me._Locations = New LocationSettings(Me, SetDefaults)
        Me._Nodes = New NodeItem(Me, SetDefaults)
        Me._Arms = New ArmCollection(Me, SetDefaults)
        Me._OverlayBoxes = New OverlayBoxSet(Me, SetDefaults)
        Me._Texts = New TextSet(Me, SetDefaults)
        Me._TextStyles = New TextStyles(Me, SetDefaults)
        ' The string passed to each leaf item is its element name. The same text is the tag
        ' WriteXml searches for and WriteText writes: for example, "Camera_3D_Mode" is used here,
        ' in the selector and in <Camera_3D_Mode>.
        Me._BackgroundColour = New ColourDataItem(Me, "Background_Colour")
        Me._ForegroundColour = New ColourDataItem(Me, "Foreground_Colour")
        Me._OverrideStoplineColour = New BoolDataItem(Me, "Override_Stopline_Colour")
        Me._StoplineColour = New ColourDataItem(Me, "Stopline_Colour")
        Me._Grid = New BoolDataItem(Me, "Grid")
        Me._Key = New BoolDataItem(Me, "Key")
        Me._Tooltips = New BoolDataItem(Me, "Tooltips")
        Me._Camera3DMode = New BoolDataItem(Me, "Camera_3D_Mode")
        Me._InterpolateValues = New BoolDataItem(Me, "Interpolate_Values")
        Me._Show3DModels = New BoolDataItem(Me, "Show3DModels")
        Me._BackgroundStyle = New BackgroundStyle(Me, "BackgroundStyle")
        Me._SelectionHighlightAlpha = New IntNode(Me, "SelectionHighlightAlpha")
        Me._AlwaysStraightConnectorView = New BoolDataItem(Me, "AlwaysStraightConnectorView")
        Me._ScaleBackgroundWithDrawing = New BoolDataItem(Me, "ScaleBackgroundWithDrawing")
        ' Leaf defaults are applied only after every item exists. With SetDefaults False the leaf
        ' items are left exactly as their constructors made them.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BackgroundColour)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ForegroundColour)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._OverrideStoplineColour)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StoplineColour)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Grid)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Key)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Tooltips)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Camera3DMode)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._InterpolateValues)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Show3DModels)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._BackgroundStyle)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SelectionHighlightAlpha)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AlwaysStraightConnectorView)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ScaleBackgroundWithDrawing)
        End If
    End Sub
    ''' <summary>
    ''' Clone constructor that rebuilds the structure of itemToClone under a new parent. Collections
    ''' use their own clone constructors, while each leaf item is built only from the source item's
    ''' schema. Merge follows this constructor with AddChild to bring the values over.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetconRoot, ByVal itemToClone As DiagramSettings)
        _parent = parentIn
        ' The schema is reused from the source rather than looked up from parentIn, so this path
        ' does not require parentIn's schema to have a "Settings" child.
        _schema = itemToClone.Schema
        ' Each collection receives the source collection and builds its copy from it in its own
        ' class. Merge still applies AddChild to every collection afterwards.
        Me._Links = New LinkSettings(Me, itemToClone._Links)
        Me._Locations = New LocationSettings(Me, itemToClone._Locations)
        Me._Nodes = New NodeItem(Me, itemToClone._Nodes)
        Me._Arms = New ArmCollection(Me, itemToClone._Arms)
        Me._OverlayBoxes = New OverlayBoxSet(Me, itemToClone._OverlayBoxes)
        Me._Texts = New TextSet(Me, itemToClone._Texts)
        Me._TextStyles = New TextStyles(Me, itemToClone._TextStyles)
        ' Only the schema of each source leaf item is passed, so copying the values is left to
        ' AddChild.
        Me._BackgroundColour = New ColourDataItem(Me, itemToClone._BackgroundColour.Schema)
        Me._ForegroundColour = New ColourDataItem(Me, itemToClone._ForegroundColour.Schema)
        Me._OverrideStoplineColour = New BoolDataItem(Me, itemToClone._OverrideStoplineColour.Schema)
        Me._StoplineColour = New ColourDataItem(Me, itemToClone._StoplineColour.Schema)
        Me._Grid = New BoolDataItem(Me, itemToClone._Grid.Schema)
        Me._Key = New BoolDataItem(Me, itemToClone._Key.Schema)
        Me._Tooltips = New BoolDataItem(Me, itemToClone._Tooltips.Schema)
        Me._Camera3DMode = New BoolDataItem(Me, itemToClone._Camera3DMode.Schema)
        Me._InterpolateValues = New BoolDataItem(Me, itemToClone._InterpolateValues.Schema)
        Me._Show3DModels = New BoolDataItem(Me, itemToClone._Show3DModels.Schema)
        Me._BackgroundStyle = New BackgroundStyle(Me, itemToClone._BackgroundStyle.Schema)
        Me._SelectionHighlightAlpha = New IntNode(Me, itemToClone._SelectionHighlightAlpha.Schema)
        Me._AlwaysStraightConnectorView = New BoolDataItem(Me, itemToClone._AlwaysStraightConnectorView.Schema)
        Me._ScaleBackgroundWithDrawing = New BoolDataItem(Me, itemToClone._ScaleBackgroundWithDrawing.Schema)
    End Sub
    ''' <summary>
    ''' Set by the first Dispose call; it stops the children from being disposed a second time.
    ''' </summary>
    Private _disposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property
    ''' <summary>
    ''' With disposing True, each child is disposed and its field is set to Nothing, which for a
    ''' WithEvents field also detaches DataChangedPropogate from it. The flag is set even when
    ''' disposing is False, so any later call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                ' Follows the construction order. Each call expects its field to still be set,
                ' which holds because a repeated call never gets past the _disposed check.
                Me._Links.Dispose()
                Me._Links = Nothing
                Me._Locations.Dispose()
                Me._Locations = Nothing
                Me._Nodes.Dispose()
                Me._Nodes = Nothing
                Me._Arms.Dispose()
                Me._Arms = Nothing
                Me._OverlayBoxes.Dispose()
                Me._OverlayBoxes = Nothing
                Me._Texts.Dispose()
                Me._Texts = Nothing
                Me._TextStyles.Dispose()
                Me._TextStyles = Nothing
                Me._BackgroundColour.Dispose()
                Me._BackgroundColour = Nothing
                Me._ForegroundColour.Dispose()
                Me._ForegroundColour = Nothing
                Me._OverrideStoplineColour.Dispose()
                Me._OverrideStoplineColour = Nothing
                Me._StoplineColour.Dispose()
                Me._StoplineColour = Nothing
                Me._Grid.Dispose()
                Me._Grid = Nothing
                Me._Key.Dispose()
                Me._Key = Nothing
                Me._Tooltips.Dispose()
                Me._Tooltips = Nothing
                Me._Camera3DMode.Dispose()
                Me._Camera3DMode = Nothing
                Me._InterpolateValues.Dispose()
                Me._InterpolateValues = Nothing
                Me._Show3DModels.Dispose()
                Me._Show3DModels = Nothing
                Me._BackgroundStyle.Dispose()
                Me._BackgroundStyle = Nothing
                Me._SelectionHighlightAlpha.Dispose()
                Me._SelectionHighlightAlpha = Nothing
                Me._AlwaysStraightConnectorView.Dispose()
                Me._AlwaysStraightConnectorView = Nothing
                Me._ScaleBackgroundWithDrawing.Dispose()
                Me._ScaleBackgroundWithDrawing = Nothing
                _parent = Nothing
            End If
        End If
        _disposed = True
    End Sub
    ''' <summary>
    ''' Public entry point: disposes the children, then tells the garbage collector that no
    ''' finalization is needed for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#Region "Cloning"

    ''' <summary>
    ''' Returns a new settings object attached to Parent that holds a copy of this one. The clone
    ''' constructor sets up the structure, then AddChild(Me) copies the collection contents and leaf
    ''' values. Parent must be a NetconRoot, otherwise DirectCast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal Parent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parentCasted As NetconRoot = DirectCast(Parent, NetconRoot)
        Dim newSettings As New DiagramSettings(parentCasted, Me)
        ' Without this step the new object's leaf items would be built from their schemas only,
        ' with none of this object's values.
        Call newSettings.AddChild(Me)
        Return newSettings
    End Function

    ''' <summary>
    ''' Copies another DiagramSettings into this one, in construction order: each collection goes
    ''' through its own AddChild, and each leaf value through CopyFrom. A different type makes the
    ''' cast throw. Nothing casts to Nothing and then throws NullReferenceException at the first
    ''' member access.
    ''' </summary>
    Public Sub AddChild(ByVal objectToCopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim _settingsToCopyFrom As DiagramSettings = DirectCast(objectToCopyFrom, DiagramSettings)
        Me._Links.AddChild(_settingsToCopyFrom._Links)
        Me._Locations.AddChild(_settingsToCopyFrom._Locations)
        Me._Nodes.AddChild(_settingsToCopyFrom._Nodes)
        Me._Arms.AddChild(_settingsToCopyFrom._Arms)
        Me._OverlayBoxes.AddChild(_settingsToCopyFrom._OverlayBoxes)
        Me._Texts.AddChild(_settingsToCopyFrom._Texts)
        Me._TextStyles.AddChild(_settingsToCopyFrom._TextStyles)
        ' Leaf items replace their value from the source with CopyFrom, while the collections
        ' above use AddChild.
        Me._BackgroundColour.CopyFrom(_settingsToCopyFrom._BackgroundColour)
        Me._ForegroundColour.CopyFrom(_settingsToCopyFrom._ForegroundColour)
        Me._OverrideStoplineColour.CopyFrom(_settingsToCopyFrom._OverrideStoplineColour)
        Me._StoplineColour.CopyFrom(_settingsToCopyFrom._StoplineColour)
        Me._Grid.CopyFrom(_settingsToCopyFrom._Grid)
        Me._Key.CopyFrom(_settingsToCopyFrom._Key)
        Me._Tooltips.CopyFrom(_settingsToCopyFrom._Tooltips)
        Me._Camera3DMode.CopyFrom(_settingsToCopyFrom._Camera3DMode)
        Me._InterpolateValues.CopyFrom(_settingsToCopyFrom._InterpolateValues)
        Me._Show3DModels.CopyFrom(_settingsToCopyFrom._Show3DModels)
        Me._BackgroundStyle.CopyFrom(_settingsToCopyFrom._BackgroundStyle)
        Me._SelectionHighlightAlpha.CopyFrom(_settingsToCopyFrom._SelectionHighlightAlpha)
        Me._AlwaysStraightConnectorView.CopyFrom(_settingsToCopyFrom._AlwaysStraightConnectorView)
        Me._ScaleBackgroundWithDrawing.CopyFrom(_settingsToCopyFrom._ScaleBackgroundWithDrawing)
    End Sub
#End Region
#Region "Serialisation"

    ''' <summary>
    ''' Reads values in from xmlNode. For each setting it selects the child element with the
    ''' matching name and, if one exists, hands it on: collections get it through their WriteXml,
    ''' leaf items through ReadXml or LoadFromXml. A missing element is skipped and that setting
    ''' keeps its current value; for example, with no &lt;Grid&gt; element, Grid stays at its
    ''' default or earlier value.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

        Dim xmlNodeChild As XmlNode

        ' SelectSingleNode with a bare name matches only a direct child element, so every setting
        ' must sit exactly one level below xmlNode.
        xmlNodeChild = xmlNode.SelectSingleNode("Links")
        If Not xmlNodeChild Is Nothing Then
            Me._Links.WriteXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Locations")
        If Not xmlNodeChild Is Nothing Then
            Me._Locations.WriteXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Nodes")
        If Not xmlNodeChild Is Nothing Then
            Me._Nodes.WriteXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Arms")
        If Not xmlNodeChild Is Nothing Then
            Me._Arms.WriteXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("OverlayBoxes")
        If Not xmlNodeChild Is Nothing Then
            Me._OverlayBoxes.WriteXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Texts")
        If Not xmlNodeChild Is Nothing Then
            Me._Texts.WriteXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("TextStyles")
        If Not xmlNodeChild Is Nothing Then
            Me._TextStyles.WriteXml(xmlNodeChild)
        End If

        ' From here on each found element is loaded into a leaf item, unlike the collection calls
        ' above.
        xmlNodeChild = xmlNode.SelectSingleNode("Background_Colour")
        If Not xmlNodeChild Is Nothing Then
            Me._BackgroundColour.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Foreground_Colour")
        If Not xmlNodeChild Is Nothing Then
            Me._ForegroundColour.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Override_Stopline_Colour")
        If Not xmlNodeChild Is Nothing Then
            Me._OverrideStoplineColour.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Stopline_Colour")
        If Not xmlNodeChild Is Nothing Then
            Me._StoplineColour.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Grid")
        If Not xmlNodeChild Is Nothing Then
            Me._Grid.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Key")
        If Not xmlNodeChild Is Nothing Then
            Me._Key.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Tooltips")
        If Not xmlNodeChild Is Nothing Then
            Me._Tooltips.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Camera_3D_Mode")
        If Not xmlNodeChild Is Nothing Then
            Me._Camera3DMode.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Interpolate_Values")
        If Not xmlNodeChild Is Nothing Then
            Me._InterpolateValues.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("Show3DModels")
        If Not xmlNodeChild Is Nothing Then
            Me._Show3DModels.ReadXml(xmlNodeChild)
        End If

        ' BackgroundStyle and SelectionHighlightAlpha use LoadFromXml instead of ReadXml, matching
        ' the SaveToXml calls WriteText makes for them.
        xmlNodeChild = xmlNode.SelectSingleNode("BackgroundStyle")
        If Not xmlNodeChild Is Nothing Then
            Me._BackgroundStyle.LoadFromXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("SelectionHighlightAlpha")
        If Not xmlNodeChild Is Nothing Then
            Me._SelectionHighlightAlpha.LoadFromXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("AlwaysStraightConnectorView")
        If Not xmlNodeChild Is Nothing Then
            Me._AlwaysStraightConnectorView.ReadXml(xmlNodeChild)
        End If

        xmlNodeChild = xmlNode.SelectSingleNode("ScaleBackgroundWithDrawing")
        If Not xmlNodeChild Is Nothing Then
            Me._ScaleBackgroundWithDrawing.ReadXml(xmlNodeChild)
        End If

    End Sub
    ''' <summary>
    ''' Emits the settings as XML text: a &lt;Settings&gt; element holding each collection's own
    ''' text, followed by one element per leaf value. Nothing at all is written when
    ''' PermittedTrafficChecker rejects this object's schema.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

        ' The check runs before the opening tag, so a rejected schema leaves no partial <Settings>
        ' element in the stream.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            Exit Sub
        End If

        streamWriter.WriteLine("<Settings>")

        ' Each collection writes its own markup, and their order here sets their order in the
        ' output.
        Me._Links.WriteText(streamWriter)
        Me._Locations.WriteText(streamWriter)
        Me._Nodes.WriteText(streamWriter)
        Me._Arms.WriteText(streamWriter)
        Me._OverlayBoxes.WriteText(streamWriter)
        Me._Texts.WriteText(streamWriter)
        Me._TextStyles.WriteText(streamWriter)

        ' Each leaf item supplies only its inner text, and this method adds the surrounding tag.
        ' An empty result gives a self-closing tag: a Grid returning "" writes <Grid/>, while one
        ' returning T writes <Grid>T</Grid>.
        Dim str As String = Me._BackgroundColour.WriteXml()
        If str = "" Then
            ' Leaf elements use Write rather than WriteLine, so they all follow one another on a
            ' single line until the closing tag.
            streamWriter.Write("<Background_Colour/>")
        Else
            streamWriter.Write("<Background_Colour>" & str & "</Background_Colour>")
        End If


        str = Me._ForegroundColour.WriteXml()
        If str = "" Then
            streamWriter.Write("<Foreground_Colour/>")
        Else
            streamWriter.Write("<Foreground_Colour>" & str & "</Foreground_Colour>")
        End If


        str = Me._OverrideStoplineColour.WriteXml()
        If str = "" Then
            streamWriter.Write("<Override_Stopline_Colour/>")
        Else
            streamWriter.Write("<Override_Stopline_Colour>" & str & "</Override_Stopline_Colour>")
        End If


        str = Me._StoplineColour.WriteXml()
        If str = "" Then
            streamWriter.Write("<Stopline_Colour/>")
        Else
            streamWriter.Write("<Stopline_Colour>" & str & "</Stopline_Colour>")
        End If


        str = Me._Grid.WriteXml()
        If str = "" Then
            streamWriter.Write("<Grid/>")
        Else
            streamWriter.Write("<Grid>" & str & "</Grid>")
        End If


        str = Me._Key.WriteXml()
        If str = "" Then
            streamWriter.Write("<Key/>")
        Else
            streamWriter.Write("<Key>" & str & "</Key>")
        End If


        str = Me._Tooltips.WriteXml()
        If str = "" Then
            streamWriter.Write("<Tooltips/>")
        Else
            streamWriter.Write("<Tooltips>" & str & "</Tooltips>")
        End If


        str = Me._Camera3DMode.WriteXml()
        If str = "" Then
            streamWriter.Write("<Camera_3D_Mode/>")
        Else
            streamWriter.Write("<Camera_3D_Mode>" & str & "</Camera_3D_Mode>")
        End If


        str = Me._InterpolateValues.WriteXml()
        If str = "" Then
            streamWriter.Write("<Interpolate_Values/>")
        Else
            streamWriter.Write("<Interpolate_Values>" & str & "</Interpolate_Values>")
        End If


        str = Me._Show3DModels.WriteXml()
        If str = "" Then
            streamWriter.Write("<Show3DModels/>")
        Else
            streamWriter.Write("<Show3DModels>" & str & "</Show3DModels>")
        End If


        ' SaveToXml pairs with the LoadFromXml used when reading; an empty result is handled the
        ' same way as for the other leaves.
        str = Me._BackgroundStyle.SaveToXml()
        If str = "" Then
            streamWriter.Write("<BackgroundStyle/>")
        Else
            streamWriter.Write("<BackgroundStyle>" & str & "</BackgroundStyle>")
        End If


        str = Me._SelectionHighlightAlpha.SaveToXml()
        If str = "" Then
            streamWriter.Write("<SelectionHighlightAlpha/>")
        Else
            streamWriter.Write("<SelectionHighlightAlpha>" & str & "</SelectionHighlightAlpha>")
        End If


        str = Me._AlwaysStraightConnectorView.WriteXml()
        If str = "" Then
            streamWriter.Write("<AlwaysStraightConnectorView/>")
        Else
            streamWriter.Write("<AlwaysStraightConnectorView>" & str & "</AlwaysStraightConnectorView>")
        End If


        str = Me._ScaleBackgroundWithDrawing.WriteXml()
        If str = "" Then
            streamWriter.Write("<ScaleBackgroundWithDrawing/>")
        Else
            streamWriter.Write("<ScaleBackgroundWithDrawing>" & str & "</ScaleBackgroundWithDrawing>")
        End If

        ' WriteLine ends the single line the leaf elements were written on.
        streamWriter.WriteLine("</Settings>")

    End Sub

#End Region
#Region "Event Propogation"

    ''' <summary>
    ''' Single handler for every child's DataChangedEvent. Because the fields are WithEvents, the
    ''' constructor assignments attach it automatically, and the assignments of Nothing in Dispose
    ''' detach it.
    ''' </summary>
    Private Sub DataChangedPropogate(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _
            _Links.DataChangedEvent, _
            _Locations.DataChangedEvent, _
            _Nodes.DataChangedEvent, _
            _Arms.DataChangedEvent, _
            _OverlayBoxes.DataChangedEvent, _
            _Texts.DataChangedEvent, _
            _TextStyles.DataChangedEvent, _
            _BackgroundColour.DataChangedEvent, _
            _ForegroundColour.DataChangedEvent, _
            _OverrideStoplineColour.DataChangedEvent, _
            _StoplineColour.DataChangedEvent, _
            _Grid.DataChangedEvent, _
            _Key.DataChangedEvent, _
            _Tooltips.DataChangedEvent, _
            _Camera3DMode.DataChangedEvent, _
            _InterpolateValues.DataChangedEvent, _
            _Show3DModels.DataChangedEvent, _
            _BackgroundStyle.DataChangedEvent, _
            _SelectionHighlightAlpha.DataChangedEvent, _
            _AlwaysStraightConnectorView.DataChangedEvent, _
            _ScaleBackgroundWithDrawing.DataChangedEvent

        ' The original sender is passed on unchanged, so listeners higher up see which child
        ' changed rather than this object.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub


#End Region
End Class

End Namespace
