' Tests the SCOOT import code for four behaviours: parsing day-of-week tokens, reading a message
' file into per-node tuples, recognising M02 lines, and setting the fault flag on a parsed
' message. Each test calls the shared import methods or the message constructor directly, so the
' tests keep no state between them. Data files are looked up next to the test assembly.
Imports ScootImport

Namespace ScootImport
Public Class ScootFlowTests

    ''' <summary>
    ''' Builds the path from the run directory's TestFiles folder, so the sample text files must be
    ''' present in the build output.
    ''' </summary>
    Private Shared Function TestFile(name As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestFiles", name)
    End Function

    <Fact> Public Sub DayOfWeekNamesResolveToValues()
        ' Loops over every DayOfWeek value, checking the full name and a two-letter prefix, in
        ' original and upper case.
        For Each dayValue As DayOfWeek In [Enum].GetValues(GetType(DayOfWeek))
            'Exact matches might be sourced to Enumeration value
            Assert.Equal(dayValue, ScootFlowImport.ParseDayOfWeek([Enum].GetName(GetType(DayOfWeek), dayValue)))
            Assert.Equal(dayValue, ScootFlowImport.ParseDayOfWeek([Enum].GetName(GetType(DayOfWeek), dayValue).ToUpper()))

            'Otherwise only the first 2 chars are used
            Assert.Equal(dayValue, ScootFlowImport.ParseDayOfWeek([Enum].GetName(GetType(DayOfWeek), dayValue).Substring(0, 2)))
            ' For example, Thursday gives "TH" and Tuesday gives "TU", so two letters are enough
            ' to tell the days apart.
            Assert.Equal(dayValue, ScootFlowImport.ParseDayOfWeek([Enum].GetName(GetType(DayOfWeek), dayValue).ToUpper().Substring(0, 2)))
        Next
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData(" ")>
    Public Sub ParseBlankStringThrows(token As String)
        ' Empty and whitespace-only tokens must raise ArgumentException instead of resolving to
        ' some day.
        Assert.Throws(Of ArgumentException)(Function() ScootFlowImport.ParseDayOfWeek(token))
    End Sub

    <Theory>
    <InlineData("scoot test.txt", "N04144D", 9, 1, 111, 2, False)>
    <InlineData("scoot test.txt", "N04144D", 9, 2, 222, 2, False)>
    <InlineData("scoot test.txt", "N04144C", 9, 1, 111, 2, False)>
    <InlineData("scoot test.txt", "N04144C", 9, 2, 222, 2, False)>
    <InlineData("scoot test 1.txt", "N04144C", 9, 5, 634, 2, False)>
    <InlineData("scoot test 1.txt", "N04144D", 9, 5, 774, 2, False)>
    <InlineData("scoot test 1.txt", "N04144C", 9, 10, 591, 2, False)>
    <InlineData("scoot test 1.txt", "N04144D", 9, 10, 821, 2, False)>
    <InlineData("scoot test 2.txt", "N01/437d", 5, 2, 390, 1, False)>
    <InlineData("scoot test 2.txt", "N01/437d", 5, 4, 380, 1, False)>
    <InlineData("scoot test 3.txt", "N04144C", 5, 5, 634, 2, True)>
    <InlineData("scoot test 3.txt", "N04144C", 5, 5, 634, 2, False)>
    <InlineData("scoot test 3.txt", "N04144C", 8, 10, 591, 2, True)>
    <InlineData("scoot test 3.txt", "N04144C", 9, 10, 1019, 2, False)>
    Public Sub CheckUnitFlowFromScootFile(file As String, nodeLabel As String, startHour As Integer, endHour As Integer, flow As Integer, tupleCount As Integer, endHourOnNextLine As Boolean)
        Dim sortedAnalysisHours = ScootFlowImport.ReadScootMessages(TestFile(file), endHour, endHourOnNextLine)

        ' tupleCount is the number of node labels the file yields.
        Assert.Equal(tupleCount, sortedAnalysisHours.Count)
        Assert.True(sortedAnalysisHours.ContainsKey(nodeLabel))
        ' Item2 must be the smaller of the two hours. For example, a start of 9 and an end of 5
        ' expects 5.
        Assert.Equal(Math.Min(startHour, endHour), sortedAnalysisHours(nodeLabel).Item2)

        ' A flow of 634 accepts any hour value from 633.5 to 634.5.
        Assert.InRange(sortedAnalysisHours(nodeLabel).Item3.hour, flow - 0.5, flow + 0.5)
    End Sub

    <Theory>
    <InlineData("00:14:56  M02  N01/437d Pd     900  Stops     416  Del      93  Flow     416  Cong     632  Raw     632  Flt       0", True)>
    <InlineData("Th 11:34:52 M02  N04144D  PERIOD    300  STP     582  DLY*10     25  FLO     723 CONG      0 RAW     12 FLTS      0", True)>
    <InlineData("dggtg srferter sevr M02 1234 Pd 900 Stops 333 Del 657 Flow 12 Cong 777 Raw 43554 Flt 0", False)>
    Public Sub ValidateScootLineReturnsExpected(line As String, identified As Boolean)
        ' The third row contains M02 and similar field names but must still be rejected.
        Assert.Equal(identified, ScootMessage.IsM02Message(line))
    End Sub

    <Fact> Public Sub AnyFaultCountMarksTheMessageFaulty()
        ' A FLTS count of 2 sets Flt, and a count of 0 leaves it false.
        Assert.True(New ScootMessage("  N04144D  PERIOD    300  STP     582  DLY*10     25  FLO     723 CONG      0 RAW     12 FLTS      2").Flt)
        Assert.False(New ScootMessage("  N04144D  PERIOD    300  STP     582  DLY*10     25  FLO     723 CONG      0 RAW     12 FLTS      0").Flt)
    End Sub

End Class
End Namespace
