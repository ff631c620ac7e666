Imports System.Drawing.Drawing2D
Imports Licensing
Imports App.Common


Namespace FrameworkGui.Forms
Partial Friend Class frmAboutBox


#Region " Declarations "


    ''' <summary>Specifies what mode the About Box form can be displayed in</summary>
    Public Enum AboutMode
        ''' <summary>Displayed when the About Box needs to appear standalone.</summary>
        Standard = 0
        ''' <summary>The software licence checking process will try to display the
        ''' About Box in this mode. Therefore, the appearance of "Licence checking"
        ''' progress and OK button is toggled accordingly.</summary>
        LicenceCheck = 1
    End Enum

    ''' <summary>The mode the form is displayed in</summary>
    Protected _mode As AboutMode

#End Region

#Region " Constructors "


    ''' <summary>Initialises a new instance of the Class <see cref=" frmAboutBox"/> class,
    ''' displayed in <see cref="AboutMode">standalone mode</see></summary>
    Public Sub New()
        Me.New(AboutMode.Standard)
    End Sub


    ''' <summary>Initialises a new instance of the Class <see cref=" frmAboutBox"/> class,
    ''' displayed in the <paramref name="mode"/> specified</summary>
    ''' <param name="mode"></param>
    Public Sub New(ByVal mode As AboutMode)
        _mode = mode
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " Properties "

    ''' <summary>Retrieves the manager reponsible for organising software licences
    ''' for the solution</summary>
    Private WithEvents _licences As LicenceManager


#End Region

#Region " Event Handlers "

    Private Sub tmrHide_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrHide.Tick
        ' Stop the time delay. This will prevent a "tick" occuring every three seconds.
        tmrHide.Stop()
        ' Close this form.
        Me.Close()

    End Sub

    Private Sub tmrFade_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrFade.Tick

        ' At 0.05 every 10 ms the fade takes 20 ticks, nominally 200 ms. The Windows Forms timer's
        ' coarse resolution makes it take longer in practice.
        Me.Opacity += 0.05
        ' The check uses >= rather than =, because repeated 0.05 steps may not land exactly on
        ' 1.0.
        If Me.Opacity >= 1.0 Then
            tmrFade.Stop()
        End If

    End Sub

#End Region

#Region " Methods "

    ''' <summary>Displays the form, dependant on <see cref="AboutMode"/> type</summary>
    Private Sub StartDisplay()

        ' In licence-check mode the OK button is hidden, so the hide timer is the only way the
        ' form closes.
        Me.btnOK.Visible = (Me._mode <> AboutMode.LicenceCheck)
        Me.ProgressBar1.Visible = (Me._mode = AboutMode.LicenceCheck)

        ' Start our fade-in based on the fade-in timer period (10 millisecond duration)
        Me.Opacity = 0.0
        Me.tmrFade.Interval = 10
        Me.tmrFade.Start()

    End Sub


    ''' <summary>Starts a timer to hide the AboutBox form after a 3 second duration
    ''' of showing the form</summary>
    Private Sub StartHideTimer()

        ' In Standard mode this does nothing, so the form stays until OK is pressed.
        If Me._mode = AboutMode.LicenceCheck Then
            'Start the time delay.
            Me.tmrHide.Interval = (3 * 1000)    '(duration in milliseconds)
            Me.tmrHide.Start()

        End If

    End Sub

#End Region 'Methods

    Private Sub frmAboutBox_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' Without an application host the form keeps its designer text, square corners and full
        ' opacity, and no licence events are hooked.
        If ( _
           AppHost.ElvitroApplication Is Nothing) _
           Then Exit Sub

        'Load the manager class for licences to the form variable
        Me._licences = AppHost.ElvitroApplication.Licences

        ' Cause the form to appear
        Me.StartDisplay()

        'Get the name of the current app
        Me.lblAppName.Text = My.Application.Info.Title

        'Get the current version of the current app
        Me.lblVersion.Text = _
            AppHost.ElvitroApplication.Version.ToString & _
            " (" & AppHost.ElvitroApplication.BuildDate & ")"

        'Set the version extra info
        Me.lblVersionExtraInfo.Text = _
            AppHost.ElvitroApplication.AssemblyDescription

        'Has debug info
        If Me._mode = AboutMode.Standard Then
            ' Standard mode replaces the text set just above, putting the build info in front of
            ' the description.
            Me.lblVersionExtraInfo.Text = _
                AppHost.ElvitroApplication.BuildInfo + _
                " " + AppHost.ElvitroApplication.AssemblyDescription
        End If

        'draw the form with rounded edges
        Me.Region = Me.CreateRoundedRectangle(Me.ClientRectangle, 14)

        'Allow descendents to customise the licence info
        Me.OnLicenceUpdated(Me._licences)

        'Should the timer to hide this form be started?
        If (Not Me._licences.IsCheckInProgress Or _
            AppHost.ElvitroApplication.Demo _
            ) Then Me.StartHideTimer()

    End Sub

    ''' <summary>Starts the hiding progress, and handles the display of licensing updates</summary>
    ''' <param name="licences"></param>
    Protected Overridable Sub OnLicenceUpdated(ByVal licences As LicenceManager)

    End Sub

    Private Sub licences_LicenceCheckStatusChanges( _
            ByVal progress As Integer) _
            Handles _licences.LicenceCheckStatusChanges

        ' The licence manager may raise this event on another thread, so the update is marshalled
        ' to the UI thread. Invoke blocks until it runs and needs the form's handle to exist.
        Dim objDelegate As New ProgressHandler(AddressOf licences_LicenceCheckStatusChangesdel)
        Me.Invoke(objDelegate, New Object() {progress})

    End Sub

    Private Sub licences_LicenceCheckFinished() _
        Handles _licences.LicenceCheckFinished

        Dim objDelegate As New LicenceFinishedHandler(AddressOf licences_LicenceCheckFinisheddel)
        Me.Invoke(objDelegate, New Object() {})

    End Sub


