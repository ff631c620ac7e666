' Orders strings for sorting, with a selectable mode, direction and prefix handling. Compare
' applies the direction by negating doSort. doSort first tries IsStreoType for dash-separated
' number pairs; in Natural mode it then compares only the digits as numbers, and otherwise it
' falls back to a string comparison with a rule that puts one-character codes before two-character
' ones. The three settings live in private fields that are read on every call, so changing them
' between calls changes the ordering.
Namespace Framework.Utilities.Sorting

    ''' <summary>
    ''' Performs a string comparison where by the mode and direction can be set
    ''' </summary>
    Public Class GenericComparer
        Implements IComparer(Of String)

#Region " Constructors "
        ''' <summary>
        ''' Creates a new instance
        ''' </summary>
        Public Sub New()
            ' The defaults give an ascending natural ordering with prefixes kept.
            m_SortDirection = SortingOrder.Ascending
            m_SortMode = SortStrategy.Natural
            m_IgnorePrefix = False
        End Sub
#End Region

#Region " Nested Classes "

        Enum SortStrategy
            Alphabetic
            Natural
            Numeric
        End Enum

        Enum SortingOrder
            Ascending
            Descending
        End Enum
#End Region

#Region " Properties "
        ''' <summary>
        ''' Gets/Sets the sort mode. Configures how two values are compared.
        ''' </summary>
        Public Property SortMode() As SortStrategy
            Get
                Return m_SortMode
            End Get
            Set(ByVal value As SortStrategy)
                m_SortMode = value
            End Set
        End Property
        Private m_SortMode As SortStrategy
        ''' <summary>
        ''' Gets/Sets the sort direction.
        ''' </summary>
        Public Property SortDirection() As SortingOrder
            Get
                Return m_SortDirection
            End Get
            Set(ByVal value As SortingOrder)
                m_SortDirection = value
            End Set
        End Property
        Private m_SortDirection As SortingOrder

        Public Property IgnorePrefix As Boolean
            Get
                Return m_IgnorePrefix
            End Get
            Set(value As Boolean)
                m_IgnorePrefix = value
            End Set
        End Property
        Private m_IgnorePrefix As Boolean
#End Region

#Region "Compare"
        ''' <summary>
        ''' Compares two strings x/y, returns sign of positive if X>Y, negative if X<Y 0 for equals
        ''' </summary>
        Public Function Compare(x As String, y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare
            If Me.SortDirection = SortingOrder.Ascending Then
                Return doSort(x, y)
            Else
                ' Descending order simply reverses the sign, so ties stay at 0.
                Return -doSort(x, y)
            End If
        End Function
#End Region

#Region " Subs&Functions "
        ''' <summary>
        ''' Keeps only the digits and dots. The non-digit characters are collected first, and then
        ''' each of them is deleted from the input, so "J1.2" becomes "1.2". Numeric and empty
        ''' strings come back unchanged.
        ''' </summary>
        Private Function RemoveNumbers(s As String) As String
            If IsNumeric(s) Then Return s
            If s = "" Then Return s
            Dim out As String = s
            out = out.Replace(".", "")
            For i As Integer = 0 To 9
                out = out.Replace(CStr(i), "")
            Next

            For Each ch As Char In out
                s = s.Replace(CStr(ch), "")
            Next
            Return s
        End Function

        ''' <summary>
        ''' Keeps only digit characters, so any decimal point is dropped: 1.2 becomes 12.
        ''' </summary>
        Private Function RemoveLetters(s As String) As String
            Return New String(s.Where(Function(c As Char) Char.IsDigit(c)).ToArray())
        End Function

        Private Function doSort(ByVal a As String, ByVal b As String) As Integer
            Dim aa As String = a
            Dim bb As String = b
            Dim val As Integer
            val = IsStreoType(a, b)
            ' -99 marks a pair that is not a number pair. Real results are only -1, 0 or 1, so the
            ' marker cannot clash with them.
            If val <> -99 Then Return val
            If IgnorePrefix = True Then
                aa = RemoveNumbers(aa)
                bb = RemoveNumbers(bb)
            End If

            ' Digit-only strings pass the numeric test, so Natural mode normally returns from this
            ' block and the rules below serve the other modes. For example, Link10 against Link9
            ' compares 10 with 9 and gives 1.
            If SortMode = SortStrategy.Natural Then
                aa = RemoveLetters(aa)
                bb = RemoveLetters(bb)

                If (IsNumeric(aa) Or aa = "") And (IsNumeric(bb) Or bb = "") Then
                    ' A string with no digits counts as 0. Two text-only strings therefore tie
                    ' here and fall through to a comparison of the originals, which puts A before
                    ' B.
                    If aa = "" Then
                        aa = "0"
                    End If

                    If bb = "" Then
                        bb = "0"
                    End If
                    Dim daa As Double = CDbl(aa)
                    Dim dbb As Double = CDbl(bb)
                    If daa > dbb Then Return 1
                    If daa < dbb Then Return -1
                    ' we get here if numbers are equal
                    If a > b Then
                        Return 1
                    ElseIf a < b Then
                        Return -1
                    Else
                        Return 0
                    End If
                End If

            End If
            ' Special cases
            ' If one has marix type code only then return that as lower
            ' Spl CAses Handled

            If aa <> bb AndAlso (Not aa Is Nothing) And (Not bb Is Nothing) Then

                ' Among non-numeric codes where one side has two characters, a one-character code
                ' sorts first, so B comes before AA.
                If (Not (IsNumeric(aa))) And (Not (IsNumeric(bb))) AndAlso ((aa.Length = 2) Or (bb.Length = 2)) Then
                    If aa.Length = 1 Then
                        Return -1
                    ElseIf bb.Length = 1 Then
                        Return 1
                    End If
                End If
            End If
            'END Spl CAses Handled
            If aa > bb Then
                Return 1
            ElseIf aa < bb Then
                Return -1
            ElseIf Len(a) > Len(b) Then
                Return 1
            ElseIf Len(a) < Len(b) Then
                Return -1
            End If
            Return 0
        End Function
        Private Function IsStreoType(ByVal a As String, ByVal b As String) As Integer
            Dim aa As String() = Nothing
            Dim bb As String() = Nothing
            ' Handle Stereo Type Numbers eg 1-1
            If Not m_IgnorePrefix Or m_SortMode <> SortStrategy.Natural Then Return -99
            ' WE GET BELOW HERE ONLY IF M_ignore is true andthis is a natural sort, check that both strings are number pairs
            If a.StartsWith("-") Then Return -99
            If b.StartsWith("-") Then Return -99
            ' Each string must split into exactly two numeric parts, as in 2-10.
            aa = a.Split("-".ToCharArray)
            bb = b.Split("-".ToCharArray)
            If aa.Length <> 2 Then Return -99
            If bb.Length <> 2 Then Return -99
            If Not IsNumeric(aa(0)) Then Return -99
            If Not IsNumeric(aa(1)) Then Return -99
            If Not IsNumeric(bb(0)) Then Return -99
            If Not IsNumeric(bb(1)) Then Return -99
            ' Stris two numbers with dash, now sort
            If CInt(aa(0)) > CInt(bb(0)) Then Return 1
            If CInt(aa(0)) < CInt(bb(0)) Then Return -1
            If CInt(aa(1)) > CInt(bb(1)) Then Return 1
            If CInt(aa(1)) < CInt(bb(1)) Then Return -1
            Return 0
        End Function
#End Region

    End Class

End Namespace
