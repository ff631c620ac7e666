' Checks the text layer beneath data files: number and boolean conversion that ignores the thread
' culture, and the reading of a data file whether it was written compressed or as plain text. It
' also checks the version comparison that chooses the message level for a file from another
' version, and the analysis-set flags and defaults the embedded schema carries.
Imports App.Serialization
Imports App.FileLoading

''' <summary>
''' The invariant text of data files and the two forms a data file is read from.
''' </summary>
Public Class FileTextTests

    <Fact>
    Public Sub NumbersAreWrittenAndReadInTheInvariantCultureWhateverTheUsersCulture()
        Dim saved As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' German culture uses a comma as the decimal separator, so a culture-dependent
            ' conversion would write 1234,5 and misread the input; the saved culture is restored
            ' in Finally.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Assert.Equal("1234.5", XmlHelpers.UtilXmlIO.WriteDouble(1234.5))
            Assert.Equal(1234.5, XmlHelpers.UtilXmlIO.ParseDouble("1234.5"))
            ' An empty string reads as 0 rather than failing, and 2.6 read as an integer rounds to
            ' 3.
            Assert.Equal(0.0, XmlHelpers.UtilXmlIO.ParseDouble(""))
            Assert.Equal(3, XmlHelpers.UtilXmlIO.ParseInteger("2.6"))
            Assert.True(XmlHelpers.UtilXmlIO.ParseBoolean("True"))
            ' Booleans are written in lower case, while parsing accepts True.
            Assert.Equal("false", XmlHelpers.UtilXmlIO.WriteBoolean(False))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub CompressedAndPlainDataFilesBothOpen()
        Dim xml As String = "<Data><Value>1</Value></Data>"
        Dim plainPath As String = ProgramServices.TempFileName()
        Dim compressedPath As String = ProgramServices.TempFileName()
        Try
            IO.File.WriteAllText(plainPath, xml)
            ' WriteFile changes what it writes, so the file's text no longer equals the XML, yet
            ' OpenFileStream gives back the same text for the plain file and the written one.
            Framework.DataFileNS.DataFile.WriteFile(compressedPath, New IO.MemoryStream(Text.Encoding.UTF8.GetBytes(xml)))

            Assert.NotEqual(xml, IO.File.ReadAllText(compressedPath))
            Assert.Equal(xml, FileIo.ReadStreamText(Framework.DataFileNS.DataFile.OpenFileStream(plainPath)))
            Assert.Equal(xml, FileIo.ReadStreamText(Framework.DataFileNS.DataFile.OpenFileStream(compressedPath)))
        Finally
            IO.File.Delete(plainPath)
            IO.File.Delete(compressedPath)
        End Try
    End Sub

    <Fact>
    Public Sub OnlyFilesOfOtherVersionsAreUpgraded()
        ' Equal versions give None, and an older minor version gives Change. An older major
        ' version or an empty version gives Warning, and a newer one gives Information.
        Assert.Equal(XmlUpgrader.MessageLevel.None, XmlUpgrader.CompareVersions("16.1.2.3", "16.1.2.3"))
        Assert.Equal(XmlUpgrader.MessageLevel.Change, XmlUpgrader.CompareVersions("16.0.9.1", "16.1.2.3"))
        Assert.Equal(XmlUpgrader.MessageLevel.Warning, XmlUpgrader.CompareVersions("15.5.1.0", "16.1.2.3"))
        Assert.Equal(XmlUpgrader.MessageLevel.Information, XmlUpgrader.CompareVersions("17.0.0.0", "16.1.2.3"))
        Assert.Equal(XmlUpgrader.MessageLevel.Warning, XmlUpgrader.CompareVersions("", "16.1.2.3"))
    End Sub

    <Fact>
    Public Sub TheSchemaResourceLoadsWithItsSetGroups()
        ' Built from the schema resource, its namespace, the XPath of the root element and that
        ' element's name; nodes are then found by paths below the root.
        Dim schema As New SchemaModel.SchemaLoader("http://www.schemas.example/schemas/TRANSYT13FILE", "xs:schema/xs:element[@name='TRANSYTDATA']", "TRANSYTDATA", TRANSYT.Resources.TRANSYT_Schema)

        Assert.True(schema.FindSchemaNode("*/AnalysisSets/AnalysisSet").OnAnalysisSetElement)
        Assert.True(schema.FindSchemaNode("*/TRANSYTNetwork/NetworkOptions/NetworkTimings/NetworkCycleTime").InAnalysisSet)
        Assert.True(schema.FindSchemaNode("*/AnalysisSets/AnalysisSet/ID").UniqueId)
        ' The default is held as text, as the schema writes it.
        Assert.Equal("90", schema.FindSchemaNode("*/TRANSYTNetwork/NetworkOptions/NetworkTimings/NetworkCycleTime").Default)
    End Sub

End Class
