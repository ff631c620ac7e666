' Reads three VISSIM result files (delay, queue counter and vehicle travel time) into dictionaries
' keyed by column name. Each reader uses the base class's FindTokenLine to skip to the header line
' that holds its section token. It splits that header on semicolons into column names, then
' matches each following semicolon-separated row to those names by position. On any exception a
' reader logs the error into DiscoveredMessages when asked and returns Nothing; on success it logs
' the item count and returns the dictionary.
Imports System.IO

Namespace Vissim.Results
Friend Class VissimFileResultReader
    Inherits VissimResultReaderBase

    Sub New(vissimCom As Object)

        MyBase.New(vissimCom)

    End Sub

    ''' <summary>
    ''' Only the first row's value for each column is kept, and later rows with the same key are
    ''' ignored. With reportMessages True, a non-numeric field makes ParseResultValue throw, which
    ''' aborts the whole file and returns Nothing; with it False, the field is stored as -1.
    ''' </summary>
    Public Overrides Function GetMessagesB(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue)

        Dim results As Dictionary(Of String, ResultValue) = New Dictionary(Of String, ResultValue)()

        Try

            Using reader As StreamReader = New StreamReader(filePath)
            If reader.EndOfStream Then
                Throw New Exception("File appears to be empty.")
            End If
            Dim searchToken As String = "$DELAYMEASUREMENTEVALUATION:"
            ' Removing the token leaves just the column names, so lst(j) lines up with field j of
            ' every data row.
            Dim lst As String() = FindTokenLine(reader, searchToken).Replace(searchToken, "").Split(";"c)

            Do
                Dim values As Array = reader.ReadLine().Split(";"c)
                If values.Length < 1 Then Continue Do

                For j = 0 To values.Length - 1
                    Dim key As String = lst(j)
                    Dim num As Double = ParseResultValue(CStr(values(j)), reportMessages)
                    If (Not results.ContainsKey(key)) Then
                        results.Add(key, New ResultValue(key, num))
                    End If
                Next
            Loop While Not reader.EndOfStream

            reader.Close()
            End Using

        Catch ex As Exception

            If reportMessages Then
                VissimFileHelper.AddResultMessage("Delay File", 0, ex.Message, Me.DiscoveredMessages)
            End If
            Return Nothing

        End Try

        If reportMessages Then
            VissimFileHelper.AddResultMessage("Delay File", results.Count, "Success", Me.DiscoveredMessages)
        End If

        Return results

    End Function

    ''' <summary>
    ''' Reads like GetMessagesB, but also sums the QLEN, QLENMAX and QSTOPS style columns across all
    ''' rows, so that the stored values can be replaced by per-row averages at the end.
    ''' </summary>
    Public Overrides Function GetMessagesC(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue)

        Dim results As Dictionary(Of String, ResultValue) = New Dictionary(Of String, ResultValue)()

        Try

            Using reader As StreamReader = New StreamReader(filePath)
            If reader.EndOfStream Then
                Throw New Exception("File appears to be empty.")
            End If
            Dim searchToken As String = "$QUEUECOUNTEREVALUATION:"
            Dim lst As String() = FindTokenLine(reader, searchToken).Replace(searchToken, "").Split(";"c)
            Dim queueCounters As List(Of String) = New List(Of String)()
            Dim qlenTotal As Double = 0
            Dim qlenMaxTotal As Double = 0
            Dim qstopsTotal As Double = 0
            Dim rowCount As Integer = 0

            Do

                Dim values As Array = reader.ReadLine().Split(";"c)
                If values.Length < 1 Then Continue Do

                For u = 0 To values.Length - 1

                    Dim key As String = lst(u)
                    Dim item As Double = ParseResultValue(CStr(values(u)), reportMessages)
                    If (Not results.ContainsKey(key)) Then
                        results.Add(key, New ResultValue(key, item))
                    End If
                    ' A field that is not a number reads as -1 here and adds nothing to the totals.
                    If item = -1 Then Continue For

                    ' Any name containing qlenmax also contains qlen, so the first test excludes
                    ' qlenmax to keep the two totals apart; a key such as QLEN(2) still adds to
                    ' qlenTotal.
                    If (key.ToLower().Contains("qlen") AndAlso Not key.ToLower().Contains("qlenmax")) Then
                        qlenTotal += item
                    ElseIf (key.ToLower().Contains("qlenmax")) Then
                        qlenMaxTotal += item
                    ElseIf (key.ToLower().Contains("qstops")) Then
                        qstopsTotal += item
                    ElseIf (key.ToLower().Contains("queuecounter")) Then
                        queueCounters.Add(CStr(item))
                    End If

                Next

                ' rowCount counts every data line read, whatever its contents, and is the divisor
                ' for the averages below.
                rowCount += 1

            Loop While Not reader.EndOfStream

            If (rowCount > 0) Then

                ' Example: QLEN values of 2, 4 and 6 over three rows give 12 / 3 = 4, which
                ' replaces the 2 stored from the first row. These three keys must be among the
                ' header columns, or the lookup throws and the method returns Nothing.
                results("QLEN").Value = qlenTotal / rowCount
                results("QLENMAX").Value = qlenMaxTotal / rowCount
                results("QSTOPS").Value = qstopsTotal / rowCount

            End If
            reader.Close()
            End Using

        Catch ex As Exception

            If reportMessages Then
                VissimFileHelper.AddResultMessage("Queue Counter File", 0, ex.Message, Me.DiscoveredMessages)
            End If
            Return Nothing

        End Try

        If reportMessages Then
            VissimFileHelper.AddResultMessage("Queue Counter File", results.Count, "Success", Me.DiscoveredMessages)
        End If

        Return results

    End Function

    ''' <summary>
    ''' Values here are converted with CDbl rather than ParseResultValue, so a non-numeric field
    ''' throws whatever reportMessages is, and the method returns Nothing.
    ''' </summary>
    Public Overrides Function GetMessagesD(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue)

        Dim results As Dictionary(Of String, ResultValue) = New Dictionary(Of String, ResultValue)()

        Try

            Using reader As StreamReader = New StreamReader(filePath)
            Dim searchToken As String = "$VEHICLETRAVELTIMEMEASUREMENTEVALUATION:"
            Dim lst As String() = FindTokenLine(reader, searchToken).Replace(searchToken, "").Split(";"c)
            Dim vehsTotal As Double = 0
            Dim travelTimeTotal As Double = 0
            Dim rowCount As Integer = 0
            Dim measurements As List(Of String) = New List(Of String)()

            Do

                Dim str As String = reader.ReadLine()
                Dim values As Array = str.Split(";"c)
                If values.Length < 1 Then Continue Do
                ' A blank line is skipped before rowCount is incremented, so it does not dilute
                ' the averages.
                If str.Length <= 0 Then Continue Do

                'populate dictionary
                For j = 0 To values.Length - 1

                    Dim column1 As String = lst(j)
                    Dim out2 As String = CStr(values(j))

                    ' The time-interval column is left out of both the dictionary and the totals.
                    If (column1.ToLower() = "timeint") Then Continue For

                    If (out2.Length = 0) Then
                        out2 = "0"
                    End If

                    If (Not results.ContainsKey(column1)) Then
                        results.Add(column1, New ResultValue(column1, CDbl(out2)))
                    End If

                    'for averaging
                    If (column1.ToLower().Contains("vehs")) Then
                        vehsTotal += CDbl(out2)
                    ElseIf (column1.ToLower().Contains("travtm")) Then
                        travelTimeTotal += CDbl(out2)
                    End If

                    'for storing discovered messages
                    If (column1.ToLower().Contains("vehicletraveltimemeasurement")) Then
                        measurements.Add(out2)
                    End If

                Next

                rowCount += 1

            Loop While Not reader.EndOfStream
            reader.Close()

            'record averages
            If (rowCount > 0) Then

                ' Example: VEHS(ALL) values of 10 and 20 on two rows give 30 / 2 = 15. Both keys
                ' must be header columns, or the lookup throws and Nothing is returned.
                results("VEHS(ALL)").Value = vehsTotal / rowCount
                results("TRAVTM(ALL)").Value = travelTimeTotal / rowCount

            End If
            End Using

        Catch ex As Exception

            If reportMessages Then
                VissimFileHelper.AddResultMessage("Journey Time File", 0, ex.Message, Me.DiscoveredMessages)
            End If
            Return Nothing

        End Try

        If reportMessages Then
            VissimFileHelper.AddResultMessage("Journey Time File", results.Count, "Success", Me.DiscoveredMessages)
        End If

        Return results

    End Function

End Class
End Namespace
