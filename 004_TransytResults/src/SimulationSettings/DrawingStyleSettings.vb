' Collects the diagram's drawing options into one object. The constructor passes the diagram data
' and settings to the OverlaySettings base. It then reads each display option item from the
' settings' node, link, location and arm groups, and from its text set and text styles, and stores
' each one in a read-only field. A few distances and colours are fixed in their declarations and
' take nothing from the settings. Construction fails with an ArgumentException when the settings
' carry no text set.
Imports Core
Imports DataTypes
Imports TransytResults
Imports DiagramNodes
Imports Rendering
Imports TransytDiagram
Imports App.Utilities
Imports App.TransytHelpers
Imports Framework.DataModel.Types

Namespace SimulationSettings
''' <summary>
''' Every settings-backed field is ReadOnly, so only the constructor can assign it. After
''' construction a field cannot be pointed at a different item; doing that means building a new
''' instance.
''' </summary>
Public Class DrawingStyleSettings
    Inherits OverlaySettings


#Region "Fields"

    ''' <summary>
    ''' Display options
    ''' </summary>
    Public ReadOnly NodeSize As DoubleField

    ''' <summary>
    ''' The node fields, including the two cone colours, all come from the settings' Nodes group.
    ''' </summary>
    Public ReadOnly NodeIdSize As DoubleField

    Public ReadOnly NodeTrafficConeColour As ColourDataItem

    Public ReadOnly NodeSignalsConeColour As ColourDataItem

    ''' <summary>
    ''' The location fields come from the Locations group. That group has its own connector arrow
    ''' size, colour and width, held apart from the link connector fields that come from the Links
    ''' group.
    ''' </summary>
    Public ReadOnly LocationSize As DoubleField

    Public ReadOnly LocationIdSize As DoubleField

    ''' <summary>
    ''' The link connector arrow size reads Links.ConnectorArrowSize, and the location one below
    ''' reads Locations.ConnectorArrowSize. The property name is the same, but the groups differ.
    ''' </summary>
    Public ReadOnly LinkConnectorArrowSize As DoubleField

    Public ReadOnly LocationConnectorArrowSize As DoubleField

    ''' <summary>
    ''' The constructor reads a connector tail size only for links; there is no location
    ''' counterpart.
    ''' </summary>
    Public ReadOnly LinkConnectorTailSize As DoubleField

    Public ReadOnly LinkConnectorColour As ColourDataItem


    Public ReadOnly LocationConnectorColour As ColourDataItem

    Public ReadOnly LinkConnectorStubColour As ColourDataItem

    Public ReadOnly LinkConnectorFlowConeColour As ColourDataItem

    Public ReadOnly LinkConnectorWidth As DoubleField

    Public ReadOnly LocationConnectorWidth As DoubleField

    ''' <summary>
    ''' Connector text has one size, taken from the text styles rather than from the Links or
    ''' Locations group. The link and arm connector labels have show, units and path fields but no
    ''' size of their own.
    ''' </summary>
    Public ReadOnly ConnectorTextSize As DoubleField

    Public ReadOnly LinkWidth As DoubleField

    Public ReadOnly LinkArrowSize As DoubleField

    Public ReadOnly LinkArrowsShow As BoolDataItem

    Public ReadOnly LinkIdShow As BoolDataItem

    Public ReadOnly LinkTextNameShow As BoolDataItem

    Public ReadOnly LinkIdSize As DoubleField

    Public ReadOnly LinkIdColour As ColourDataItem

    Public ReadOnly LinkStdArrowsColour As ColourDataItem

    Public ReadOnly LinkPedArrowsColour As ColourDataItem

#Region "Link Arrow and Link Arrow text display"
    ''' <summary>
    ''' The user-arrow flag is read separately from LinkArrowsShow, so the two can hold different
    ''' values.
    ''' </summary>
    Public ReadOnly LinkUserArrowsShow As BoolDataItem

#End Region

    ''' <summary>
    ''' The link label sizes A to E come from the settings' TextStyles. LinkTextNameSize is the
    ''' exception: it is read from the Links group.
    ''' </summary>
    Public ReadOnly LinkTextASize As DoubleField

    Public ReadOnly LinkTextBSize As DoubleField

    Public ReadOnly LinkTextCSize As DoubleField

    Public ReadOnly LinkTextDSize As DoubleField

    Public ReadOnly LinkTextESize As DoubleField

    Public ReadOnly LinkTextNameSize As DoubleField

    ''' <summary>
    ''' The show, 3D, units and path fields for link labels A to E and the connector all come from
    ''' the text set's LinkText node.
    ''' </summary>
    Public ReadOnly LinkTextAShow As BoolDataItem

    Public ReadOnly LinkTextBShow As BoolDataItem

    Public ReadOnly LinkTextCShow As BoolDataItem

    Public ReadOnly LinkTextDShow As BoolDataItem

    Public ReadOnly LinkTextEShow As BoolDataItem

    ''' <summary>
    ''' The connector label has show, path and units fields but no 3D flag.
    ''' </summary>
    Public ReadOnly LinkTextConnectorShow As BoolDataItem

    Public ReadOnly LinkTextA3D As BoolDataItem

    Public ReadOnly LinkTextB3D As BoolDataItem

    Public ReadOnly LinkTextC3D As BoolDataItem

    Public ReadOnly LinkTextD3D As BoolDataItem

    Public ReadOnly LinkTextE3D As BoolDataItem

    ''' <summary>
    ''' Each link label has its own MetaString, read from the LinkText node alongside the label's
    ''' show and 3D flags.
    ''' </summary>
    Public ReadOnly LinkTextAXPath As MetaString

    Public ReadOnly LinkTextBXPath As MetaString

    Public ReadOnly LinkTextCXPath As MetaString

    Public ReadOnly LinkTextDXPath As MetaString

    Public ReadOnly LinkTextEXPath As MetaString

    Public ReadOnly LinkTextConnectorXPath As MetaString

