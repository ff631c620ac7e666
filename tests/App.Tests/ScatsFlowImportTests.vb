Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

''' <summary>
''' SCATS flows (Import > SCATS flows): a controller's volume file or a dump file gives each link of
''' the controller the summed flows of the detectors listed on it. The import runs behind its
''' dialogue; demo mode then draws random flows on the refresh, so the flows are checked from the
''' readings the import sums.
''' </summary>
Public Class ScatsFlowImportTests

    Private Shared ReadOnly PeakStart As New Cpdm.Units.Duration(8, Cpdm.Units.Kind.Hours)
    Private Shared ReadOnly PeakLength As New Cpdm.Units.Duration(60, Cpdm.Units.Kind.Minutes)

    ''' <summary>The card-file network: controller 1 runs links 101 (detectors 1 and 2) and 102 (detector 3).</summary>
    Private Shared Function NetworkWithDetectors() As DataFileTransyt
        ProgramServices.Start()
        Dim file = DirectCast(Global.App.FileLoading.DataFileUtilities.UtilDataFile.LoadFile(FileImportTests.TestFilePath("t12-two-links.dat"), True), DataFileTransyt)
        file.TransytData.Network.FindLink("101").Flows.Advanced.Detectors.ValueCsv = New List(Of String) From {"1", "2"}
        file.TransytData.Network.FindLink("102").Flows.Advanced.Detectors.ValueCsv = New List(Of String) From {"3"}
        Return file
    End Function

    Private Shared Function ImportMessage(importName As String, ParamArray arguments() As Object) As String
        Dim import = GetType(Global.TRANSYT_GUI.Links.SCATS.TransytToScats).GetMethod(importName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Return DirectCast(import.Invoke(Nothing, arguments), Tuple(Of String, MsgBoxStyle)).Item1
    End Function

    Private Shared Function LinkFlow(file As DataFileTransyt, linkId As String, readings As Dictionary(Of String, Tuple(Of Boolean, FrameworkModelUnits.Flow.UnitFlowPCU))) As Tuple(Of Boolean, FrameworkModelUnits.Flow.UnitFlowPCU)
        Return Global.TRANSYT_GUI.Links.SCATS.TransytToScats.SumDetectorFlows(file.TransytData.Network.FindLink(linkId).Flows.Advanced.Detectors.ValueCsv, readings)
    End Function

    <Fact> Public Sub VolumeFileOfAControllerGivesItsLinksTheirDetectorFlows()
        Dim file = NetworkWithDetectors()
        Dim folder As String = FileImportTests.TestFilePath("scats")

        Dim message As String = ImportMessage("ImportVolumeFiles", file, folder, "Volume_{0}.txt", PeakStart, PeakLength, 1, True)
        Assert.StartsWith("The following Controllers were Imported: 1", message)
        Assert.EndsWith("faults on at least one detector during the reported period: 102", message)

        ' Four quarter hours in the peak (08:15 to 09:00); detector 3's BAD reading is left out.
        Dim readings = Global.TRANSYT_GUI.Links.SCATS.TransytToScats.ReadVolumeFlows(IO.Path.Combine(folder, "Volume_1.txt"), PeakStart, PeakLength, True)
        Assert.Equal(120.0 + 180.0, LinkFlow(file, "101", readings).Item2.hour, 3)
        Assert.Equal(240.0, LinkFlow(file, "102", readings).Item2.hour, 3)
        Assert.True(LinkFlow(file, "102", readings).Item1)
    End Sub

    <Fact> Public Sub DumpFileGivesTheLinksOfItsControllersTheirDetectorFlows()
        Dim file = NetworkWithDetectors()
        Dim dumpPath As String = FileImportTests.TestFilePath(IO.Path.Combine("scats", "scats-dump.txt"))

        Dim message As String = ImportMessage("ImportDumpFile", file, dumpPath, PeakStart, PeakLength, 1, False)
        ' Controller 7 of the dump is not in the network.
        Assert.StartsWith("The following Controllers were imported: 1" & vbNewLine, message)

        ' With error codes counted as zero, detector 3 averages 180 over four readings.
        Dim readings As Dictionary(Of String, Tuple(Of Boolean, FrameworkModelUnits.Flow.UnitFlowPCU))
        Using dump As IO.Stream = IO.File.OpenRead(dumpPath)
            readings = Global.TRANSYT_GUI.Links.SCATS.TransytToScats.ReadDumpFlows(dump, PeakStart, PeakLength, False)("1")
        End Using
        Assert.Equal(300.0, LinkFlow(file, "101", readings).Item2.hour, 3)
        Assert.Equal(180.0, LinkFlow(file, "102", readings).Item2.hour, 3)
    End Sub

End Class
