' Holds one read-only name, value and units text entry, set only in the constructor and defaulting
' to empty units; InfoBox stores these and draws each one as a label line followed by a bold value
' and units line.
Namespace Graphing
Public Class DataInfoItem
    Private _Name As String
    Private _Value As String
    Private _Units As String

    ReadOnly Property Name As String
        Get
            Return Me._Name
        End Get
    End Property

    ReadOnly Property Value As String
        Get
            Return Me._Value
        End Get
    End Property

    ReadOnly Property Units As String
        Get
            Return Me._Units
        End Get
    End Property

    Sub New(ByVal nameIn As String, ByVal valueIn As String, Optional ByVal unitsIn As String = "")
        Me._Name = nameIn
        Me._Value = valueIn
        Me._Units = unitsIn
    End Sub

End Class
End Namespace