#Region "Control over which components of text are displayed"
    Public ReadOnly LinkTextAUnits As BoolDataItem

    Public ReadOnly LinkTextBUnits As BoolDataItem

    Public ReadOnly LinkTextCUnits As BoolDataItem

    Public ReadOnly LinkTextDUnits As BoolDataItem

    Public ReadOnly LinkTextEUnits As BoolDataItem

    Public ReadOnly LinkTextConnectorUnits As BoolDataItem

#End Region

    ''' <summary>
    ''' The queue width and the two CTM scalers are read from the Links group.
    ''' </summary>
    Public ReadOnly LinkQueueWidth As DoubleField

    Public ReadOnly LinkCtmOccupancyScaler As DoubleField

    Public ReadOnly LinkCtmFlowScaler As DoubleField

    ''' <summary>
    ''' Arm options come from the Arms group, except arm text, which comes from the text set and
    ''' text styles. Arm text uses labels A, B, C and E: there is no D size, show flag, units flag
    ''' or path field for arms.
    ''' </summary>
    Public ReadOnly ArmWidth As DoubleField

    Public ReadOnly ArmArrowsShow As BoolDataItem

    Public ReadOnly ArmIdShow As BoolDataItem

    Public ReadOnly ArmTextNameShow As BoolDataItem

    Public ReadOnly ArmArrowSize As DoubleField


    Public ReadOnly ArmIdSize As DoubleField

    Public ReadOnly ArmIdColour As ColourDataItem


    Public ReadOnly ArmStdArrowsColour As ColourDataItem


    Public ReadOnly ArmPedArrowsColour As ColourDataItem

    Public ReadOnly ArmUserArrowsShow As BoolDataItem

    ''' <summary>
    ''' The signal-phase text flag is read from the Arms group together with the other arm show
    ''' flags.
    ''' </summary>
    Public ReadOnly ArmSignalPhaseTextShow As BoolDataItem

    Public ReadOnly ArmTextASize As DoubleField

    Public ReadOnly ArmTextBSize As DoubleField

    Public ReadOnly ArmTextCSize As DoubleField

    Public ReadOnly ArmTextESize As DoubleField

    Public ReadOnly ArmTextAShow As BoolDataItem

    Public ReadOnly ArmTextBShow As BoolDataItem

    Public ReadOnly ArmTextCShow As BoolDataItem

    Public ReadOnly ArmTextEShow As BoolDataItem

    Public ReadOnly ArmTextConnectorShow As BoolDataItem

    Public ReadOnly ArmTextA3D As BoolDataItem

    Public ReadOnly ArmTextB3D As BoolDataItem

    Public ReadOnly ArmTextC3D As BoolDataItem

    Public ReadOnly ArmTextD3D As BoolDataItem

    Public ReadOnly ArmTextE3D As BoolDataItem

    ''' <summary>
    ''' Each arm label's MetaString is read from the text set's ArmText node.
    ''' </summary>
    Public ReadOnly ArmTextAXPath As MetaString

    Public ReadOnly ArmTextBXPath As MetaString

    Public ReadOnly ArmTextCXPath As MetaString

    Public ReadOnly ArmTextEXPath As MetaString

    Public ReadOnly ArmTextConnectorXPath As MetaString

#Region "Control over which components of text are displayed"
    Public ReadOnly ArmTextAUnits As BoolDataItem

    Public ReadOnly ArmTextBUnits As BoolDataItem

    Public ReadOnly ArmTextCUnits As BoolDataItem

    Public ReadOnly ArmTextEUnits As BoolDataItem

    Public ReadOnly ArmTextConnectorUnits As BoolDataItem

#End Region

    ''' <summary>
    ''' As a Const, this value belongs to the type rather than to any instance, and no settings file
    ''' can change it.
    ''' </summary>
    Public Const DefaultStrokeWidth As Double = 2

    ''' <summary>
    ''' Both lane flags come from the Arms group, even though they are declared after the text
    ''' fields.
    ''' </summary>
    Public ReadOnly ArmLaneOpaque As BoolDataItem

    Public ReadOnly ArmLaneColourWhite As BoolDataItem

    ''' <summary>
    ''' Stopline text size, thickness and the stopline text flag come from the Links group. The
    ''' stopline colour and its override flag are read from the top level of the settings.
    ''' </summary>
    Public ReadOnly StoplineTextSize As DoubleField

    Public ReadOnly StoplineThickness As DoubleField

    Public ReadOnly LinkStoplineTextShow As BoolDataItem

    Public ReadOnly StoplineColour As ColourDataItem

    Public ReadOnly OverrideStoplineColour As BoolDataItem


    ''' <summary>
    ''' These three distances are initialised in their declarations and the constructor never
    ''' assigns them. Every instance therefore holds 3.4, 1 and 6.7 whatever the settings say.
    ''' </summary>
    Public ReadOnly ArmOffsetDistance As Double = 3.4

    Public ReadOnly MinimumScale As Double = 1

    Public ReadOnly LabelOffset As Double = 6.7

    ''' <summary>
    ''' Stopline box on a link end: inset from each side, distance back from the segment start and
    ''' depth along the link.
    ''' </summary>
    Public ReadOnly StoplineOffset As Double = 0.5

    Public ReadOnly StoplineSetback As Double = 1

    Public ReadOnly StoplineDepth As Double = 0.3

    ''' <summary>
    ''' The named colours are built once per instance from fixed components and are never read from
    ''' the settings.
    ''' </summary>
    Public ReadOnly ColourBlack As New Colour(0, 0, 0)

    Public ReadOnly ColourBlue As New Colour(0, 0, 255)

    Public ReadOnly ColourNavy As New Colour(0, 0, 155)

    Public ReadOnly ColourGreen As New Colour(0, 255, 0)

    Public ReadOnly ColourMagenta As New Colour(255, 0, 255)

#Region "3D Display Related Variables CTM"
    ''' <summary>
    ''' The interpolation flag comes from the top level of the settings, not from the Links group
    ''' where the other CTM values live.
    ''' </summary>
    Public ReadOnly InterpolateValues As BoolDataItem
#End Region

    ''' <summary>
    ''' The blade width and the three 3D quantity fields are all read from the Links group.
    ''' </summary>
    Public ReadOnly CtmBladeWidth As DoubleField

    Public ReadOnly QuantityScalingHeight3D As DoubleField
    Public ReadOnly QuantityScalingBaseSize3D As DoubleField
    Public ReadOnly QuantityBarColour3D As ColourDataItem

    ''' <summary>
    ''' The selection alpha is an IntNode taken from the top level of the settings.
    ''' </summary>
    Public ReadOnly SelectionHighlightAlpha As IntNode


#End Region 'Fields

    ''' <summary>
    ''' This field is filled from xsettings.ScaleBackgroundWithDrawing; it is declared outside the
    ''' Fields region.
    ''' </summary>
    Public ReadOnly ScaleBackgroundWithDrawing2 As BoolDataItem


#Region "Constructors"

    ''' <summary>
    ''' Assigns the fields group by group: nodes, links, locations, arms, stoplines, CTM, then text.
    ''' Only the text set is checked for Nothing.
    ''' </summary>
    Public Sub New(diagramData As TransytDiagramData, xsettings As DiagramSettings)

        ' VB requires the base constructor call to be the first statement, so the base is set up
        ' before any field here.
        MyBase.New(diagramData, xsettings)

        Me.NodeSize = xsettings.Nodes.NodeSize
        Me.NodeIdSize = xsettings.Nodes.NodeIDSize
        Me.NodeTrafficConeColour = xsettings.Nodes.NodeColourTrafficCone
        Me.NodeSignalsConeColour = xsettings.Nodes.NodeColourSignalsCone


        ' Links
        Me.LinkWidth = xsettings.Links.LinkWidth
        Me.LinkIdShow = xsettings.Links.LinkIDShow
        Me.LinkTextNameShow = xsettings.Links.LinkTextNameShow
        Me.LinkIdSize = xsettings.Links.LinkIDSize
        Me.LinkArrowSize = xsettings.Links.LinkArrowSize
        Me.LinkArrowsShow = xsettings.Links.LinkArrowsShow

        Me.LinkIdColour = xsettings.Links.LinkColourID
        Me.LinkStdArrowsColour = xsettings.Links.LinkColourStdLinkArrows
        Me.LinkPedArrowsColour = xsettings.Links.LinkColourPedLinkArrows

        Me.LinkUserArrowsShow = xsettings.Links.LinkUserArrowsShow

        Me.LinkConnectorArrowSize = xsettings.Links.ConnectorArrowSize
        Me.LinkConnectorTailSize = xsettings.Links.ConnectorTailSize
        Me.LinkConnectorColour = xsettings.Links.ConnectorColour
        Me.LinkConnectorStubColour = xsettings.Links.ConnectorStubColour
        Me.LinkConnectorFlowConeColour = xsettings.Links.ConnectorColourFlowCone
        Me.LinkConnectorWidth = xsettings.Links.ConnectorWidth

        'Locations
        Me.LocationSize = xsettings.Locations.LocationSize
        Me.LocationIdSize = xsettings.Locations.LocationIDSize
        Me.LocationConnectorArrowSize = xsettings.Locations.ConnectorArrowSize
        Me.LocationConnectorColour = xsettings.Locations.ConnectorColour
        Me.LocationConnectorWidth = xsettings.Locations.ConnectorWidth


        'Arms

        Me.ArmWidth = xsettings.Arms.ArmWidth

        Me.ArmIdShow = xsettings.Arms.ArmIDShow
        Me.ArmTextNameShow = xsettings.Arms.ArmTextNameShow
        Me.ArmIdSize = xsettings.Arms.ArmIDSize
        Me.ArmArrowSize = xsettings.Arms.ArmArrowSize
        Me.ArmArrowsShow = xsettings.Arms.ArmArrowsShow

        Me.ArmIdColour = xsettings.Arms.ArmColourID
        Me.ArmStdArrowsColour = xsettings.Arms.ArmColourStdLinkArrows
        Me.ArmPedArrowsColour = xsettings.Arms.ArmColourPedLinkArrows

        Me.ArmUserArrowsShow = xsettings.Arms.ArmUserArrowsShow
        Me.ArmSignalPhaseTextShow = xsettings.Arms.ArmSignalPhaseTextShow

        Me.StoplineTextSize = xsettings.Links.StoplineTextSize
        Me.StoplineThickness = xsettings.Links.StoplineThickness
        Me.LinkStoplineTextShow = xsettings.Links.LinkStoplineTextShow

        Me.LinkQueueWidth = xsettings.Links.LinkQueueWidth
        Me.LinkCtmOccupancyScaler = xsettings.Links.LinkCTMOccupancyScaler
        Me.LinkCtmFlowScaler = xsettings.Links.LinkCTMFlowScaler

#Region "3D Display Related Variables CTM"
        Me.CtmBladeWidth = xsettings.Links.CTMBladeWidth
        Me.QuantityScalingHeight3D = xsettings.Links.QuantityScalingHeight3D
        Me.QuantityScalingBaseSize3D = xsettings.Links.QuantityScalingBaseSize3D
        Me.QuantityBarColour3D = xsettings.Links.QuantityBarColour3D
#End Region


        ' These locals stand for the two text sources. Shows, units, paths and 3D flags are read
        ' from TextNode; sizes are read from TextStyles.
        Dim TextNode As TextSet = xsettings.Texts
        Dim TextStyles As TextStyles = xsettings.TextStyles

        ' By the time this check runs, the node, link, location and arm fields are already
        ' assigned. The throw still means no half-built instance reaches the caller.
        If TextNode Is Nothing Then
            Throw New ArgumentException($"There are no Link/Arm Text nodes in the file. This is not supported (must be at least 1). The file is corrupt or invalid.")
        End If

        Me.ArmTextAShow = TextNode.ArmText.ArmTextAShow
        Me.ArmTextBShow = TextNode.ArmText.ArmTextBShow
        Me.ArmTextCShow = TextNode.ArmText.ArmTextCShow
        Me.ArmTextEShow = TextNode.ArmText.ArmTextEShow
        Me.ArmTextConnectorShow = TextNode.ArmText.ArmTextConnectorShow

        Me.LinkTextAShow = TextNode.LinkText.LinkTextAShow
        Me.LinkTextBShow = TextNode.LinkText.LinkTextBShow
        Me.LinkTextCShow = TextNode.LinkText.LinkTextCShow
        Me.LinkTextDShow = TextNode.LinkText.LinkTextDShow
        Me.LinkTextEShow = TextNode.LinkText.LinkTextEShow
        Me.LinkTextConnectorShow = TextNode.LinkText.LinkTextConnectorShow

        ' Arm label sizes are read for A, B, C and E only, matching the arm fields declared above.
        Me.ArmTextASize = TextStyles.ArmTextASize
        Me.ArmTextBSize = TextStyles.ArmTextBSize
        Me.ArmTextCSize = TextStyles.ArmTextCSize
        Me.ArmTextESize = TextStyles.ArmTextESize

        Me.ConnectorTextSize = TextStyles.ConnectorTextSize

        Me.LinkTextASize = TextStyles.LinkTextASize
        Me.LinkTextBSize = TextStyles.LinkTextBSize
        Me.LinkTextCSize = TextStyles.LinkTextCSize
        Me.LinkTextDSize = TextStyles.LinkTextDSize
        Me.LinkTextESize = TextStyles.LinkTextESize
        ' The link name size is read from the Links group, not from TextStyles like the A to E
        ' sizes above it.
        Me.LinkTextNameSize = xsettings.Links.LinkTextNameSize

#Region "Control over which components of text are displayed"


        Me.ArmTextAUnits = TextNode.ArmText.ArmTextAUnits
        Me.ArmTextBUnits = TextNode.ArmText.ArmTextBUnits
        Me.ArmTextCUnits = TextNode.ArmText.ArmTextCUnits
        Me.ArmTextEUnits = TextNode.ArmText.ArmTextEUnits
        Me.ArmTextConnectorUnits = TextNode.ArmText.ArmTextConnectorUnits

        Me.LinkTextAUnits = TextNode.LinkText.LinkTextAUnits
        Me.LinkTextBUnits = TextNode.LinkText.LinkTextBUnits
        Me.LinkTextCUnits = TextNode.LinkText.LinkTextCUnits
        Me.LinkTextDUnits = TextNode.LinkText.LinkTextDUnits
        Me.LinkTextEUnits = TextNode.LinkText.LinkTextEUnits
        Me.LinkTextConnectorUnits = TextNode.LinkText.LinkTextConnectorUnits
#End Region

        Me.ArmTextAXPath = TextNode.ArmText.ArmTextAXPath
        Me.ArmTextBXPath = TextNode.ArmText.ArmTextBXPath
        Me.ArmTextCXPath = TextNode.ArmText.ArmTextCXPath
        Me.ArmTextEXPath = TextNode.ArmText.ArmTextEXPath
        Me.ArmTextConnectorXPath = TextNode.ArmText.ArmTextConnectorXPath

        ' The constructor assigns 3D flags here for arm labels A, B, C and E.
        Me.ArmTextA3D = TextNode.ArmText.ArmTextA3D
        Me.ArmTextB3D = TextNode.ArmText.ArmTextB3D
        Me.ArmTextC3D = TextNode.ArmText.ArmTextC3D
        Me.ArmTextE3D = TextNode.ArmText.ArmTextE3D



        Me.LinkTextAXPath = TextNode.LinkText.LinkTextAXPath
        Me.LinkTextBXPath = TextNode.LinkText.LinkTextBXPath
        Me.LinkTextCXPath = TextNode.LinkText.LinkTextCXPath
        Me.LinkTextDXPath = TextNode.LinkText.LinkTextDXPath
        Me.LinkTextEXPath = TextNode.LinkText.LinkTextEXPath
        Me.LinkTextConnectorXPath = TextNode.LinkText.LinkTextConnectorXPath

        Me.LinkTextA3D = TextNode.LinkText.LinkTextA3D
        Me.LinkTextB3D = TextNode.LinkText.LinkTextB3D
        Me.LinkTextC3D = TextNode.LinkText.LinkTextC3D
        Me.LinkTextD3D = TextNode.LinkText.LinkTextD3D
        Me.LinkTextE3D = TextNode.LinkText.LinkTextE3D

        ' The stopline colour and override flag are read from the top level of the settings,
        ' unlike the other stopline values.
        Me.StoplineColour = xsettings.StoplineColour
        Me.OverrideStoplineColour = xsettings.OverrideStoplineColour

        Me.ArmLaneOpaque = xsettings.Arms.ArmLaneOpaque
        Me.ArmLaneColourWhite = xsettings.Arms.ArmLaneColourWhite

        Me.SelectionHighlightAlpha = xsettings.SelectionHighlightAlpha


        Me.InterpolateValues = xsettings.InterpolateValues
        ' The field is named with a trailing 2, but it reads xsettings.ScaleBackgroundWithDrawing.
        Me.ScaleBackgroundWithDrawing2 = xsettings.ScaleBackgroundWithDrawing


    End Sub

#End Region 'Constructors
End Class
End Namespace
