' Mirrors one BoolDataItem's Boolean: the constructor copies the item's current value, and every
' assignment to Value writes straight back to the item through PushValue.
Imports DataTypes

Namespace App.Interaction
    Public Class BoolSetting

        Private _dataItem As BoolDataItem

        Private _value As Boolean

        Public Property Value As Boolean
            Get
                Return _value
            End Get

            Set(value As Boolean)
                _value = value
                Call PushValue()
            End Set
        End Property

        Public Sub PushValue()
            _dataItem.Value = _value
        End Sub

        Public Sub New(dataItemIn As BoolDataItem)
            _dataItem = dataItemIn
            _value = dataItemIn.Value
        End Sub

    End Class
End Namespace
