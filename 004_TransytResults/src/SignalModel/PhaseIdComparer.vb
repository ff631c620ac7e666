Imports Framework.Utilities.Sorting

Namespace SignalModel
    ''' <summary>
    ''' Sorts phases by Id alone using GenericComparer. Compare is private, so it is reachable only
    ''' through IComparer(Of PlanPhase).
    ''' </summary>
    Class PhaseIdComparer
        Implements Collections.Generic.IComparer(Of PlanPhase)
        Private _comparer As GenericComparer = New GenericComparer

#Region "Comparer Classes"
        ''' <summary>
        ''' Used for sorting a list of phases
        ''' </summary>
        ''' <param name="x">the first phase to be compared</param>
        ''' <param name="y">the second phase to be compared</param>
        ''' <returns>The comparison of the two phase ids</returns>
        ''' <remarks></remarks>
        Private Function Compare(ByVal x As PlanPhase, ByVal y As PlanPhase) As Integer Implements System.Collections.Generic.IComparer(Of PlanPhase).Compare
            Return _comparer.Compare(x.Id, y.Id)
        End Function
#End Region

    End Class
End Namespace
