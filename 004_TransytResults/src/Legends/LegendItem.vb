' Pairs a legend entry's display name with its Colour, both fixed by the constructor; Legend
' matches entries by Name and fills their squares from Colour.
Imports App.Utilities

Namespace Legends
Public Class LegendItem
    Private _name As String
    Private _colour As Colour
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Colour As Colour
        Get
            Return _colour
        End Get
    End Property

    Sub New(NameIn As String, ColourIn As Colour)
        _name = NameIn
        _colour = ColourIn
    End Sub
End Class
End Namespace
