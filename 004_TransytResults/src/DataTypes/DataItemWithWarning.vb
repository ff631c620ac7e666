Namespace DataTypes
    ''' <summary>
    ''' A flow shown in a read-only matrix cell, with the flow it should have been. The cell text is
    ''' the whole flow, followed by the expected flow in brackets when the two differ once rounded.
    ''' </summary>
    Public Class DataItemWithWarning

        Private ReadOnly _value As Double
        Private ReadOnly _expected As Double

        Public Sub New(ByVal valueIn As Double, ByVal expectedIn As Double)
            _value = valueIn
            _expected = expectedIn
        End Sub

        Public ReadOnly Property GotWarning As Boolean
            Get
                Return Math.Round(_value) <> Math.Round(_expected)
            End Get
        End Property

        Public Overrides Function ToString() As String
            If GotWarning Then
                Return String.Format("{0} ({1})", _value.ToString("0"), _expected.ToString("0"))
            End If
            Return _value.ToString("0")
        End Function

    End Class
End Namespace
