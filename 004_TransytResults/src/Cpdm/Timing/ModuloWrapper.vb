Namespace Cpdm.Timing
Class ModuloWrapper

    ''' <summary>
    ''' Given an item that when incremented can move off the end of a zero based list of items, "wrap" it back round to the start of the list
    ''' for a list of objects this is similar to e.g. looped selection in a listbox or combo box.
    ''' </summary>
    ''' <param name="value">current value e.g. tick of simsystem</param>
    ''' <param name="maximum">maximum value, end of list e.g. total ticks in simsystem</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function WrapIntoRange(value As Integer, maximum As Integer) As Integer

        ' Example with maximum 5: 7 gives 2 and −3 gives 2. Maximum must be positive, because a
        ' zero maximum makes Mod throw DivideByZeroException.
        If value >= maximum Then
            value = value Mod maximum
        End If

        If value < 0 Then
            ' VB Mod keeps the sign of the dividend (−3 Mod 5 = −3), so negative values are raised
            ' by repeated addition instead.
            While value < 0
                value = value + maximum

            End While

        End If
        Return value
    End Function
End Class

End Namespace
