' Base for the drawable form of a diagram sheet. The constructor builds one child overlay per
' sheet element (grid, compass, scale, each background and each label) and subscribes to the
' sheet's rebuild-and-recalculate event. ClearReferences removes that handler before disposing the
' children. Draw and Update are sealed and use the background-style option to decide which layers
' run and in what order, handing the subclass-specific part to DrawOverlay and UpdateOverlay.
Imports DiagramNodes

Namespace DiagramRendering
Public MustInherit Class WorldOverlay
    Inherits DiagramElement


    ''' <summary>
    ''' Field initialisers run right after MyBase.New and before the rest of the constructor, so
    ''' both this list and _backgrounds exist when the loops fill them.
    ''' </summary>
    Private _labels As List(Of NetconLabel) = New List(Of NetconLabel)()

#Region "ConstructorAndDispose"
    Protected Sub New(ByVal netconDataIn As NetconDataBase, ByVal worldIn As DiagramNodes.DiagramSheet)
        MyBase.New(netconDataIn, worldIn)
        _grid = New GridOverlay(netconDataIn, Me, Me.World.Grid)
        _compass = New NorthIndicator(netconDataIn, Me, Me.World.Compass)
        _scale = New NetconScale(netconDataIn, Me, worldIn.Scale)

        For Each backgroundNode In World.Backgrounds
            _backgrounds.Add(New BackgroundOverlay(netconDataIn, Me, backgroundNode))
        Next

        For Each labelNode In World.Labels
            _labels.Add(New NetconLabel(netconDataIn, Me, labelNode))
        Next
        AddHandler worldIn.RebuildAndRecalcEvent, AddressOf OnWorldRecalculated
    End Sub

    ''' <summary>
    ''' Every item is drawn from its diagram node on each frame, so a recalculated sheet (after an
    ''' option change, a reset or a move) only needs a new frame. The repaint is queued rather
    ''' than drawn at once, because the sheet raises this before its children are recalculated.
    ''' </summary>
    Private Sub OnWorldRecalculated()
        ' Nothing happens when no view or surface is attached.
        If NetconData.OpenGLView IsNot Nothing AndAlso NetconData.OpenGLView.OpenGLSurface IsNot Nothing Then
            NetconData.OpenGLView.OpenGLSurface.Invalidate()
        End If
    End Sub

    Protected Overrides Sub ClearReferences()
        ' The handler is detached first, so a later recalculation of the sheet no longer reaches
        ' this overlay once its children are disposed; afterwards Labels and Backgrounds return
        ' Nothing.
        If World IsNot Nothing Then
            RemoveHandler World.RebuildAndRecalcEvent, AddressOf OnWorldRecalculated
        End If
        For Each mLabel In Labels
            mLabel.Dispose()
        Next
        _labels = Nothing

        For Each mBackground In Backgrounds
            mBackground.Dispose()
        Next
        _backgrounds = Nothing

        If _grid IsNot Nothing Then _grid.Dispose()
        _grid = Nothing

        If _compass IsNot Nothing Then _compass.Dispose()
        _compass = Nothing

        If _scale IsNot Nothing Then _scale.Dispose()
        _scale = Nothing
    End Sub
#End Region

    Public ReadOnly Property World As DiagramSheet
        Get
            Return _diagramObject
        End Get
    End Property

    Private _grid As GridOverlay
    ''' <summary>
    ''' Gets the Grid associated with this View
    ''' </summary>
    Public ReadOnly Property Grid As GridOverlay
        Get
            Return _grid
        End Get
    End Property

    Private _compass As NorthIndicator
    ''' <summary>
    ''' Gets the Compass associated with this View
    ''' </summary>
    Public ReadOnly Property Compass As NorthIndicator
        Get
            Return _compass
        End Get
    End Property


    ''' <summary>
    ''' Gets the Labels
    ''' </summary>
    Public ReadOnly Property Labels As ICollection(Of NetconLabel)
        Get
            Return _labels
        End Get
    End Property

    Private _backgrounds As List(Of BackgroundOverlay) = New List(Of BackgroundOverlay)()
    ''' <summary>
    ''' Gets the Backgrounds
    ''' </summary>
    Public ReadOnly Property Backgrounds As ICollection(Of BackgroundOverlay)
        Get
            Return _backgrounds
        End Get

    End Property

    Private _scale As NetconScale

    Public ReadOnly Property Scale As NetconScale
        Get
            Return _scale
        End Get
    End Property

    Protected MustOverride Sub DrawOverlay()
    Protected MustOverride Sub UpdateOverlay()

    Protected NotOverridable Overrides Sub Draw()

        ' BackgroundOnly skips the base drawing and every diagram layer, DiagramOnly skips only
        ' the backgrounds, and any other style draws both. Layers are issued in the order base,
        ' backgrounds, grid, shapes, compass, labels, then the subclass overlay.
        If NetconData.GraphicsOptions.OptShowBackground <> BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundOnly Then
            MyBase.Draw()
        End If
        If NetconData.GraphicsOptions.OptShowBackground <> BendContracts.BackgroundStyle.BackgroundStyleValue.DiagramOnly Then
            For Each mBackground In Backgrounds
                mBackground.Render()
            Next
        End If

        If NetconData.GraphicsOptions.OptShowBackground <> BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundOnly Then
            ' Under a perspective camera the grid is hidden when at least one background exists;
            ' any other camera always shows it.
            If ((TypeOf NetconData.Camera Is Flythrough.PerspectiveCamera) = False) Or (Me.Backgrounds.Count = 0) Then
                Grid.Render()
            End If
            If NetconData.DiagramDataInternal.ShapesManager IsNot Nothing Then NetconData.DiagramDataInternal.ShapesManager.Draw()
            Compass.Render()
            For Each mLabel In Labels
                mLabel.Render()
            Next
            DrawOverlay()
        End If

    End Sub

    Protected NotOverridable Overrides Sub Update()
        ' The grid is rebuilt under every style, while the base update and the subclass update run
        ' only when diagram layers are shown.
        Grid.ReconstructGraphics()
        If NetconData.GraphicsOptions.OptShowBackground <> BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundOnly Then
            MyBase.Update()
        End If
        If NetconData.GraphicsOptions.OptShowBackground <> BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundOnly Then
            UpdateOverlay()
        End If
    End Sub

End Class
End Namespace
