' Pairs a stored value with its display text. ToString returns the display text, so controls that
' show items through ToString display the label while Value keeps the stored string.
Namespace App.Interaction
    Friend Class ValueOption

        Private _displayValue, _value As String

        Public ReadOnly Property DisplayValue As String
            Get
                Return _displayValue
            End Get
        End Property

        Public ReadOnly Property Value As String
            Get
                Return _value
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _displayValue
        End Function

        Public Sub New(valueIn As String, displayValueIn As String)
            _value = valueIn
            _displayValue = displayValueIn
        End Sub

    End Class
End Namespace
