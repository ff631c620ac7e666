' Pairs a stored value with its display text; both are fixed at construction and exposed
' read-only.
Namespace App.GridLayouts
    Friend Class ComboOption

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




        ''' <summary>
        ''' Returns the label, not the value, for any ToString-based rendering.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _displayValue
        End Function

        ''' <summary>
        ''' Takes the value first, then the display text.
        ''' </summary>
        Sub New(valueIn As String, displayValueIn As String)
            _value = valueIn
            _displayValue = displayValueIn
        End Sub

    End Class


End Namespace
