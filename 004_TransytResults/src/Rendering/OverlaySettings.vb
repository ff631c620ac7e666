' Gives renderers typed access to the overlay-box, colour and display fields of a viewer-settings
' item. Every property reads through to the settings item passed to the constructor on each call,
' so the next read sees changes made to that item.
Imports Framework.GenericClasses

Namespace Rendering
Public Class OverlaySettings
    Private _settings As BendContracts.IViewerSettings

    ''' <summary>
    ''' The overlay-box fields sit one level down, under OverlayBoxes.
    ''' </summary>
    Public ReadOnly Property OverlayBoxAlpha As DataTypes.DoubleField
        Get
            Return Me._settings.OverlayBoxes.OverlayBoxAlpha
        End Get
    End Property
    Public ReadOnly Property OverlayBoxWidth As DataTypes.DoubleField
        Get
            Return Me._settings.OverlayBoxes.OverlayBoxWidth
        End Get
    End Property
    Public ReadOnly Property OverlayBoxPowScaler As DataTypes.DoubleField
        Get
            Return Me._settings.OverlayBoxes.OverlayBoxPowScaler
        End Get
    End Property
    Public ReadOnly Property OverlayBoxRootColour As DataTypes.ColourDataItem
        Get
            Return Me._settings.OverlayBoxes.OverlayBoxRootColour
        End Get
    End Property
    Public ReadOnly Property ForegroundColour As DataTypes.ColourDataItem
        Get
            Return Me._settings.ForegroundColour
        End Get
    End Property

    Public ReadOnly Property BackgroundColour As DataTypes.ColourDataItem
        Get
            Return Me._settings.BackgroundColour
        End Get
    End Property
    Public ReadOnly Property Show3DModels As DataTypes.BoolDataItem
        Get
            Return Me._settings.Show3DModels
        End Get
    End Property

    ''' <summary>
    ''' Returns True here; because it is Overridable, a derived class can refuse edits.
    ''' </summary>
    Public Overridable Function CanEdit() As Boolean
        Return True
    End Function
    Public ReadOnly Property ScaleBackgroundWithDrawing As DataTypes.BoolDataItem
        Get
            Return Me._settings.ScaleBackgroundWithDrawing
        End Get
    End Property
    Public Sub New(diagramDataIn As DiagramNodes.DiagramContext, xsettings As BendContracts.IViewerSettings)
        Me._settings = Nothing
        Me._settings = xsettings
        Return
    End Sub
End Class
End Namespace
