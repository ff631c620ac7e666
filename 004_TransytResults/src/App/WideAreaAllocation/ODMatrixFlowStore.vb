Imports FlowAllocation.Paths

Namespace App.WideAreaAllocation
    ''' <summary>
    ''' Holds paths and flows under one key per OD combination.
    ''' </summary>
    Public Class ODMatrixFlowStore

        Private _paths As New Dictionary(Of String, ICollection(Of AssignedPath)) ' Paths of each OD combination
        Private _flows As New Dictionary(Of String, IDictionary(Of AssignedPath, FlowSet)) ' Flows on the paths of each OD combination

        Default Public ReadOnly Property Flows(key As String) As IDictionary(Of AssignedPath, FlowSet)
            Get
                ' An unknown key throws KeyNotFoundException.
                Return _flows(key)
            End Get
        End Property

        Public ReadOnly Property Paths(key As String) As ICollection(Of AssignedPath)
            Get
                Return Me._paths(key)
            End Get
        End Property

        Public Function HasPaths(key As String) As Boolean
            ' Checks only the paths table, not the flows table.
            If (Me._paths.ContainsKey(key)) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' The stored paths and flows hold one state of the data; any change may alter them, so
        ''' every OD combination is dropped.
        ''' </summary>
        Public Sub Clear()
            _paths.Clear()
            _flows.Clear()
        End Sub

    End Class

End Namespace
