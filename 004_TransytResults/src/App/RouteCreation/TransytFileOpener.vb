' Loads TRANSYT files for the base opener by picking an importer from the file extension, then
' updates settings in files saved from older versions. It also creates blank files when no welcome
' screen is requested. LoadFileFromPath calls CreateFile and then VerifyData, so every loaded file
' passes the version checks before the base records its folder.
Namespace App.RouteCreation

    Friend Class TransytFileOpener
        Inherits App.FileLoading.FileOpenerBase

        Protected Overrides Function LoadFileFromPath(ByVal filePath As String, ByVal automatedTest As Boolean) As Framework.DataFileNS.DataFile
            Dim dataFile As Framework.DataFileNS.DataFile = CreateFile(filePath, automatedTest)
            VerifyData(dataFile)
            Return dataFile
        End Function

        Private Sub VerifyData(ByVal dataFile As Framework.DataFileNS.DataFile)

            Dim attVersionSavedFrom As String
            ' Both version checks compare the same saved-from version, so an old enough file can
            ' get both the acceleration change and the Chilean PDM switch-off.
            attVersionSavedFrom = dataFile.Data.AttVersionLastSavedFrom.Value

            ' Needs to be upgraded.
            Select Case App.Serialization.XmlUpgrader.CompareVersions(attVersionSavedFrom, "15.5.1.0")
                ' Only the Change and Warning results trigger the upgrade. Any other result
                ' leaves the file as saved.
                Case App.Serialization.XmlUpgrader.MessageLevel.Change, App.Serialization.XmlUpgrader.MessageLevel.Warning
                    '16.4.3.1 - Align bus and tram accel defaults, if equal previous default change to new default
                    Dim transytFile As Global.TRANSYT.DataFileNS.DataFileTransyt = CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)
                    SetAccelForOneTo16415(transytFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters)
                    SetAccelForOneTo16415(transytFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters)
            End Select

            Select Case App.Serialization.XmlUpgrader.CompareVersions(attVersionSavedFrom, "15.5.2.0")
                Case App.Serialization.XmlUpgrader.MessageLevel.Change, App.Serialization.XmlUpgrader.MessageLevel.Warning
                    '16.5.1.2 - Turn off UseChileanPDM for all older files
                    Dim transytFile As Global.TRANSYT.DataFileNS.DataFileTransyt = CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)
                    transytFile.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.Value = False
            End Select
        End Sub

        ''' <summary>
        ''' Only an exact value of 0.47 is raised to 0.94. A value of 0.5, or one already at 0.94,
        ''' is left as it is.
        ''' </summary>
        Private Sub SetAccelForOneTo16415(dataObject As TransytResults.ILinkType)
            If dataObject.Acceleration.Value = 0.47 Then
                dataObject.Acceleration.Value = 0.94
            End If
        End Sub

        Private Function CreateFile(ByVal filePath As String, ByVal automatedTest As Boolean) As Framework.DataFileNS.DataFile
            ' Usage tracking is skipped for automated tests.
            If Not automatedTest Then App.Base.UtilityRegistry.UtilUsageTracking.TrackEvent("Existing file loaded", Nothing, Nothing)
            ' Extensions are matched ignoring case, so "Net.T14" goes to TransytTableImporter.
            If filePath.ToLower.EndsWith(".dat") Then
                ' For these four extensions the importer's result is returned directly, with no
                ' fallback.
                Return New TransytImport.Transyt12CardImporter().LoadDataFile(filePath, automatedTest)
            ElseIf filePath.ToLower.EndsWith(".t13") Then
                Return New TransytImport.TableDataImporter().LoadDataFile(filePath, automatedTest)
            ElseIf filePath.ToLower.EndsWith(".t14") Then
                Return New TransytImport.TransytTableImporter().LoadDataFile(filePath, automatedTest)
            ElseIf filePath.ToLower.EndsWith(".tnd") Then
                Return New TransytImport.TranedImporter().LoadDataFile(filePath, automatedTest)
            ElseIf filePath.ToLower.EndsWith(".t15") Then
                ' A .t15 file is tried first with Transyt12Importer, then with Transyt15Importer.
                ' If both return Nothing, it falls through to the DataFileTransyt constructor.
                Dim temp As Framework.DataFileNS.DataFile = New TransytImport.Transyt12Importer().LoadDataFile(filePath, automatedTest)
                If Not temp Is Nothing Then Return temp
                temp = New TransytImport.Transyt15Importer().LoadDataFile(filePath, automatedTest)
                If Not temp Is Nothing Then Return temp

            End If
            ' Any other extension, or a .t15 file that neither importer accepts, is loaded by the
            ' DataFileTransyt constructor.
            Return New Global.TRANSYT.DataFileNS.DataFileTransyt(filePath, automatedTest)


        End Function

        ''' <summary>
        ''' The blank file comes from DataFileTransyt(True). Requesting the welcome screen here
        ''' throws; the GUI opener overrides this method for that case.
        ''' </summary>
        Public Overrides Function CreateNewFile(ByVal showWelcomeScreen As Boolean, ByVal automatedTest As Boolean) As Framework.DataFileNS.DataFile
            If showWelcomeScreen Then
                Throw New NotImplementedException("Welcome Screen is not supported in non GUI mode.")
            End If
            Return New Global.TRANSYT.DataFileNS.DataFileTransyt(True)
        End Function
    End Class
End Namespace
