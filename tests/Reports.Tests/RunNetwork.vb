Imports TRANSYT.DataFileNS

' The program's registries and caches are shared and single-threaded: the tests take turns.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's starter network (two signalled entries through one controller), built in code
''' and run once, behind the demo gate (the model run is called directly), with the program's
''' services and main window.
''' </summary>
Friend Module RunNetwork
    Private _file As DataFileTransyt
    Private _mainWindow As Global.TRANSYT_GUI.Forms.frmTRANSYT

    Public Function Load() As DataFileTransyt
        If _file IsNot Nothing Then Return _file
        ProgramServices.Start()
        ' The program's windows open inside the main window.
        App.Startup.AppState.settings.ShowWelcomeScreen = False
        App.Startup.AppState.settings.UsageTrackingRunCount = -1
        _mainWindow = New Global.TRANSYT_GUI.Forms.frmTRANSYT()
        _file = New DataFileTransyt(True)
        Assert.True(_file.Runner.ExecuteGuarded(False, Global.Animation.ModelRunner.RunMode.Background, False))
        Return _file
    End Function
End Module
