Imports System.Windows.Forms

''' <summary>
''' Tools > Welcome wizard: the wizard opens with the stored options, and Finish stores what it
''' shows, so paging through to Finish keeps every stored option.
''' </summary>
Public Class WelcomeWizardTests

    <Fact>
    Public Sub FinishKeepsTheStoredTriangularPdmOption()
        ProgramServices.Start()
        App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(New TRANSYT.DataFileNS.DataFileTransyt(True), True)
        Dim mainWindow = ProgramServices.MainWindow()
        Dim settings = App.Startup.AppState.settings
        Dim stored As Boolean = settings.EnableChileanPdmOption

        ' The wizard is modal: it is paged to its last page and finished once it shows.
        Dim finish As New Timer With {.Interval = 100}
        AddHandler finish.Tick, Sub()
                                    For Each wizard As TRANSYT_GUI.Forms.frmWelcomeWizard In Application.OpenForms.OfType(Of TRANSYT_GUI.Forms.frmWelcomeWizard)().ToList()
                                        finish.Stop()
                                        Try
                                            Do While Not wizard.btnFinish.Visible
                                                wizard.btnNext.PerformClick()
                                            Loop
                                            wizard.btnFinish.PerformClick()
                                        Finally
                                            wizard.Close()
                                        End Try
                                    Next
                                End Sub
        Try
            settings.EnableChileanPdmOption = True
            finish.Start()
            mainWindow.mnuWizardScreen.PerformClick()
            Assert.True(settings.EnableChileanPdmOption)
        Finally
            finish.Dispose()
            settings.EnableChileanPdmOption = stored
            settings.Save()
        End Try
    End Sub

End Class
