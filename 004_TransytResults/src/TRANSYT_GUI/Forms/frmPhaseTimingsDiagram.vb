' Draws one controller stream's phase timings, one row per phase: a red bar across the whole
' cycle, overlaid with a green bar for each green period. OnRefreshData resolves the stream
' through the padlock, updates the title and invalidates the picture box. OnDiagramPaint then
' draws from the stored _controllerStream, so each paint shows the stream from the last refresh. A
' padlock state change reruns that refresh.
Imports Framework.DataFileNS
Imports ActiveDataNavigation
Imports App.Base
Imports App.FileLoading
Imports Localisation

Namespace TRANSYT_GUI.Forms
''' <summary>
''' The phases of the selected controller stream, one row each, with their green periods drawn as
''' bars across the cycle.
''' </summary>
Partial Public Class frmPhaseTimingsDiagram
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    ''' <summary>
    ''' Vertical pitch of each phase row. Bars are RowHeight - 10 = 14 px tall and start 4 px below
    ''' the row top.
    ''' </summary>
    Private Const RowHeight As Integer = 24
    ''' <summary>
    ''' Left margin in pixels reserved for the phase ID text. All bars start at this x.
    ''' </summary>
    Private Const LabelWidth As Integer = 80

    Private _controllerStream As ActiveElement

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, Nothing)
        Me.OnRefresh(True, Me)
    End Sub

    Private Sub InitializeComponent()
        Me.padlockControllerStream = New PadlockControls.PadlockControl()
        Me.pnlDiagram = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        Me.padlockControllerStream.Dock = System.Windows.Forms.DockStyle.Top
        Me.padlockControllerStream.Name = "padlockControllerStream"
        Me.padlockControllerStream.Size = New System.Drawing.Size(600, 32)
        Me.pnlDiagram.BackColor = System.Drawing.Color.White
        Me.pnlDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDiagram.Name = "pnlDiagram"
        Me.ClientSize = New System.Drawing.Size(600, 360)
        Me.Controls.Add(Me.pnlDiagram)
        Me.Controls.Add(Me.padlockControllerStream)
        Me.Controls.SetChildIndex(Me.pnlDiagram, 0)
        Me.Name = "frmPhaseTimingsDiagram"
        Me.Text = "Phase Timings Diagram"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents padlockControllerStream As PadlockControls.PadlockControl
    Friend WithEvents pnlDiagram As System.Windows.Forms.PictureBox

    Protected Overrides Sub OnRefreshData()
        _controllerStream = UtilityRegistry.UtilSelection.ResolveSelection(dataFile, _controllerStream, padlockControllerStream, New List(Of DataItemKind) From {DataItemKind.ControllerStream})
        If _controllerStream Is Nothing Then
            Me.Text = Translator.Translate("Phase Timings Diagram - No Current Controller Stream")
        Else
            Me.Text = String.Format(Translator.Translate("Phase Timings Diagram - Controller Stream {0}"), DirectCast(_controllerStream.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream).Name.Value)
        End If
        pnlDiagram.Invalidate()
    End Sub

    ''' <summary>
    ''' Each phase gets a row labelled with its ID; each green period is a green bar from its start
    ''' to its end, wrapping past the end of the cycle.
    ''' </summary>
    Private Sub OnDiagramPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlDiagram.Paint
        If _controllerStream Is Nothing Then Return
        Dim controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = DirectCast(_controllerStream.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
        ' Clamped to at least 1 so the Mod and the scale division below never use zero.
        Dim cycleTime As Integer = Math.Max(1, controllerStream.CycleTime.Value)
        ' Bars span the panel width minus the label margin and a 10 px right gap, at least 1 px.
        ' For example, width 600 gives 510 px, and a 90 s cycle gives a scale of about 5.67 px per
        ' second.
        Dim barWidth As Integer = Math.Max(1, pnlDiagram.ClientSize.Width - LabelWidth - 10)
        Dim scale As Double = barWidth / cycleTime

        Dim row As Integer = 0
        For Each phase As TRANSYTDataModel.TRANSYTData.SignalPhase In controllerStream.Phases.Phases
            Dim top As Integer = 10 + row * RowHeight
            e.Graphics.DrawString(phase.UniqueID.Value, Me.Font, System.Drawing.Brushes.Black, 5, top)
            e.Graphics.FillRectangle(System.Drawing.Brushes.Red, LabelWidth, top + 4, barWidth, RowHeight - 10)
            For Each green As TRANSYTDataModel.TRANSYTData.GreenPeriod In phase.GreenPeriods.GreenPeriods
                ' Both times are reduced modulo the cycle, and an end below the start marks a
                ' wrap. For example, with a cycle of 90, start 80 and end 100 become 80 and 10.
                ' The block below draws 80..90, then the start is reset to 0.
                Dim startTime As Integer = green.StartTime.Value Mod cycleTime
                Dim endTime As Integer = green.EndTime.Value Mod cycleTime
                If endTime < startTime Then
                    e.Graphics.FillRectangle(System.Drawing.Brushes.LimeGreen, CSng(LabelWidth + startTime * scale), top + 4, CSng((cycleTime - startTime) * scale), RowHeight - 10)
                    startTime = 0
                End If
                ' For a period that does not wrap, this is its only bar. For a wrapping period, it
                ' is the part from the cycle start to the end.
                e.Graphics.FillRectangle(System.Drawing.Brushes.LimeGreen, CSng(LabelWidth + startTime * scale), top + 4, CSng((endTime - startTime) * scale), RowHeight - 10)
            Next
            row += 1
        Next
    End Sub

    Private Sub OnPadlockStateChanged() Handles padlockControllerStream.StateChanged
        OnRefreshData()
    End Sub

    Public Overrides ReadOnly Property PadLocked As Boolean
        Get
            Return padlockControllerStream.Locked
        End Get
    End Property

End Class
End Namespace