#Region "Licence MultiThreading delegates"

    ''' <summary>Occurs when the status of the software licence check has changed</summary>
    ''' <param name="progress">The status represented as percentage progress</param>
    Public Delegate Sub ProgressHandler(ByVal progress As Integer)

    Private Sub licences_LicenceCheckStatusChangesdel( _
        ByVal progress As Integer)

        ' Descendants are notified before the bar moves, on every progress change.
        Me.OnLicenceUpdated(Me._licences)

        ' The designer leaves the default 0 to 100 range, so a progress value outside it throws.
        Me.ProgressBar1.Value = progress

    End Sub

    ''' <summary>Occurs when a software licence check has completed</summary>
    Public Delegate Sub LicenceFinishedHandler()

    Private Sub licences_LicenceCheckFinisheddel()

        Me.StartHideTimer()

    End Sub

#End Region

#Region "Create rounded rectangle"

    ''' <summary>Methods to create rounded rectangle - taken from the article "Two
    ''' ways to round rectangle corners" at http://www.ddj.com/windows/184416557 .
    ''' Note: with alterations to get formula to work.</summary>
    ''' <param name="rectangleF"></param>
    ''' <param name="diameter"></param>
    Private Function CreateRoundedRectangle( _
            ByVal rectangleF As RectangleF, ByVal diameter As Single _
        ) As Region
        ' A zero or negative value gives a plain rectangular region with no rounding.
        If diameter <= 0.0F Then
            Return New Region(rectangleF)
        End If
        ' The size is twice the argument, so the argument acts as the corner radius. With 14 on
        ' the 545x284 client area, each corner ellipse is 28x28, placed at (0,0), (517,0),
        ' (517,256) and (0,256).
        Dim objSizeF As SizeF = New SizeF(diameter + diameter, _
                      diameter + diameter)
        Dim cornerRect As RectangleF = New RectangleF(rectangleF.Location, _
                                                       objSizeF)
        Dim obj_GraphicsPath As GraphicsPath = New GraphicsPath
        obj_GraphicsPath.StartFigure()
        ' Arcs are added clockwise from the top-left corner, starting at 180 degrees. CloseFigure
        ' then joins the last arc back to the first.
        obj_GraphicsPath.AddArc(cornerRect, 180, 90)
        cornerRect.X = rectangleF.Right - objSizeF.Width
        obj_GraphicsPath.AddArc(cornerRect, 270, 90)
        cornerRect.Y = rectangleF.Bottom - objSizeF.Height
        obj_GraphicsPath.AddArc(cornerRect, 0, 90)
        cornerRect.X = rectangleF.Left
        obj_GraphicsPath.AddArc(cornerRect, 90, 90)
        obj_GraphicsPath.CloseFigure()
        Return New Region(obj_GraphicsPath)
    End Function

#End Region

#Region " Moving event handlers"

    Dim blnMouseDown As Boolean
    Dim pntLastXY As Drawing.Point

    Private Sub frmAboutBox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        blnMouseDown = True
        Me.pntLastXY = e.Location
    End Sub

    Private Sub frmAboutBox_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If blnMouseDown Then
            Dim pntLocation As Drawing.Point = Windows.Forms.Control.MousePosition
            ' Because the form has no border, the client offset recorded on mouse down equals the
            ' offset from the form's corner. Pressing at (100,20) with the cursor at screen
            ' (600,400) puts the form at (500,380).
            Me.Location = New Drawing.Point(pntLocation.X - Me.pntLastXY.X, pntLocation.Y - Me.pntLastXY.Y)
        End If
    End Sub

    Private Sub frmAboutBox_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        blnMouseDown = False
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

#End Region


End Class
End Namespace
