' Draws a signal controller stream in the network diagram and lets the user pick, drag and
' right-click it. The constructor registers one hit circle and, when the model controller has a
' timing wheel, builds a child TimingWheelView. UpdateCollisionBounds keeps the circle on the
' controller's position, the 2D display list draws the square and ID label, and the overlay passes
' add the selection ring and the wheel. A drag moves the controller and, with the same pick
' inputs, its wheel. ClearReferences disposes the wheel before the view lets go of its parent and
' view data.
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports App.Interaction
Imports App.SignalDefaults
Imports App.Utilities
Imports AppGlobals
Imports ArrowStyling
Imports AuditTrail
Imports DiagramRendering
Imports Localisation
Imports TransytDiagram

Namespace App.Views
''' <summary>
''' View of one signal controller stream: a square symbol at the controller's position and, when
''' shown, its timing wheel. Dragging the symbol moves the controller and its wheel.
''' </summary>
Public Class ControllerStreamView
    Inherits ViewObjectBase

    ''' <summary>
    ''' Half the side of the drawn square in diagram units; the hit circle uses it as its radius and
    ''' the selection ring is scaled from it.
    ''' </summary>
    Private Const SymbolHalfSize As Double = 2.5

    Private _parentWorld As NetworkViewModel
    Private _netconDataTransyt As TransytNetconView
    Private _timingWheel As TimingWheelView
    ''' <summary>
    ''' Registered with the collision object once in the constructor and then moved in place by
    ''' UpdateCollisionBounds, so the same instance must stay.
    ''' </summary>
    Private ReadOnly _hitCircle As New BoundingCircle

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentWorld
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Public ReadOnly Property SignalController As SignalControllerNode
        Get
            Return DirectCast(_diagramObject, SignalControllerNode)
        End Get
    End Property

    ''' <summary>
    ''' The controller's timing wheel, or Nothing when the controller has none.
    ''' </summary>
    Public ReadOnly Property TimingWheel As TimingWheelView
        Get
            Return _timingWheel
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList2D As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList3D As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As NetworkViewModel, ByVal controllerIn As SignalControllerNode)
        MyBase.New(netconDataIn, controllerIn)
        _parentWorld = parentIn
        _netconDataTransyt = netconDataIn
        CollisionObject.AddShape(_hitCircle)
        ' The wheel view exists only if the model controller had a wheel at construction; every
        ' later use checks _timingWheel for Nothing.
        If controllerIn.TimingWheel IsNot Nothing Then
            _timingWheel = New TimingWheelView(netconDataIn, Me, controllerIn.TimingWheel)
        End If
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        ' The wheel is disposed here because this view created it; the fields are cleared
        ' afterwards so this view no longer holds the parent or view data.
        If _timingWheel IsNot Nothing Then
            _timingWheel.Dispose()
        End If
        _timingWheel = Nothing
        _parentWorld = Nothing
        _netconDataTransyt = Nothing
    End Sub

    ''' <summary>
    ''' The colour a signal state is drawn in: green, amber (also for red-amber, and for the start
    ''' of a green when the starting amber is displayed), red; Nothing for an unknown state.
    ''' </summary>
    Public Shared Function GetStatusColour(ByVal state As Status?, ByVal settings As TransytResults.ModelResultsSettings) As Colour
        ' With no state the caller gets Nothing rather than a colour. For GoingFromRedToGreen, a
        ' Nothing settings object gives the red colour, the same as when DisplayStartingAmberTime
        ' is off.
        If Not state.HasValue Then
            Return Nothing
        End If
        Select Case state.Value
            Case Status.Green
                Return GlobalSettings.DefaultColorOne
            Case Status.Amber, Status.FlashingAmber, Status.RedAmber
                Return GlobalSettings.DefaultColorFive
            Case Status.GoingFromRedToGreen
                If settings IsNot Nothing AndAlso settings.DisplayStartingAmberTime.Value Then
                    Return GlobalSettings.DefaultColorFive
                End If
                Return GlobalSettings.DefaultColorThree
            Case Status.Red
                Return GlobalSettings.DefaultColorThree
            Case Else
                Return Nothing
        End Select
    End Function

    Protected Overrides Sub UpdateCollisionBounds()
        ' The circle's radius equals the square's half-size, so it is inscribed in the drawn
        ' square; RecalculateBounds must follow because the shape was changed in place.
        _hitCircle.sphereCenter = SignalController.Position.Value
        _hitCircle.Radius = SymbolHalfSize
        CollisionObject.RecalculateBounds()
    End Sub

    Protected Overrides Sub DrawDisplayList2D()
        Dim foreColour As Colour = _netconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        Dim fillColour As New Colour(Color.LightGray)
        ' When the item has state 1, both outline and fill are blended with white, so the symbol
        ' is drawn faded.
        If HasState(1, Nothing) Then
            foreColour = foreColour.BlendWithWhite()
            fillColour = fillColour.BlendWithWhite()
        End If
        NodeSymbolRenderer.DrawSquare(SignalController.Position.Value, SymbolHalfSize, fillColour, foreColour)
        NodeSymbolRenderer.DrawLabel(NetconData, SignalController.Position.Value, SignalController.ID, SymbolHalfSize, foreColour)
    End Sub

    Protected Overrides Sub DrawOverlay()
        If HasState(0, Nothing) Then
            ' The ring's radius arguments are 1.4 times the half-size and one unit more: 3.5 and
            ' 4.5 for a half-size of 2.5.
            BendArrowRenderer.DrawRingStrip(SignalController.Position.Value, SelectionColour, SymbolHalfSize * 1.4, SymbolHalfSize * 1.4 + 1, 0, NetconData.Camera)
        End If
        ' The wheel is drawn only while the controller's ShowTimingWheel setting is on;
        ' DrawOverlay3D below rebuilds its graphics under the same test.
        If _timingWheel IsNot Nothing AndAlso SignalController.XDataNodeItemControllerStream.TimingWheel.ShowTimingWheel.Value Then
            _timingWheel.Render()
        End If
    End Sub

    Protected Overrides Sub DrawOverlay3D()
        If _timingWheel IsNot Nothing AndAlso SignalController.XDataNodeItemControllerStream.TimingWheel.ShowTimingWheel.Value Then
            _timingWheel.ReconstructGraphics()
        End If
    End Sub

    ''' <summary>
    ''' The controller moves with its timing wheel.
    ''' </summary>
    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Dim moves As List(Of MoveRequest) = NodeSymbolRenderer.GetPointMove(Me, SignalController.Position, forceMove, startInput, endInput)
        ' GetPointMove gives an empty list unless this view was hit-selected or forced, so the
        ' wheel is added only when the controller itself moves. Its request is forced because the
        ' wheel was not the item picked, and it gets the same start and end inputs, so both shift
        ' by the same offset.
        If moves.Count > 0 AndAlso _timingWheel IsNot Nothing Then
            moves.AddRange(_timingWheel.GetDragItems(True, startInput, endInput))
        End If
        Return moves
    End Function

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)
        EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Controller Stream Move"), "", EnumEventType.None)
    End Sub

    Public Overrides Sub OnMouseUp(ByVal previousInput As PickInput, ByVal currentInput As PickInput)
        If currentInput.Button = MouseButtons.Right AndAlso HitSelected Then
            Dim form As TRANSYTNetcon.Netcon.frmNetcon = DirectCast(NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)
            ' The copy and delete items name the controller, and Show Timing Wheel (checked on
            ' click) starts from the controller's own setting.
            form.mnuAddCopySignalController.Text = String.Format(Translator.Translate("Add copy of Controller Stream {0}"), SignalController.ID)
            form.mnuDeleteSignalController.Text = String.Format(Translator.Translate("Delete Controller Stream {0}"), SignalController.ID)
            form.mnuShowTimingWheel.Checked = SignalController.XDataNodeItemControllerStream.TimingWheel.ShowTimingWheel.Value
            ' Stores this view on the menu's Tag, where code handling the menu items can reach the
            ' controller the menu was opened for.
            form.ctxSignalController.Tag = Me
            NetconData.ContextMenu.SetPendingContextMenu(form.ctxSignalController)
        End If
    End Sub

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' Three lines: the bold ID line, then the phase and stage counts from the controller's
        ' model data.
        Return String.Format(Translator.Translate("<b>Controller Stream {0}"), SignalController.ID) & vbNewLine &
            String.Format(Translator.Translate("Number of Phases: {0}"), SignalController.XDataNodeItemControllerStream.Phases.Phases.Count) & vbNewLine &
            String.Format(Translator.Translate("Number of Stages: {0}"), SignalController.XDataNodeItemControllerStream.Stages.Stages.Count)
    End Function

End Class
End Namespace
