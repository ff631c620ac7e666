' Base class for the VISSIM result readers. It holds the COM object and a DiscoveredMessages list
' that the readers append status lines to, and it provides the network evaluation and error file
' readers. It also has two helpers that the derived readers share. FindTokenLine leaves the reader
' just past a file's header line, and ParseResultValue converts a field to a number, either
' throwing or returning -1 depending on reportMessages.
Imports System.IO
Imports App.Serialization
Imports App.Utilities

Namespace Vissim.Results
Friend MustInherit Class VissimResultReaderBase
    Implements IMessageCollector

    Private _vissim As Object
    Private _discoveredMessages As List(Of String)

    Public Property DiscoveredMessages As List(Of String) Implements IMessageCollector.DiscoveredMessages
        Get
            Return _discoveredMessages
        End Get
        Set(value As List(Of String))
            _discoveredMessages = value
        End Set
    End Property

    Public MustOverride Function GetMessagesB(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue) Implements IMessageCollector.GetMessagesB

    Public MustOverride Function GetMessagesC(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue) Implements IMessageCollector.GetMessagesC

    Public MustOverride Function GetMessagesD(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue) Implements IMessageCollector.GetMessagesD

    Public Sub New(vissim As Object)

        _vissim = vissim

        Me.DiscoveredMessages = New List(Of String)()

    End Sub

    ''' <summary>
    ''' Totals the vehicle counts from lines of the form (remain: N vehicles). Every failure is
    ''' swallowed: a missing file still yields a Remaining Vehicles entry of 0, but an empty file
    ''' returns an empty dictionary with no entry and no message.
    ''' </summary>
    Public Function GetMessagesE(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue) Implements IMessageCollector.GetMessagesE

        Dim results As New Dictionary(Of String, ResultValue)
        Dim num As Integer = 0
        Try

            Dim reader As StreamReader = New StreamReader(filePath)
            If reader.EndOfStream Then

                reader.Close()
                Return results

            Else

                Dim line As String = Nothing
                Do
                    line = reader.ReadLine().Trim()
                    If line.StartsWith("(remain: ") Then

                        Dim str As String = line
                        Try

                            str = str.Replace("(remain:", "")
                            str = str.Replace("vehicles).", "")
                            str = str.Trim()
                            ' Example: (remain: 12 vehicles). trims to 12 and adds 12. The total
                            ' is an Integer, so a fractional value is rounded when added. Text
                            ' that will not parse throws here, and that line is skipped.
                            num += ParseResultValue(str, True)

                        Catch exception1 As Exception

                        End Try

                    End If

                Loop While Not reader.EndOfStream
                reader.Close()

            End If

        Catch exception2 As Exception

        End Try
        Dim variable As ResultValue = New ResultValue("Remaining Vehicles", num)
        results.Add(variable.Name, variable)
        If reportMessages Then

            ' The count passed here is always 1, since only the Remaining Vehicles entry is added.
            VissimFileHelper.AddResultMessage("Error File", results.Count, "Assumed present.", Me.DiscoveredMessages)

        End If
        GetMessagesE = results

    End Function

    ''' <summary>
    ''' The header is found by SIMRUN; and keeps that text, so the column holding SIMRUN is renamed
    ''' to plain SIMRUN as a stable key. Only the first row's value per column is kept.
    ''' </summary>
    Public Function GetMessagesA(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue) Implements IMessageCollector.GetMessagesA

        Dim results As Dictionary(Of String, ResultValue) = New Dictionary(Of String, ResultValue)()
        Dim reader As StreamReader = Nothing

        Try

            reader = New StreamReader(filePath)
            If reader.EndOfStream Then
                Throw New Exception("File appears to be empty.")
            End If
            Dim searchToken As String = "SIMRUN;"
            Dim lst As String() = FindTokenLine(reader, searchToken).Split(";"c)

            Do
                Dim values As Array = reader.ReadLine().Split(";"c)
                If values.Length < 1 Then Continue Do

                For i = 0 To values.Length - 1
                    Dim str As String = lst(i)
                    If str.Contains("SIMRUN") Then
                        str = "SIMRUN"
                    End If
                    Dim num As Double = ParseResultValue(CStr(values(i)), reportMessages)
                    If (Not results.ContainsKey(str)) Then
                        results.Add(str, New ResultValue(str, num))
                    End If
                Next
            Loop While Not reader.EndOfStream

            reader.Close()

        Catch ex As Exception

            ' The reader is declared outside the Try so that it can be closed here when the
            ' failure comes after it was opened.
            If reader IsNot Nothing Then reader.Close()
            If reportMessages Then
                VissimFileHelper.AddResultMessage("Network Evaluation File", 0, ex.Message, Me.DiscoveredMessages)
            End If
            Return Nothing

        End Try

        If reportMessages Then
            VissimFileHelper.AddResultMessage("Network Evaluation File", results.Count, "Success", Me.DiscoveredMessages)
        End If

        Return results

    End Function

    ''' <summary>
    ''' Returns -1 for text that cannot be parsed when reportMessages is False. When it is True, it
    ''' throws a message naming the bad text, which the caller's Catch handles.
    ''' </summary>
    Protected Function ParseResultValue(valueText As String, reportMessages As Boolean) As Double

        Dim num As Double = -1

        Try

            num = XmlHelpers.UtilXmlIO.ParseDouble(valueText)

        Catch ex As Exception

            If reportMessages Then
                Throw New Exception(String.Format("Expected VISSIM result item is in an incorrect format. ({0}) cannot be converted into a decimal.", valueText.Trim()))
            End If

        End Try

        Return num

    End Function

    ''' <summary>
    ''' Reads trimmed lines until one contains searchToken (case-sensitive) and returns that line,
    ''' so the caller's next ReadLine gets the first data row. If the stream ends without the token,
    ''' the reader is closed and an exception naming the token is thrown.
    ''' </summary>
    Protected Function FindTokenLine(reader As StreamReader, searchToken As String) As String

        Dim line As String
        Do
            line = reader.ReadLine().Trim()
        Loop While Not line.Contains(searchToken) AndAlso Not reader.EndOfStream

        If reader.EndOfStream And Not line.Contains(searchToken) Then

            reader.Close()
            Dim cantFindLabel As String = (New CommaSeparatedList(searchToken, False)).ToString()
            Throw New Exception(String.Format("Cannot find one of the tokens {0} in the file. (Ensure Result Items selected in VISSIM and that VISSIM is set to English Language)", cantFindLabel))

        End If

        FindTokenLine = line

    End Function

End Class
End Namespace
