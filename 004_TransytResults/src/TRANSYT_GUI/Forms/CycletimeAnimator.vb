' Keeps a time slider and two labels in step with a TRANSYT file's animator clock; Attach must run
' first, as the other methods read what it stores. Slider drags shift the animator time,
' RefreshDisplay copies it back, and two flags stop each direction echoing into the other.
Imports TRANSYT.DataFileNS
Imports Cpdm.Units

Namespace TRANSYT_GUI.Forms
Friend Class CycletimeAnimator
    Dim transytFile As DataFileTransyt
    ''' <summary>
    ''' True while RefreshDisplay writes the slider, so TimeFlow ignores that change.
    ''' </summary>
    Dim synchro As Boolean = False
    ''' <summary>
    ''' True while TimeFlow moves the animator, so RefreshDisplay leaves the slider alone.
    ''' </summary>
    Dim synchro_reentrancy As Boolean = False

    Dim cycletime As Integer = -1, controllerStreams As String = "?"

    Public Sub Attach(sourceFile As DataFileTransyt, cycletimeTRANSYT As Integer, animatorwidth As Integer, streams As String)
        Me.transytFile = sourceFile
        Me.cycletime = cycletimeTRANSYT
        Me.controllerStreams = streams

        Dim barWidth As Integer = trackBarTime.Width
        trackBarTime.Dock = DockStyle.Left
        ' Scales the slider to the cycle's share of the animator width: 200 wide, cycle 90, width
        ' 120 gives 150.
        trackBarTime.Width = CInt(barWidth * cycletimeTRANSYT / animatorwidth)
    End Sub

    Private Sub TimeFlow(sender As Object, e As EventArgs) Handles trackBarTime.Scroll
        TimeFlow()
    End Sub

    Private Sub TimeFlow()
        If synchro Then Exit Sub
        synchro_reentrancy = True

        Dim newvalue As Double = trackBarTime.Value
        Dim oldvalue As Double = transytFile.AnimatorTRANSYT.CurrentTime.second Mod cycletime
        Dim delta_t As Double = newvalue - oldvalue
        ' Backward wrap: cycle 90, old 0, new 89 gives -1, not +89.
        If newvalue = cycletime - 1 AndAlso oldvalue = 0 Then delta_t = -1

        With transytFile.AnimatorTRANSYT
            .CurrentTime += New Duration(delta_t, Kind.Seconds)
            Me.synchro_reentrancy = False
        End With
    End Sub

    Public Sub RefreshDisplay()
        Me.Label1.Text = String.Format(Localisation.Translator.Translate("{0}s / {1}s"), CStr(CInt(transytFile.AnimatorTRANSYT.CurrentTimeSignals(cycletime).second)), cycletime)
        Me.Label2.Text = String.Format(Localisation.Translator.Translate("Controller Streams: {0}"), Me.controllerStreams)
        If Me.Label2.Text.Length > 50 Then Me.Label2.Text = Me.Label2.Text.Substring(0, 47) & "..."

        If synchro_reentrancy = False Then
            synchro = True
            Me.trackBarTime.Minimum = 0
            Me.trackBarTime.Maximum = cycletime
            Me.trackBarTime.Value = CInt(transytFile.AnimatorTRANSYT.CurrentTimeSignals(cycletime).second)
            synchro = False
        End If
    End Sub

End Class
End Namespace
