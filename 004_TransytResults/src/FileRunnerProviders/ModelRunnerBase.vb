' Base for model runners: Run reports failure by returning False and the demo message goes to the
' console; TransytAnalysisRunner overrides Run.
Namespace FileRunnerProviders
Friend Class ModelRunnerBase

    Public Overridable Function Run(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal silentIn As Boolean, ByVal calculationMode As Animation.ModelRunner.RunMode, ByVal reportProgress As ProgressReporting.IWorkerBase, ByVal preventDoubleAnalysisSetRun As Boolean) As Boolean
        Return False
    End Function

    Public Overridable Sub ShowDemoModeMessage()
        Console.WriteLine("Cannot Run Model, Application is in Demo Mode")
    End Sub

End Class
End Namespace
