Imports TransytAnalysis

Namespace LaneSimulationUi
Partial Friend Class cntLaneSimulationAnimationControlTRANSYT

    'vars for preventing recursive updates
    Private m_updatingTimeBar As Boolean = False 'set while the display updates the time bar
    ''' <summary>
    ''' m_updatingTimeBar is set while RefreshDisplay writes the time bar, so SetTimeFromSlider
    ''' ignores that write. m_changingTime is set while a new time is pushed, so RefreshDisplay
    ''' leaves the bar alone until it is done.
    ''' </summary>
    Private m_changingTime As Boolean = False 'used to prevent recursive time progress actions

    'vars for link to main data file 
    Private WithEvents _dataFile As Framework.DataFileNS.DataFile


    'vars for lane animator
    Private WithEvents _animator As Animation.SimulationClock
    ''' <summary>
    ''' Holds Nothing before Initialize and after Dispose, so every handler that uses it needs
    ''' Initialize to have run. The stored clock is converted to TransytSimulationClock on each
    ''' read.
    ''' </summary>
    Public ReadOnly Property TRANSYTAnimator() As TransytAnalysis.TransytSimulationClock
        Get
            Return _animator
        End Get
    End Property

    ''' <summary>
    ''' Caps the slider at the value for 250x speed: 20 * sqrt(250 * 200) = about 4472, replacing
    ''' the designer's 5000.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.sldSpeed.Maximum = SpeedToSliderValue(250)
    End Sub

    Public Sub Initialize(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal aAnimatorIn As Animation.SimulationClock)
        'assign values
        _dataFile = dataFileIn
        _animator = aAnimatorIn

        'turn animator on
        TRANSYTAnimator.Active = True
    End Sub

    ''' <summary>
    ''' Setting the WithEvents fields to Nothing unhooks their Handles events, so RefreshFileData no
    ''' longer reaches RefreshDisplay.
    ''' </summary>
    Public Overloads Sub Dispose()
        'release links to data file and animator
        _dataFile = Nothing
        _animator = Nothing
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Speed 0 maps to 0x. The clock is unpaused, then the time is rewound to the start of the
    ''' modelled period.
    ''' </summary>
    Private Sub cmdSpdST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpdST.Click 'Stop animation
        sldSpeed.Value = 0
        ApplySliderSpeed()
        tbTime.Value = 0
        SetTimeFromSlider()
    End Sub

    ''' <summary>
    ''' SpeedToSliderValue(1) = 20 * sqrt(200) = 282.8, rounded to 283, which reads back as about
    ''' 1.001x.
    ''' </summary>
    Private Sub cmdSpdP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpdP1.Click 'Real time animation
        sldSpeed.Value = SpeedToSliderValue(1)
        ApplySliderSpeed()
    End Sub

    ''' <summary>
    ''' Only raises the slider to the 10x value (894, about 9.99x), so a faster setting is kept.
    ''' </summary>
    Private Sub cmdSpdP2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpdP2.Click 'Set fast time animation, raising sldSpeed value to the minimum if it is below it
        If sldSpeed.Value <= SpeedToSliderValue(10) Then
            sldSpeed.Value = SpeedToSliderValue(10)
        End If
        ApplySliderSpeed()
    End Sub

    Private Sub chkPause_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPause.CheckedChanged 'Pause / resume animation
        Me.TRANSYTAnimator.CurrentTimePaused = chkPause.Checked
    End Sub


    Private Sub tbTime_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbTime.Scroll
        SetTimeFromSlider()
    End Sub

    ''' <summary>
    ''' Squared curve gives fine control at low speeds. For example, 2000 gives (100^2)/200 = 50x,
    ''' and 0 gives 0x.
    ''' </summary>
    Private Function SliderValueToSpeed(ByVal Speed As Integer) As Double
        'note: use the curve (slider/20)^2/200 to calibrate real animation speeds from slider values
        '[NB current max is about 250 real_time speed]
        Return ((Speed / 20) ^ 2) / 200
    End Function
    ''' <summary>
    ''' Rounds on return to Integer. For example, 250x gives 4472.
    ''' </summary>
    Private Function SpeedToSliderValue(ByVal realTimeSpeed As Double) As Integer
        'inverse of the above
        Return 20 * ((realTimeSpeed * 200) ^ 0.5)
    End Function
    ''' <summary>
    ''' Any speed change also resumes a paused clock.
    ''' </summary>
    Private Sub ApplySliderSpeed()
        'make the change
        Me.TRANSYTAnimator.CurrentTimeSpeed = SliderValueToSpeed(sldSpeed.Value)
        'ensure no pausing if animating in any way
        Me.TRANSYTAnimator.CurrentTimePaused = False
    End Sub
    ''' <summary>
    ''' Slider values are whole seconds into the modelled period.
    ''' </summary>
    Private Sub SetTimeFromSlider()
        'new time is set on change of value of time slider - convert the slider value (integer seconds into the modelled period) into the appropriate time object.
        If m_updatingTimeBar = False Then
            m_changingTime = True

            Dim newTimeSeconds As Integer = tbTime.Value
            Dim currentSeconds As Double = Me.TRANSYTAnimator.CurrentTimeInModelledPeriod.second
            Dim currentOffsetSeconds As Double = Me.TRANSYTAnimator.CurrentTimeInModelledPeriodOffset.second
            'ignore original starting point of net - allows animation to proceed past model predefined end point in time into arbitrary time frames
            Dim newTime As New Cpdm.Units.Duration(newTimeSeconds, Cpdm.Units.Kind.Seconds)
            Me.TRANSYTAnimator.CurrentTime = newTime

            m_changingTime = False
        End If
    End Sub

    ''' <summary>
    ''' Needs _dataFile with a current data set, as well as the animator.
    ''' </summary>
    Public Sub RefreshDisplay()
        'do when animator advances in time or while changing speed
        'update button
        chkPause.Checked = Me.TRANSYTAnimator.CurrentTimeState = Animation.SimulationClock.TimeState.Suspended

        'update animation speed
        sldSpeed.Value = SpeedToSliderValue(Me.TRANSYTAnimator.CurrentTimeSpeed)

        'update animation speed text
        If Me.TRANSYTAnimator.CurrentTimeState = Animation.SimulationClock.TimeState.Suspended Then
            ' The format string is translated before formatting, so translations must keep the {0}
            ' placeholder.
            lblAnimationSpeed.Text = String.Format(Txt("{0}x  [Paused]"), Format(Me.TRANSYTAnimator.CurrentTimeSpeed, "0.0"))
        Else
            lblAnimationSpeed.Text = String.Format(Txt("{0}x"), Format(Me.TRANSYTAnimator.CurrentTimeSpeed, "0.0"))
        End If

        'update time text
        Dim startProgramModelTime As Date = Me._dataFile.DemandSetManager.CurrentDataSet.StartTime.Value
        ' Clock text is the data set start plus seconds into the period. For example, 08:00:00 +
        ' 90 s shows 08:01:30.
        Dim programModelTime As System.DateTime = startProgramModelTime.AddSeconds(Me.TRANSYTAnimator.CurrentTimeInModelledPeriod.second)
        lblTime.Text = String.Format("{0:HH:mm:ss}", programModelTime)

        'update time bar
        If Not m_changingTime Then
            m_updatingTimeBar = True

            ' Maximum is set before Value so the new position falls inside the new range.
            tbTime.Minimum = 0
            tbTime.Maximum = Me.TRANSYTAnimator.ModelledPeriod.second
            tbTime.Value = Me.TRANSYTAnimator.CurrentTimeInModelledPeriod.second

            m_updatingTimeBar = False
        End If

    End Sub

    Private Sub sldSpeed_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sldSpeed.Scroll
        ApplySliderSpeed()
    End Sub

    Private Sub _dataFile_RefreshFileData(ByVal BatchEdit As Boolean, ByVal sender As Object) Handles _dataFile.RefreshFileData
        RefreshDisplay()
    End Sub

    Private Function Txt(ByVal text As String) As String
        Return Localisation.Translator.Translate(text)
    End Function

End Class
End Namespace
