Imports App.Utilities
Imports BendContracts

Namespace App.Interaction
    ''' <summary>
    ''' Display settings for the diagram. The BoolSetting fields write through to data items of the
    ''' IViewerSettings passed in.
    ''' </summary>
    Public Class ViewSettings

        Public IsDirty As Boolean = False

        Private _backgroundStyle As BackgroundStyle = Nothing

        Private _showBackground As BackgroundStyle.BackgroundStyleValue

        Public FlowVariable As String = "LinkFlows/TotalFlow"

        Public MaxFlow As Double = 1000.0

        Public MinFlow As Double = 0.0

        Public ShowFlowLabels As Boolean = True

        Public ArrowScale As Double = 1.6

        Public LineWidth As Double = 0.5

        ''' <summary>
        ''' Set while a drag is in progress with QualityRequested on: text and geometry are drawn
        ''' at low quality until the mouse is released.
        ''' </summary>
        Public QualityReduced As Boolean = False

        ''' <summary>
        ''' The user's "speed render" choice: draw at low quality while dragging.
        ''' </summary>
        Public QualityRequested As Boolean = False

        ''' <summary>
        ''' Shows the printable page frame over the diagram (the "print zone" button). It is drawn
        ''' on screen only, never in print or export.
        ''' </summary>
        Public ShowPrintZone As Boolean = False

        ''' <summary>
        ''' Pick radius of the small drag handles (compass point and the like), in diagram units;
        ''' the same 3 units the other control points use.
        ''' </summary>
        Public ControlPointRadius As Double = 3.0

        Public Property OptShowBackground As BackgroundStyle.BackgroundStyleValue
            Get
                Return _showBackground
            End Get

            Set(value As BackgroundStyle.BackgroundStyleValue)
                _showBackground = value
                ' The setter writes through to the BackgroundStyle. The getter returns the copy
                ' cached at construction, so changes made elsewhere are not seen here.
                _backgroundStyle.Value = value
            End Set
        End Property

        Public ReadOnly Property LowQuality As Boolean
            Get
                ' True only when both flags are set.
                Return QualityRequested And QualityReduced
            End Get
        End Property

        Public ReadOnly GridSetting As BoolSetting

        Public ReadOnly CompassSetting As BoolSetting

        Public ReadOnly ScaleSetting As BoolSetting

        Public ReadOnly TooltipsSetting As BoolSetting

        Public ReadOnly KeySetting As BoolSetting

        Public ViewerSettings As IViewerSettings

        Private _colourCtm As Colour = New Colour(Color.Aquamarine)

        Private _colourPdm As Colour = New Colour(Color.Blue)

        Private _colourCtmFlare As Colour = New Colour(Color.Yellow)

        Private _colourCpdmFlare As Colour = New Colour(Color.Brown)

        Public ReadOnly Property TrafficModelColourCTM As Colour
            Get
                Return _colourCtm
            End Get
        End Property

        Public ReadOnly Property TrafficModelColourPDM As Colour
            Get
                Return _colourPdm
            End Get
        End Property

        Public ReadOnly Property TrafficModelColourCTMFlare As Colour
            Get
                Return _colourCtmFlare
            End Get
        End Property

        Public ReadOnly Property TrafficModelColourCPDMFlare As Colour
            Get
                Return _colourCpdmFlare
            End Get
        End Property

        ''' <summary>
        ''' Compass and Scale come from xSettings.Parent cast to IScene. Construction fails if the
        ''' parent is not an IScene.
        ''' </summary>
        Public Sub New(ByVal xSettings As IViewerSettings)
            InitializeDefaults()

            ' Grid
            Me.GridSetting = New BoolSetting(xSettings.Grid)

            ' Compass
            Me.CompassSetting = New BoolSetting(CType(xSettings.Parent, IScene).Compass.Visible)

            ' Scale
            Me.ScaleSetting = New BoolSetting(CType(xSettings.Parent, IScene).Scale.ScaleShow)

            Me.TooltipsSetting = New BoolSetting(xSettings.Tooltips)

            Me.KeySetting = New BoolSetting(xSettings.Key)

            Me._backgroundStyle = xSettings.BackgroundStyle
            ' This caches the initial value that OptShowBackground returns until it is set.
            Me._showBackground = Me._backgroundStyle.Value

            Me.ViewerSettings = xSettings

        End Sub

        Private Sub InitializeDefaults()
        End Sub

        Public Overridable Sub Dispose()
        End Sub

    End Class
End Namespace
