' Reads arrays, strings and flags from a binary stream, building on BinaryReader and its
' little-endian reads. Fixed-length readers take their count from the caller. Prefixed readers
' first read a 16-bit marker and, only when it equals 1, two 32-bit header values, the first of
' which is the element count. Every array reader calls EnsureAvailable before allocating, so on a
' seekable stream a bad count fails before any array is created.
Imports System.IO

Namespace TransytImport
Friend Class BinaryArrayReader
    Inherits BinaryReader

    Public Sub New(input As System.IO.Stream)
        MyBase.New(input)
    End Sub


    Private Sub EnsureAvailable(count As Long, elementSize As Integer)
        If count < 0 Then Throw New InvalidDataException("Invalid array length: " & count.ToString())
        ' count is Long, so count * elementSize cannot overflow for any Integer count; the check
        ' runs only on seekable streams, and otherwise a short stream ends with
        ' EndOfStreamException from the reads themselves.
        If BaseStream.CanSeek AndAlso count * elementSize > BaseStream.Length - BaseStream.Position Then
            Throw New EndOfStreamException()
        End If
    End Sub


    Public Function ReadInt16Array(numOfElements As Integer) As Short()
        EnsureAvailable(numOfElements, 2)
        ' A count of 0 gives array(-1), which is an empty array, and no bytes are read.
        Dim array(numOfElements - 1) As Short
        For i As Integer = 0 To array.Length - 1
            array(i) = ReadInt16()
        Next
        Return array
    End Function


    Public Function ReadPrefixedInt16Array() As Short()
        ' Any marker other than 1 returns Nothing after consuming only those 2 bytes.
        If ReadInt16() <> 1 Then Return Nothing

        Dim numOfElements As Integer = ReadInt32()
        Dim FirstElement As Integer = ReadInt32()

        EnsureAvailable(numOfElements, 2)
        Dim array(numOfElements - 1) As Short
        For i As Integer = 0 To array.Length - 1
            array(i) = ReadInt16()
        Next
        Return array
    End Function


    Public Function ReadInt32Array(numOfElements As Integer) As Integer()
        EnsureAvailable(numOfElements, 4)
        Dim array(numOfElements - 1) As Integer
        For i As Integer = 0 To array.Length - 1
            array(i) = ReadInt32()
        Next
        Return array
    End Function


    Public Function ReadPrefixedInt32Array() As Integer()
        If ReadInt16() <> 1 Then Return Nothing

        Dim interimArray As Int32()

        Dim numOfElements As Integer = ReadInt32()
        Dim FirstElement As Integer = ReadInt32()

        EnsureAvailable(numOfElements, 4)
        interimArray = New Int32(numOfElements - 1) {}

        For i As Integer = 0 To interimArray.Length - 1
            interimArray(i) = ReadInt32()
        Next

        Return interimArray
    End Function


    Public Function ReadSingleArray(numOfElements As Integer) As Single()
        ' The bound is an upper index, so numOfElements + 1 values are read: 3 reads 4 singles, or
        ' 16 bytes, and the check uses the same count.
        EnsureAvailable(CLng(numOfElements) + 1, 4)
        Dim array(numOfElements) As Single
        For i As Integer = 0 To array.Length - 1
            array(i) = ReadSingle()
        Next
        Return array
    End Function


    Public Function ReadPrefixedSingleArray() As Single()
        If ReadInt16() <> 1 Then Return Nothing

        Dim interimArray() As Single

        Dim numOfElements As Integer = ReadInt32()
        Dim FirstElement As Integer = ReadInt32()

        EnsureAvailable(numOfElements, 4)
        ReDim interimArray(numOfElements - 1)

        For i As Integer = 0 To interimArray.Length - 1
            interimArray(i) = ReadSingle()
        Next

        Return interimArray
    End Function


    Public Function ReadPrefixedString() As String
        Dim numOfElements As Short
        numOfElements = ReadInt16()
        ' The count is in characters decoded with the reader's encoding, so the number of bytes
        ' consumed can exceed it.
        Dim cArray() As Char = ReadChars(numOfElements)

        Return New String(cArray)
    End Function


    Public Function ReadTrimmedString(numOfElements As Integer) As String
        Dim cArray() As Char

        cArray = ReadChars(numOfElements)

        ' Trim strips leading and trailing spaces from the fixed-width field.
        Return Trim(New String(cArray))

    End Function


    Public Function ReadFlag() As Boolean
        ' Any non-zero value gives True.
        Return CBool(ReadInt16())
    End Function
End Class
End Namespace
