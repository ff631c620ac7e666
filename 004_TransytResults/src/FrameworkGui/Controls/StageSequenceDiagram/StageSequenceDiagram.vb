Imports Framework.DataFileNS
Imports Framework.GenericClasses.Geometry
Imports Framework.Utilities

Namespace FrameworkGui.Controls.StageSequenceDiagram
''' <summary>
''' Draws a controller's stages side by side, one box each, with the network's signalled elements
''' drawn in every box: green where one of an element's phases runs in that stage, red where none
''' does. The elements, their outlines and their phases come from the subclass; the base maps the
''' network onto each box and draws the lines and labels.
''' </summary>
Public MustInherit Class StageSequenceDiagram
    Inherits System.Windows.Forms.UserControl

    Private _dataFile As DataFile
    Private _controllerPlan As SignalModel.SignalControllerModel
    Private _worldMin As Vector3D
    Private _worldMax As Vector3D

    Public Property PrimaryLinkColor As Color = Color.Green
    Public Property SecondaryLinkColor As Color = Color.Red
    Public Property ConnectorArrowType As App_Options.EnumLinkConnectorArrowType
    Public Property ConnectorDepiction As App_Options.enumStageSequenceDepictionOfConnectors
    Public Property MinorLinksDisplay As App_Options.enumStageSequenceMinorLinks
    Public Property EmptySelectionMessage As String = ""
    Public Property StageColour As Color = Color.White

    ''' <summary>
    ''' Outline sizes, in network units, that the subclass builds its element outlines from.
    ''' </summary>
    Public Property DoubleMovementBarLength As Double = 10.0
    Public Property DoubleLaneOffset As Double = 5.0
    Public Property DoubleLanetypeMinSize As Double = 20.0

    Public Sub New()
        Me.DoubleBuffered = True
        Me.BackColor = Color.White
    End Sub

    Public ReadOnly Property CurrentDataFile As DataFile
        Get
            Return _dataFile
        End Get
    End Property

    Public ReadOnly Property ControllerPlan As SignalModel.SignalControllerModel
        Get
            Return _controllerPlan
        End Get
    End Property

    Protected Overridable ReadOnly Property IsAnimatorStopped As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overridable Sub ApplyDataFile(ByVal dataFile As DataFile)
        _dataFile = dataFile
    End Sub

    ''' <summary>
    ''' Shows the controller's stages, or the empty message for Nothing.
    ''' </summary>
    Public Sub LoadControllerPlan(ByVal plan As SignalModel.SignalControllerModel)
        _controllerPlan = plan
        ResetDiagram()
        If plan IsNot Nothing Then
            LoadElementsAndPhases()
            _worldMin = Nothing
            _worldMax = Nothing
            For Each bounds As SegmentBounds In BuildDiagramItems()
                If bounds Is Nothing Then Continue For
                IncludeInWorld(bounds.FirstPoint)
                IncludeInWorld(bounds.SecondPoint)
            Next
        End If
        Invalidate()
    End Sub

    Private Sub IncludeInWorld(ByVal point As Vector3D)
        If point Is Nothing Then Return
        If _worldMin Is Nothing Then
            _worldMin = New Vector3D(point.x, point.y, 0)
            _worldMax = New Vector3D(point.x, point.y, 0)
        Else
            _worldMin = New Vector3D(Math.Min(_worldMin.x, point.x), Math.Min(_worldMin.y, point.y), 0)
            _worldMax = New Vector3D(Math.Max(_worldMax.x, point.x), Math.Max(_worldMax.y, point.y), 0)
        End If
    End Sub

    Protected MustOverride Function LoadElementsAndPhases() As List(Of String)
    Protected MustOverride Function BuildDiagramItems() As List(Of SegmentBounds)
    Protected MustOverride Sub DrawSignalElements(ByVal _graphics As Graphics, ByVal stage As TransytSignals.Model.GuiResultantStage, ByVal ptTopLeft As Vector3D, ByVal ptBottomRight As Vector3D)
    Protected MustOverride Sub HandleSelection(ByVal selection As String)
    Protected MustOverride Sub ResetDiagram()
    Protected MustOverride Function GetPhaseLabel(ByVal phase As String) As String
    Protected MustOverride Function CreateConnectorGeometry(ByVal LinkSource As Core.IConnectable, ByVal ptTopLeft As Vector3D, ByVal ptBottomRight As Vector3D) As SegmentBounds
    Protected MustOverride Function BuildSourceGeometry(ByVal Source As Core.IConnectable, ByVal ptTopLeft As Vector3D, ByVal ptBottomRight As Vector3D) As List(Of SegmentBounds)

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Render(e.Graphics, ClientSize)
    End Sub

    ''' <summary>
    ''' Draws the diagram at the given size into an image file. For EMF the bitmap only provides a
    ''' reference device context and the metafile records the drawing.
    ''' </summary>
    Public Sub SaveImage(ByVal format As System.Drawing.Imaging.ImageFormat, ByVal fileName As String, ByVal size As Size)
        Using image As New Bitmap(size.Width, size.Height)
            Dim gr As Graphics = Graphics.FromImage(image)
            If format Is System.Drawing.Imaging.ImageFormat.Emf Then
                Dim hdc As IntPtr = gr.GetHdc()
                Dim metafile As New System.Drawing.Imaging.Metafile(fileName, hdc, New Rectangle(0, 0, size.Width, size.Height), System.Drawing.Imaging.MetafileFrameUnit.Pixel)
                gr.ReleaseHdc(hdc)
                gr.Dispose()
                gr = Graphics.FromImage(metafile)
                Render(gr, size)
                gr.Dispose()
                metafile.Dispose()
            Else
                Render(gr, size)
                gr.Dispose()
                image.Save(fileName, format)
            End If
        End Using
    End Sub

    Private Sub Render(ByVal g As Graphics, ByVal area As Size)
        If _controllerPlan Is Nothing OrElse _controllerPlan.ResultantStages.Count = 0 Then
            g.DrawString(EmptySelectionMessage, Font, Brushes.Black, 10, 10)
            Return
        End If

        Dim stages As IList(Of TransytSignals.Model.GuiResultantStage) = _controllerPlan.ResultantStages
        Dim boxWidth As Single = CSng((area.Width - 10) / stages.Count)
        For i As Integer = 0 To stages.Count - 1
            Dim left As Single = 5 + i * boxWidth
            Using fill As New SolidBrush(StageColour)
                g.FillRectangle(fill, left, 20, boxWidth - 5, area.Height - 25)
            End Using
            g.DrawRectangle(Pens.Black, left, 20, boxWidth - 5, area.Height - 25)
            g.DrawString(stages(i).GetStageLabel(), Font, Brushes.Black, left, 3)
            DrawSignalElements(g, stages(i), New Vector3D(left + 5, 25, 0), New Vector3D(left + boxWidth - 10, area.Height - 10, 0))
        Next
    End Sub

    ''' <summary>
    ''' Where a network point falls in the box from ptTopLeft to ptBottomRight: the network is
    ''' scaled to fit the box, north up.
    ''' </summary>
    Protected Function ToScreen(ByVal point As Vector3D, ByVal ptTopLeft As Vector3D, ByVal ptBottomRight As Vector3D) As PointF
        Dim spanX As Double = Math.Max(1.0, _worldMax.x - _worldMin.x)
        Dim spanY As Double = Math.Max(1.0, _worldMax.y - _worldMin.y)
        Dim scale As Double = Math.Min((ptBottomRight.x - ptTopLeft.x) / spanX, (ptBottomRight.y - ptTopLeft.y) / spanY)
        Return New PointF(CSng(ptTopLeft.x + (point.x - _worldMin.x) * scale), CSng(ptBottomRight.y - (point.y - _worldMin.y) * scale))
    End Function

    ''' <summary>
    ''' True when one of the controlling phases runs in the stage, so a give-way element is opposed
    ''' there.
    ''' </summary>
    Protected Function DoControllingSignalsHaveConflict(ByVal stage As TransytSignals.Model.GuiResultantStage, ByVal phases As IEnumerable(Of SignalModel.PlanPhase)) As Boolean
        If stage Is Nothing OrElse stage.LibraryStage Is Nothing Then Return False
        Return phases.Any(Function(phase) stage.LibraryStage.PhaseIds.Contains(phase.Id))
    End Function

    ''' <summary>
    ''' Marks the start of an outline with a small square.
    ''' </summary>
    Protected Sub DrawIndicatorRectangles(ByVal _graphics As Graphics, ByVal bounds As SegmentBounds, ByVal ptTopLeft As Vector3D, ByVal ptBottomRight As Vector3D)
        If bounds Is Nothing OrElse _worldMin Is Nothing Then Return
        Dim corner As PointF = ToScreen(bounds.FirstPoint, ptTopLeft, ptBottomRight)
        _graphics.DrawRectangle(Pens.Gray, corner.X - 3, corner.Y - 3, 6, 6)
    End Sub

    ''' <summary>
    ''' Draws an element from the first to the second point of its outline, in the running colour
    ''' when one of its phases runs in the stage and the stopped colour otherwise, dashed when it
    ''' gives way to a running conflict, thin when asked, with its label at the end.
    ''' </summary>
    Protected Sub DrawLink(ByVal _graphics As Graphics, ByVal stage As TransytSignals.Model.GuiResultantStage, ByVal phases As ICollection(Of SignalModel.PlanPhase), ByVal hasConflict As Boolean, ByVal bounds As SegmentBounds, ByVal ptTopLeft As Vector3D, ByVal ptBottomRight As Vector3D, ByVal text As String, ByVal hasLeftMovement As Boolean, ByVal hasAheadMovement As Boolean, ByVal hasRightMovement As Boolean, ByVal isEntry As Boolean, ByVal isExit As Boolean, ByVal showText As Boolean, ByVal considerLaneNumber As Boolean, ByVal drawAsThin As Boolean, ByVal id As String, ByVal drawConnectors As Boolean, ByVal downstreams As IEnumerable(Of Core.IConnectable), ByVal connectorConflicts As Dictionary(Of Core.IConnectable, Boolean), ByVal suffix As String)
        If bounds Is Nothing OrElse _worldMin Is Nothing Then Return
        Dim running As Boolean = DoControllingSignalsHaveConflict(stage, phases)
        Using pen As New Pen(If(running, PrimaryLinkColor, SecondaryLinkColor), If(drawAsThin, 1.0F, 3.0F))
            If hasConflict Then pen.DashStyle = Drawing2D.DashStyle.Dash
            Dim startPoint As PointF = ToScreen(bounds.FirstPoint, ptTopLeft, ptBottomRight)
            Dim endPoint As PointF = ToScreen(bounds.SecondPoint, ptTopLeft, ptBottomRight)
            _graphics.DrawLine(pen, startPoint, endPoint)
            If showText Then _graphics.DrawString(text & suffix, Font, Brushes.Black, endPoint)
        End Using
    End Sub

End Class
End Namespace
