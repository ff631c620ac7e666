' Builds an animation panel for one data file. The shared clock control sits on top, followed by
' one CycletimeAnimator slider for each distinct controller-stream cycle time in the current time
' segment's signal input. Heartbeat ticks and displayed-parameter changes both redraw the clock
' control and every slider through RefreshDisplays. Closing the window switches the file's
' animator off unless a simulation window for the file is still open.
Imports Framework.DataFileNS
Imports TRANSYT.DataFileNS

Namespace TRANSYT_GUI.Forms
''' <summary>
''' Plays the file's animation: the clock controls (speed, start, stop, time) and, for each cycle
''' time in the last run's signals, a slider over one cycle naming the controller streams that use
''' it.
''' </summary>
Friend Class frmAnimationControl
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private animationControl As LaneSimulationUi.cntLaneSimulationAnimationControlTRANSYT
    Private ReadOnly cycletimeAnimators As New List(Of CycletimeAnimator)

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(500, 200)
        SetTitle(Localisation.Translator.Translate("Animation Control"))
        Dim layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
        animationControl = New LaneSimulationUi.cntLaneSimulationAnimationControlTRANSYT With {.Width = 470, .Height = 80}
        animationControl.Initialize(dataFileIn, Me.Animator)
        layout.Controls.Add(animationControl)

        Dim file As DataFileTransyt = CType(dataFileIn, DataFileTransyt)
        Dim network As App.NetworkSimulation.INetwork = file(file.TimeSegmentManager.CurrentTimeSegment)
        If network IsNot Nothing AndAlso network.InputData.signals IsNot Nothing Then
            ' Streams are grouped by cycle time, shortest first. For example, cycle times 60, 90
            ' and 60 on streams 1, 2 and 3 give a 60 group holding 1 and 3, then a 90 group
            ' holding 2.
            Dim cycles = network.InputData.signals.ControllerStreams.GroupBy(Function(pair) pair.Value.CycleTime).OrderBy(Function(group) group.Key).ToList()
            ' Max throws on an empty sequence, so an empty grouping falls back to 1; in the
            ' example above, longest is 90.
            Dim longest As Integer = If(cycles.Count = 0, 1, cycles.Max(Function(group) group.Key))
            For Each cycle In cycles
                Dim animator As New CycletimeAnimator With {.Width = 470}
                ' Every slider gets the same longest cycle alongside its own, plus a label of its
                ' stream keys joined with commas, such as "1, 3".
                animator.Attach(file, cycle.Key, longest, String.Join(", ", cycle.Select(Function(pair) pair.Key)))
                animator.RefreshDisplay()
                cycletimeAnimators.Add(animator)
                layout.Controls.Add(animator)
            Next
        End If
        Me.Controls.Add(layout)
    End Sub

    Public Overrides Sub OnHeartbeatTimeChanged()
        RefreshDisplays()
    End Sub

    Public Overrides Sub OnDisplayedParameterChanged()
        RefreshDisplays()
    End Sub

    Private Sub RefreshDisplays()
        animationControl.RefreshDisplay()
        For Each animator As CycletimeAnimator In cycletimeAnimators
            animator.RefreshDisplay()
        Next
    End Sub

    ''' <summary>
    ''' The animation stops when the last window using it closes.
    ''' </summary>
    Private Sub frmAnimationControl_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If FrameworkGui.Forms.frmTemplateMDIChild.FindOpenForm(dataFile, GetType(TRANSYT_GUI.Forms.frmSimulation)) Is Nothing Then
            CType(dataFile, DataFileTransyt).AnimatorTRANSYT.Active = False
        End If
    End Sub

    Protected Overrides Sub OnRelease()
        MyBase.OnRelease()
        animationControl.Dispose()
    End Sub

End Class
End Namespace
