Namespace TransytImport
''' ----------------------------------------------------------------------------------------------------
''' <summary>
''' Transyt Flat-file database card reader.
''' </summary>
''' ----------------------------------------------------------------------------------------------------
Friend Class CardFileReader
    Private readerStream As System.IO.StreamReader
    ' Holds the current read line (and nothing else)
    Private mstrCurrentLine As String
    ' Holds the 2 lines of data in memory at any time:
    ' the current read line and the next line.
    Private mstrNextLine As String
    Private mstrPreviousLine As String = ""
    Private mintLineNumber As Integer = 0
    Private mcardErrors As New List(Of ImportProblem), bFlagRead As Boolean = False

#Region " Constructor "

    Public Sub New(ByVal sourceFilePath As String)
        readerStream = My.Computer.FileSystem.OpenTextFileReader(sourceFilePath)

        'Get the first two lines read in
        mstrNextLine = readerStream.ReadLine

        ' Moves the prefetched line into current and prefetches the second, so the first line is
        ' current once construction ends.
        AdvanceLine()
    End Sub

    Public Sub New(ByVal sourceStream As System.IO.Stream)
        readerStream = New System.IO.StreamReader(sourceStream)

        'Get the first two lines read in
        mstrNextLine = readerStream.ReadLine

        AdvanceLine()
    End Sub

#End Region


#Region " Reading Card Data "

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Reading the Files - sections
    ''' </summary>
    ''' ----------------------------------------------------------------------------------------------------
    Public Function AdvanceLine() As Boolean
        ' After the end is flagged, calls return False and leave every line unchanged.
        If bFlagRead Then
            Return False
        End If

        ' Store the most recent line
        mstrPreviousLine = mstrCurrentLine

        ' Read the next line into the current line and increment the line number.
        mstrCurrentLine = mstrNextLine

        If readerStream.EndOfStream Then
            bFlagRead = True
            mstrNextLine = ""
            mintLineNumber += 1
        Else
            mstrNextLine = readerStream.ReadLine
            '  Incremented even when "Next line" is read just in case the end of one line
            '  is also the end of the file.
            mintLineNumber += 1
            ' A Ctrl-Z line ends reading. Because the next AdvanceLine returns False, that line
            ' never becomes current.
            If mstrNextLine = Chr(26) Then bFlagRead = True
        End If
        Return True
    End Function

    ' Utility function for parsing data directly as integers
    Private Function ParseIntegerFromCharArray(ByVal data As String) As Integer
        Try
            If data.Trim = "" Then Return 0
            ' Blank or non-numeric fields read as 0. Values outside the Integer range raise
            ' OverflowException, which is not caught here.
            Dim value As Integer = Integer.Parse(Trim(data))
            Return value
        Catch ex As System.FormatException
            ' 28.10.10: If the card is empty (hence cannot parse through format error) the value is set to zero
            Return 0
        End Try
    End Function

    Private Function ParseBooleanFromCharArray(ByVal data As String) As Boolean
        Try
            If data = "" Then Return False
            ' Any nonzero integer is True. Blank, whitespace-only or non-numeric fields are False.
            If Integer.Parse(Trim(data)) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As System.FormatException
            ' 28.10.10: If the card is empty (hence cannot parse through format error) the value is set to zero
            Return False
        End Try
    End Function


    Private Function ParseSingleFromCharArray(ByVal data As String) As Single
        Try
            If data = "" Then Return 0.0
            Dim value As Single = Single.Parse(Trim(data))
            Return value
        Catch ex As System.FormatException
            ' 28.10.10: If the card is empty (hence cannot parse through format error) the value is set to zero
            Return 0.0
        End Try
    End Function

    ''' <summary>
    ''' Start is 1-based and the default width is 5 columns, so GetIntField(6) reads columns 6 to
    ''' 10. A line too short for the field gives 0.
    ''' </summary>
    Public Function GetIntField(ByVal start As Integer, Optional ByVal length As Integer = 5) _
    As Integer
        Return ParseIntegerFromCharArray(Mid$(mstrCurrentLine, start, length))
    End Function

    Public Function GetBoolField(ByVal start As Integer, Optional ByVal length As Integer = 5) _
    As Boolean
        Return ParseBooleanFromCharArray(Mid$(mstrCurrentLine, start, length))
    End Function

    Public Function GetDoubleField(ByVal start As Integer, Optional ByVal length As Integer = 5) _
    As Double
        ' The value is parsed as Single, so precision is limited to Single even though a Double is
        ' returned. The current culture decides the decimal separator.
        Return ParseSingleFromCharArray(Mid$(mstrCurrentLine, start, length))
    End Function

    Public Function GetStringField(ByVal start As Integer, Optional ByVal length As Integer = 5) _
    As String
        Return Trim(Mid$(mstrCurrentLine, start, length))
    End Function

    Public Overloads Function ToString() As String
        Return mstrCurrentLine
    End Function

    Public Function GetCurrentRecordCode() As String
        Return GetStringField(1)
    End Function

    Public Function GetNextRecordCode() As String
        ' Lines shorter than 5 characters give no code at all.
        If mstrNextLine.Length < 5 Then Return ""
        Return Trim(Left(mstrNextLine, 5))
    End Function

    Public Function GetPreviousRecordCode() As String
        If Len(mstrPreviousLine) < 5 Then Return ""
        Return Trim(Left(mstrPreviousLine, 5))
    End Function

    Public Function GetPreviousLine() As String
        Return mstrPreviousLine
    End Function

#End Region

#Region " Reading File Properties "
    Public Function IsAtEnd() As Boolean
        ' EndOfStream becomes true as soon as the last line is prefetched. This therefore reports
        ' the end while the last line is still in the lookahead, not yet current.
        Return GetCurrentRecordCode() = Chr(26) Or readerStream.EndOfStream
    End Function

    Public Function GetFirstIntField() As Integer
        Return GetIntField(1)
    End Function

    Public Function GetLineNumber() As Integer
        Return mintLineNumber
    End Function

    Public Function GetLineLength() As Integer
        Return RTrim(mstrCurrentLine).Length()
    End Function

    Public Sub AddCardError(ByVal value As String)
        ' Records the record code and line number current at the time of the call.
        mcardErrors.Add(New ImportProblem(value, GetCurrentRecordCode, mintLineNumber))
    End Sub

    Public ReadOnly Property CardErrors() As List(Of ImportProblem)
        Get
            Return mcardErrors
        End Get
    End Property
#End Region
    Public Sub CloseReader()

        readerStream.Close()
    End Sub

End Class
End Namespace
