Imports NUnit.Framework

Namespace ScootImport
<TestFixture> _
Friend Class ScootFlowTests

    <Test> Public Sub DayOfWeekNamesResolveToValues()
        For Each dayValue As Object In [Enum].GetValues(GetType(DayOfWeek))
            'Exact matches might be sourced to Enumeration value
            Assert.AreEqual(dayValue, ScootFlowImport.ParseDayOfWeek([Enum].GetName(GetType(DayOfWeek), dayValue)))
            Assert.AreEqual(dayValue, ScootFlowImport.ParseDayOfWeek([Enum].GetName(GetType(DayOfWeek), dayValue).ToUpper()))

            'Otherwise only the first 2 chars are used
            Assert.AreEqual(dayValue, ScootFlowImport.ParseDayOfWeek([Enum].GetName(GetType(DayOfWeek), dayValue).Substring(0, 2)))
            Assert.AreEqual(dayValue, ScootFlowImport.ParseDayOfWeek([Enum].GetName(GetType(DayOfWeek), dayValue).ToUpper().Substring(0, 2)))
        Next
    End Sub

    <Test> <ExpectedException(GetType(ArgumentException))> Public Sub ParseEmptyStringThrows()
        Assert.AreEqual(CInt(ScootFlowImport.ParseDayOfWeek("")), 1)
    End Sub

    <Test> <ExpectedException(GetType(ArgumentException))> Public Sub ParseSpaceStringThrows()
        Assert.AreEqual(CInt(ScootFlowImport.ParseDayOfWeek(" ")), 1)
    End Sub

    <Test> <ExpectedException(GetType(ArgumentException))> Public Sub ParseEmptyStringAlsoThrows()
        Assert.AreEqual(CInt(ScootFlowImport.ParseDayOfWeek("")), 1)
    End Sub

    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test.txt", "N04144D", 9, 1, 111, 2, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test.txt", "N04144D", 9, 2, 222, 2, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test.txt", "N04144C", 9, 1, 111, 2, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test.txt", "N04144C", 9, 2, 222, 2, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 1.txt", "N04144C", 9, 5, 634, 2, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 1.txt", "N04144D", 9, 5, 774, 2, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 1.txt", "N04144C", 9, 10, 591, 2, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 1.txt", "N04144D", 9, 10, 821, 2, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 2.txt", "N01/437d", 5, 2, 390, 1, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 2.txt", "N01/437d", 5, 4, 380, 1, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 3.txt", "N04144C", 5, 5, 634, 2, True)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 3.txt", "N04144C", 5, 5, 634, 2, False)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 3.txt", "N04144C", 8, 10, 591, 2, True)>
    <TestCase("..\..\..\Source\Links\SCOOT\Tests\TestFiles\scoot test 3.txt", "N04144C", 9, 10, 1019, 2, False)>
    Public Sub CheckUnitFlowFromScootFile(file As String, nodeLabel As String, startHour As Integer, endHour As Integer, flow As Integer, tupleCount As Integer, Optional endHourOnNextLine As Boolean = False)
        Dim sortedAnalysisHours = ScootFlowImport.ReadScootMessages(file, endHour, endHourOnNextLine)

        Assert.AreEqual(tupleCount, sortedAnalysisHours.Count)
        Assert.IsTrue(sortedAnalysisHours.ContainsKey(nodeLabel))
        Assert.AreEqual(Math.Min(startHour, endHour), sortedAnalysisHours(nodeLabel).Item2)

        Assert.AreEqual(flow, sortedAnalysisHours(nodeLabel).Item3.hour, 0.5, "Hourly flow value: " & sortedAnalysisHours(nodeLabel).Item3.hour.ToString())
    End Sub

    <TestCase("00:14:56  M02  N01/437d Pd     900  Stops     416  Del      93  Flow     416  Cong     632  Raw     632  Flt       0", True)>
    <TestCase("Th 11:34:52 M02  N04144D  PERIOD    300  STP     582  DLY*10     25  FLO     723 CONG      0 RAW     12 FLTS      0", True)>
    <TestCase("dggtg srferter sevr M02 1234 Pd 900 Stops 333 Del 657 Flow 12 Cong 777 Raw 43554 Flt 0", False)>
    Public Sub ValidateScootLineReturnsExpected(line As String, identified As Boolean)
        Assert.AreEqual(CObj(ScootMessage.IsM02Message(line)), CObj(identified))
    End Sub

End Class
End Namespace
