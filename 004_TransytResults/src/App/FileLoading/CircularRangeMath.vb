' Tests and combines integer ranges on a cycle that runs from 0 to CycleDur and wraps around; a
' range whose end is less than its start runs past the cycle end and resumes at 0. The three
' IsBetween tests differ only in which endpoints count as inside, and RangesOverlap is built on
' the open test. SplitWrappedRange normalises two ranges, cuts each wrapping one into a tail piece
' and a head piece, and intersects every piece of X with every piece of Y through
' CreateRangeSegment and GetOverlapSegment, which use the closed test.
Namespace App.FileLoading
Class CircularRangeMath
    ''' <summary>
    ''' Left is excluded and right is included. Equal left and right mean the whole cycle, so this
    ''' returns True for any value. With left 90 and right 10, the values 95 and 5 are inside and 50
    ''' is not.
    ''' </summary>
    Shared Function IsBetweenWrapping(ByVal int As Integer, ByVal left As Integer, right As Integer) As Boolean
        If left = right Then Return True
        If right > left AndAlso (left < int And right >= int) Then Return True
        If right < left AndAlso (int > left Or int <= right) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Both endpoints are inclusive. Equal left and right give False because neither branch
    ''' applies.
    ''' </summary>
    Shared Function IsBetweenWrappingRightClosed(ByVal int As Integer, ByVal left As Integer, right As Integer) As Boolean
        If right > left AndAlso (left <= int And right >= int) Then Return True
        If right < left AndAlso (int >= left Or int <= right) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' The value must be strictly inside, so neither endpoint counts. Equal left and right give
    ''' False.
    ''' </summary>
    Shared Function IsBetweenWrappingOpen(ByVal int As Integer, ByVal left As Integer, right As Integer) As Boolean
        If right > left AndAlso (left < int And right > int) Then Return True
        If right < left AndAlso (int > left Or int < right) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' returns the if two ranges overlap
    ''' </summary>
    Shared Function RangesOverlap(ByVal int1 As Integer, ByVal int2 As Integer, ByVal int3 As Integer, ByVal int4 As Integer) As Boolean
        ' A zero-length first range overlaps only if its single point lies strictly inside the
        ' second. If both ranges are zero-length, this returns False.
        If (int1 = int2) Then Return IsBetweenWrappingOpen(int1, int3, int4)
        If (int3 = int4) Then Return IsBetweenWrappingOpen(int3, int1, int2)
        ' Ranges that only touch do not overlap. For example, 10-20 against 20-30 fails every
        ' test, because 20 sits on an open boundary and neither the starts nor the ends match.
        If IsBetweenWrappingOpen(int1, int3, int4) _
            Or IsBetweenWrappingOpen(int2, int3, int4) _
            Or IsBetweenWrappingOpen(int3, int1, int2) _
            Or IsBetweenWrappingOpen(int4, int1, int2) _
            Or int1 = int3 _
            Or int2 = int4 Then Return True
        Return False
    End Function

    Shared Function SplitWrappedRange(ByVal int_FromX As Integer, ByVal int_ToX As Integer, ByVal int_FromY As Integer, ByVal int_ToY As Integer, ByVal CycleDur As Integer) As List(Of App.Utilities.TextRange)
        ' Equal start and end are taken to mean the full cycle, 0 to CycleDur.
        If int_FromX = int_ToX Then
            int_FromX = 0
            int_ToX = CycleDur
        End If
        If int_FromY = int_ToY Then
            int_FromY = 0
            int_ToY = CycleDur
        End If
        int_FromX = int_FromX Mod CycleDur
        int_ToX = int_ToX Mod CycleDur
        If int_FromX = CycleDur Then int_FromX = 0
        ' An end that reduces to 0 is put back at CycleDur. This keeps a range that ends on the
        ' cycle boundary, including the full cycle, from turning into a wrapped range.
        If int_ToX = 0 Then int_ToX = CycleDur

        int_FromY = int_FromY Mod CycleDur
        int_ToY = int_ToY Mod CycleDur
        If int_FromY = CycleDur Then int_FromY = 0
        If int_ToY = 0 Then int_ToY = CycleDur
        Dim tmpList As New List(Of App.Utilities.TextRange)
        ' A wrapping range is cut into From-to-CycleDur and 0-to-To, and each piece of X is
        ' intersected with each piece of Y. With CycleDur 100, X of 80-20 and Y of 10-90 give
        ' 80-90 and 10-20.
        If int_FromX > int_ToX Then
            If int_FromY > int_ToY Then
                tmpList.AddRange(CreateRangeSegment(int_FromX, CycleDur, int_FromY, CycleDur, CycleDur))
                tmpList.AddRange(CreateRangeSegment(0, int_ToX, int_FromY, CycleDur, CycleDur))
                tmpList.AddRange(CreateRangeSegment(int_FromX, CycleDur, 0, int_ToY, CycleDur))
                tmpList.AddRange(CreateRangeSegment(0, int_ToX, 0, int_ToY, CycleDur))
            Else
                tmpList.AddRange(CreateRangeSegment(int_FromX, CycleDur, int_FromY, int_ToY, CycleDur))
                tmpList.AddRange(CreateRangeSegment(0, int_ToX, int_FromY, int_ToY, CycleDur))
            End If
        Else
            If int_FromY > int_ToY Then
                tmpList.AddRange(CreateRangeSegment(int_FromX, int_ToX, int_FromY, CycleDur, CycleDur))
                tmpList.AddRange(CreateRangeSegment(int_FromX, int_ToX, 0, int_ToY, CycleDur))
            Else
                tmpList.AddRange(CreateRangeSegment(int_FromX, int_ToX, int_FromY, int_ToY, CycleDur))
            End If
        End If

        Return tmpList
    End Function

    Shared Function CreateRangeSegment(ByVal int_FromX As Integer, ByVal int_ToX As Integer, ByVal int_FromY As Integer, ByVal int_ToY As Integer, ByVal CycleDur As Integer) As List(Of App.Utilities.TextRange)
        Dim tmpList As New List(Of App.Utilities.TextRange)

        Dim t As Integer() = Nothing
        t = GetOverlapSegment(int_FromX, int_ToX, int_FromY, int_ToY)
        If t IsNot Nothing Then
            Dim minX As Integer = t(0)
            Dim maxX As Integer = t(1)
            If int_FromX = 0 And int_ToX = CycleDur And int_FromY = 0 And int_ToY = CycleDur Then
                minX = 0
                maxX = CycleDur
            End If
            tmpList.Add(New App.Utilities.TextRange(minX, maxX))
        End If

        Return tmpList
    End Function
    ''' <summary>
    ''' Returns the intersection as a start and end pair, or Nothing when the ranges do not meet.
    ''' The inclusive tests mean that segments which only touch give a zero-length result: 0-20 with
    ''' 20-40 gives 20-20.
    ''' </summary>
    Shared Function GetOverlapSegment(ByVal int_FromX As Integer, ByVal int_ToX As Integer, ByVal int_FromY As Integer, ByVal int_ToY As Integer) As Integer()
        If IsBetweenWrappingRightClosed(int_FromX, int_FromY, int_ToY) Then
            If IsBetweenWrappingRightClosed(int_ToX, int_FromY, int_ToY) Then
                Return {int_FromX, int_ToX}
            End If
            If IsBetweenWrappingRightClosed(int_ToY, int_FromX, int_ToX) Then
                Return {int_FromX, int_ToY}
            End If
        ElseIf IsBetweenWrappingRightClosed(int_FromY, int_FromX, int_ToX) Then
            If IsBetweenWrappingRightClosed(int_ToY, int_FromX, int_ToX) Then
                Return {int_FromY, int_ToY}
            End If
            If IsBetweenWrappingRightClosed(int_ToX, int_FromY, int_ToY) Then
                Return {int_FromY, int_ToX}
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Gives the distance forward from a to b around the cycle. With a 90, b 10 and CycleDur 100
    ''' the result is 20; equal values give 0.
    ''' </summary>
    Shared Function GetWrappedLength(a As Integer, b As Integer, CycleDur As Integer) As Integer
        If b < a Then b += CycleDur
        Return b - a
    End Function


End Class
End Namespace
