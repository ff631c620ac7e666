' Contracts for a drawn scene. IScene groups label, window, background, model, view and flythrough
' lists with compass, viewer and scale settings. Each list interface wraps a single schema
' enumerable of its item type, and labels, windows, backgrounds and models also inherit IHasIndex.
' Geometry is carried as MetaVector start/end pairs and colours as ColourDataItem, scale settings
' reuse IBendList, and views use the framework's IFrameworkView.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types
Imports Framework.DataModel

Namespace BendContracts

    Public Interface IScene
        Inherits IModelObject

        ReadOnly Property Labels As ILabelList
        ReadOnly Property Windows As IWindowList
        ReadOnly Property Backgrounds As IBackgroundList
        ReadOnly Property Models As IModelList
        ReadOnly Property Compass As ICompass
        ReadOnly Property Settings As IViewerSettings
        ReadOnly Property Scale As IScaleSettings
        ReadOnly Property Views As IViewList
        ReadOnly Property Flythroughs As IFlythroughList
    End Interface

    ''' <summary>
    ''' List wrapper for labels that holds only the enumerable.
    ''' </summary>
    Public Interface ILabelList
        Inherits IModelObject

        ReadOnly Property Label As ISchemaEnumerable(Of ILabel)
    End Interface

    ''' <summary>
    ''' A label is a described segment from Start to End, and End is bracketed because it is a VB
    ''' keyword.
    ''' </summary>
    Public Interface ILabel
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Description As MetaString
        ReadOnly Property Start As MetaVector
        ReadOnly Property [End] As MetaVector
    End Interface

    Public Interface IWindowList
        Inherits IModelObject

        ReadOnly Property Window As ISchemaEnumerable(Of IWindow)
    End Interface

    ''' <summary>
    ''' Per-window grid options: grid visibility, integer spacing and a snap flag.
    ''' </summary>
    Public Interface IWindow
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Name As MetaString
        ReadOnly Property ShowGrid As BoolDataItem
        ReadOnly Property GridSpacing As IntNode
        ReadOnly Property GridSnap As BoolDataItem
    End Interface

    Public Interface IBackgroundList
        Inherits IModelObject

        ReadOnly Property Background As ISchemaEnumerable(Of IBackground)
    End Interface

    ''' <summary>
    ''' Background placed by Start/End vectors, with separate width and height doubles, an image
    ''' string and a fill colour.
    ''' </summary>
    Public Interface IBackground
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Description As MetaString
        ReadOnly Property Image As MetaString
        ReadOnly Property Start As MetaVector
        ReadOnly Property [End] As MetaVector
        ReadOnly Property width As DoubleField
        ReadOnly Property height As DoubleField
        ReadOnly Property BackgroundColour As ColourDataItem
    End Interface

    Public Interface IModelList
        Inherits IModelObject

        ReadOnly Property Model As ISchemaEnumerable(Of IModel)
    End Interface

    ''' <summary>
    ''' Like IBackground, but it adds a Filename string and has no width, height or colour.
    ''' </summary>
    Public Interface IModel
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Description As MetaString
        ReadOnly Property Image As MetaString
        ReadOnly Property Start As MetaVector
        ReadOnly Property [End] As MetaVector
        ReadOnly Property Filename As MetaString
    End Interface

    ''' <summary>
    ''' Compass defined by a Center vector and a Top vector, with a visibility flag.
    ''' </summary>
    Public Interface ICompass
        Inherits IModelObject

        ReadOnly Property Visible As BoolDataItem
        ReadOnly Property Center As MetaVector
        ReadOnly Property Top As MetaVector
    End Interface

    ''' <summary>
    ''' Viewer display options, where the overlay boxes are a nested object rather than flat fields.
    ''' </summary>
    Public Interface IViewerSettings
        Inherits IModelObject

        ReadOnly Property OverlayBoxes As IOverlayBoxes
        ReadOnly Property BackgroundColour As ColourDataItem
        ReadOnly Property ForegroundColour As ColourDataItem
        ReadOnly Property Grid As BoolDataItem
        ReadOnly Property Key As BoolDataItem
        ReadOnly Property Tooltips As BoolDataItem
        ReadOnly Property Show3DModels As BoolDataItem
        ReadOnly Property BackgroundStyle As BackgroundStyle
        ReadOnly Property ScaleBackgroundWithDrawing As BoolDataItem
    End Interface

    ''' <summary>
    ''' Overlay box parameters: alpha, width and a power scaler as doubles, plus a root colour.
    ''' </summary>
    Public Interface IOverlayBoxes
        Inherits IModelObject

        ReadOnly Property OverlayBoxAlpha As DoubleField
        ReadOnly Property OverlayBoxWidth As DoubleField
        ReadOnly Property OverlayBoxPowScaler As DoubleField
        ReadOnly Property OverlayBoxRootColour As ColourDataItem
    End Interface

    ''' <summary>
    ''' Scale settings hold their own IBendList, separate from the IBendCollection used for link
    ''' geometry.
    ''' </summary>
    Public Interface IScaleSettings
        Inherits IModelObject

        ReadOnly Property BendsScale As IBendList
        ReadOnly Property Scale As DoubleField
        ReadOnly Property ScaleShow As BoolDataItem
    End Interface

    Public Interface IViewList
        Inherits IModelObject

        ReadOnly Property View As ISchemaEnumerable(Of Framework.FrameworkData.IFrameworkView)
    End Interface

    Public Interface IFlythroughList
        Inherits IModelObject

        ReadOnly Property FlyThrough As ISchemaEnumerable(Of IFlythrough)
    End Interface

    ''' <summary>
    ''' A flythrough keeps its points as one string and its frame count as an integer node, and
    ''' unlike the other items it does not inherit IHasIndex.
    ''' </summary>
    Public Interface IFlythrough
        Inherits IModelObject

        ReadOnly Property Name As Framework.DataModel.Types.MetaString
        ReadOnly Property Points As Framework.DataModel.Types.MetaString
        ReadOnly Property TotalFrames As DataTypes.IntNode

    End Interface

End Namespace
