' Pairs a grid field with an integer index in an immutable holder; both values are set once by the
' constructor and read through properties.
Namespace FrameworkGui.Controls.DataGridFileBound
Public Class GridItemOrder
    Dim _index As Integer
    Dim _name As DataGridXmlField

    Public Sub New(ByVal nameIn As DataGridXmlField, ByVal indexIn As Integer)
        Me._name = nameIn
        Me._index = indexIn
    End Sub

    Public ReadOnly Property Index As Integer
        Get
            Return _index
        End Get
    End Property

    Public ReadOnly Property Name As DataGridXmlField
        Get
            Return _name
        End Get
    End Property
End Class
End Namespace
