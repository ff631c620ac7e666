' Records and replays camera flythroughs in an MDI child window, driven by the camera's
' FlythroughTick event. While recording, each tick stores the camera's position and look-at point
' in listOfFrames, merging runs of identical states into one entry with a repeat Count. Stopping a
' recording writes the list as one ';'-joined string into the data file's first flythrough.
' Playback reloads that string and steps through the entries on each tick. The Recording, Playback
' and Paused flags hold the mode, and RefreshControls turns them into button and panel states
' after every change.
Imports Framework.DataFileNS
Imports Flythrough

Namespace FlowOverlay
Friend Class frmNetconFlythroughs
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Declared WithEvents so that assigning the camera in the constructor also hooks up the
    ''' FlythroughTick handler below.
    ''' </summary>
    Private WithEvents _camera As CameraControllerBase

    Public Property Camera As CameraControllerBase
        Get
            Return _camera
        End Get
        Set(value As CameraControllerBase)
            _camera = value
        End Set
    End Property


    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal cameraIn As CameraControllerBase)
        MyBase.New(dataFileIn)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Localisation.Translator.TranslateFormAndComponents(Me, Me.components)

        ' Set after InitializeComponent and before RefreshControls, so the tick handler is wired
        ' to the passed camera once the form's controls exist.
        _camera = cameraIn
        Me.RefreshControls()
    End Sub


    Protected Overrides Sub OnRefresh(ByVal calculateFromSource As Boolean, ByVal sender As Object)
        Me.RefreshControls()
    End Sub


    ''' <summary>
    ''' Taken again from the data file on every RefreshControls, so it always points at the first
    ''' stored flythrough.
    ''' </summary>
    Private currentFlythrough As BendContracts.IFlythrough
    ''' <summary>
    ''' intFrame indexes listOfFrames, and intCoordinate counts steps taken within that entry's
    ''' Count. intFrameCounter counts ticks, or steps during playback, since the last reset.
    ''' </summary>
    Dim listOfFrames As New List(Of CameraState)
    Dim intFrame As Integer = 0
    Dim intCoordinate As Integer = 0
    Dim intFrameCounter As Integer = 0

    ''' <summary>
    ''' The Recording and Playback branches are checked one after another and assume at most one of
    ''' the two flags is set. Paused only adds its panel on top of whichever mode is active.
    ''' </summary>
    Public Sub RefreshControls()
        ' controls what buttons are enabled!
        Me.currentFlythrough = Me.dataFile.Data.Netcon.Flythroughs.FlyThrough.First

        If Me.Recording Then
            Me.cmdPlay.Enabled = False
            Me.cmdRecord.Enabled = False
            Me.cmdPause.Enabled = True
            Me.cmdStop.Enabled = True

            Me.pnlRecording.Visible = True
            Me.pnlPaused.Visible = False

            Me.lblFrame.Visible = True
            Me.trackSpeed.Visible = False
            Me.chkRepeat.Visible = False
        End If
        If Me.Playback Then
            Me.cmdPlay.Enabled = False
            Me.cmdRecord.Enabled = False
            Me.cmdPause.Enabled = True
            Me.cmdStop.Enabled = True

            Me.pnlRecording.Visible = False
            Me.pnlPaused.Visible = False

            Me.lblFrame.Visible = True
            Me.trackSpeed.Visible = True
            Me.chkRepeat.Visible = True
        End If
        If (Not Me.Playback And (Not Me.Recording)) Then
            Me.cmdStop.Enabled = False
            Me.cmdPlay.Enabled = Me.HasSavedFrames()
            Me.cmdPause.Enabled = False
            Me.cmdRecord.Enabled = True

            Me.pnlRecording.Visible = False
            Me.pnlPaused.Visible = False

            Me.lblFrame.Visible = False
            Me.trackSpeed.Visible = False
            Me.chkRepeat.Visible = False
        End If

        If Me.Paused Then
            Me.pnlPaused.Visible = True
        End If

        Me.Label1.Visible = Me.trackSpeed.Visible
    End Sub

    Private Sub cmdRecord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRecord.Click
        If Me.HasSavedFrames() Then
            ' Asks only when a recording is already stored. Cancel leaves the stored recording and
            ' the current mode as they were.
            Dim result As MsgBoxResult = MsgBox(Localisation.Translator.Translate("Overwrite existing recording?"), MsgBoxStyle.Question Or MsgBoxStyle.OkCancel)
            If result = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        Me.listOfFrames.Clear()
        Me.ResetPlaybackPosition()
        Me.Paused = False
        Me.Playback = False
        Me.Recording = True

        Me.RefreshControls()
    End Sub

    Private Sub cmdPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlay.Click
        Me.LoadKeyFrames()
        Me.ResetPlaybackPosition()
        Me.Paused = False
        Me.Playback = True
        Me.Recording = False

        Me.RefreshControls()
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click

        ' Only a recording in progress is saved. Stopping playback just clears the flags.
        If Me.Recording Then
            Me.Recording = False
            AuditTrail.EventLogHelper.LogEvent(Me.dataFile, Localisation.Translator.Translate("Save flythrough"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
            Me.SaveKeyFrames()
            MsgBox(Localisation.Translator.Translate("Fly through saved."), MsgBoxStyle.Information, Me.Text)
        End If

        Me.Paused = False
        Me.Playback = False
        Me.Recording = False

        Me.RefreshControls()
    End Sub

    Private Sub cmdPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPause.Click
        Me.Paused = Not (Me.Paused)
        Me.RefreshControls()
    End Sub

    Private Sub _camera_FlythroughTick() Handles _camera.FlythroughTick
        If Not Me.Paused Then
            If Me.Playback Then
                ' trackSpeed sets how many steps are taken per tick, so a value of 3 plays three
                ' times faster than the recording was made.
                For i As Integer = 1 To Me.trackSpeed.Value
                    Me.gotoNextFrame()
                    Me.intFrameCounter += 1
                Next
                ' The stored TotalFrames is the tick count saved at the end of recording, so
                ' during playback both numbers count steps.
                Me.lblFrame.Text = String.Format(Localisation.Translator.Translate("Frame: {0} / {1}"), Me.intFrameCounter, Me.currentFlythrough.TotalFrames.Value)

            End If
            If Me.Recording Then
                Me.listFrame()
                Me.intFrameCounter += 1
                Me.lblFrame.Text = String.Format(Localisation.Translator.Translate("Frame: {0}"), Me.intFrameCounter)
            End If
        End If

    End Sub

    Private Property Recording As Boolean = False
    Private Property Playback As Boolean = False
    Private Property Paused As Boolean = False

    Private Sub gotoNextFrame()
        If Me.listOfFrames.Count > 0 Then
            ' Each entry is held for Count steps. Suppose entries have Counts 2 and 3, starting
            ' from coordinate 0. Steps 1 and 2 take the coordinate to 1 and then 2. Step 3 moves
            ' to entry 1 with coordinate 1, and steps 4 and 5 finish that entry.
            If Me.intCoordinate < Me.listOfFrames(Me.intFrame).Count Then
                Me.intCoordinate += 1
            Else 'end of frame, move on to next
                Me.intFrame += 1
                Me.intCoordinate = 1
                If Me.intFrame >= Me.listOfFrames.Count Then
                    'reached end of playback 
                    'need to restart from beginning of recording
                    Me.ResetPlaybackPosition()
                    ' The reset puts the coordinate back to 0. Setting it to 1 counts this step as
                    ' the first one on entry 0, which matches how every later entry is entered.
                    Me.intCoordinate = 1
                    If Not Me.chkRepeat.Checked Then
                        'on end
                        Me.Playback = False
                        Me.RefreshControls()
                    End If
                End If
            End If
            ' The camera is moved only while playback is still active. Once the end is reached
            ' without Repeat, any steps left in the current tick do nothing.
            If Me.Playback Then
                Me._camera.Position = Me.listOfFrames(Me.intFrame).Position
                Me._camera.LookAt = Me.listOfFrames(Me.intFrame).LookAt
            End If

        End If


    End Sub
    Private Sub listFrame()
        'adds the frame to our list
        Dim frame As New CameraState(Me._camera.LookAt, Me._camera.Position)
        ' Two states count as the same when their ToShortString values match. A camera that stays
        ' still therefore adds to the previous entry's Count instead of adding a new entry.
        If Me.listOfFrames.Count > 0 AndAlso Me.listOfFrames.Last.ToShortString = frame.ToShortString Then
            Me.listOfFrames.Last.Count += 1 'use the previous frame
        Else
            Me.listOfFrames.Add(frame)
        End If
    End Sub

    Public Sub SaveKeyFrames()
        Dim flywayString As String = ""
        ' Each entry's ToString is joined with ';'. LoadKeyFrames splits on that same character,
        ' so an entry's text must not contain it.
        For i As Integer = 0 To Me.listOfFrames.Count - 1
            If i > 0 Then flywayString &= ";"
            flywayString &= String.Format("{0}", Me.listOfFrames(i).ToString)
        Next
        Me.currentFlythrough.Name.Value = ""
        Me.currentFlythrough.Points.Value = flywayString
        ' The tick counter is saved here, so SaveKeyFrames must run before any reset of the
        ' playback position.
        Me.currentFlythrough.TotalFrames.Value = intFrameCounter

    End Sub

    Public Sub LoadKeyFrames()
        'loads frames from the data file to the list
        Me.listOfFrames.Clear()
        Me.ResetPlaybackPosition()
        ' Each piece is parsed back with the string form of the CameraState constructor.
        Dim items As List(Of String) = Me.currentFlythrough.Points.Value.Split(CChar(";")).ToList
        For Each itm As String In items
            Me.listOfFrames.Add(New CameraState(itm))
        Next
    End Sub

    Public Function HasSavedFrames() As Boolean
        Try
            ' An empty stored value counts as no recording. Any
            ' exception also counts as no recording.
            Return (Me.currentFlythrough.Points.Value.Length > 0)
        Catch
            Return False
        End Try
    End Function

    Public Sub ResetPlaybackPosition()
        Me.intFrame = 0
        Me.intCoordinate = 0
        Me.intFrameCounter = 0
    End Sub

    Private Sub frmNetconFlythroughs_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Detaches the tick handler so the camera no longer calls into the disposed form.
        RemoveHandler _camera.FlythroughTick, AddressOf _camera_FlythroughTick
    End Sub
End Class
End Namespace
