Imports TRANSYT.DataFileNS

''' <summary>
''' A file saved by this build and opened again is not taken for one of an older version: the
''' upgrades the opener makes to older files leave it as saved. Saving is refused in demo mode, so
''' the file is written by the code Save runs once past the demo check.
''' </summary>
Public Class SavedFileVersionTests

    <Fact>
    Public Sub FileSavedByThisBuildOpensAsSaved()
        ProgramServices.Start()
        Dim created As New DataFileTransyt(False)
        created.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.Value = True
        created.Data.AttVersionLastSavedFrom.Value = App.Common.AppHost.ElvitroApplication.Version.VersionText()
        Dim path As String = ProgramServices.TempFileName()
        Try
            Framework.DataFileNS.DataFile.WriteFile(path, Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToStream(created.Data))
            Dim opened = DirectCast(App.FileLoading.DataFileUtilities.UtilDataFile.LoadFile(path, True), DataFileTransyt)

            Assert.True(opened.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.Value)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

End Class
