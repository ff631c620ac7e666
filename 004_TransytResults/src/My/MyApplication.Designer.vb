Namespace My

    ''' <summary>
    ''' The program's start: the Startup event runs the start sequence, the main form is frmTRANSYT,
    ''' Shutdown stops the services, and an unhandled exception is written to the program's log and
    ''' shows the error log, whose Close button ends the program.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = New Global.TRANSYT_GUI.Forms.frmTRANSYT
        End Sub

        Private Sub MyApplication_Startup(sender As Object, e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Global.App.Startup.StartupRunner.RunStartup(True, False)
        End Sub

        Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            Global.App.Startup.StartupRunner.ShutdownServices()
        End Sub

        Private Sub MyApplication_UnhandledException(sender As Object, e As Global.Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            Global.App.Common.AppHost.ElvitroApplication.Log.LogException(e.Exception)
            Using frm As New Global.FrameworkGui.Forms.frmErrorLog(e.Exception)
                ' Its Close button (Abort) ends the program; Continue / Ignore goes on.
                e.ExitApplication = (frm.ShowDialog() = Global.System.Windows.Forms.DialogResult.Abort)
            End Using
        End Sub

    End Class

End Namespace
