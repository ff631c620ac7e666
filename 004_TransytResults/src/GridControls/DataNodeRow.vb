' Pairs a model object with the grid row that shows it; the row is assigned after construction.
Imports Core

Namespace GridControls
    Public Class DataNodeRow
        Public ReadOnly _dataNode As IModelObject
        Public _row As DataGridViewRow = Nothing

        Public Sub New(ByVal dataNodeIn As IModelObject)
            Me._dataNode = dataNodeIn
        End Sub
    End Class
End Namespace
