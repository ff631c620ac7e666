Namespace TransytFlowAllocation.LocalAllocation.EntryLaneBalancing
    ''' <summary>
    ''' Matrix of <see cref="ODPairBalancer"></see>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BalancingMatrix
        Private _balancers As New List(Of ODPairBalancer)
        Private _maxIterations As Integer = 1000

        ''' <summary>
        ''' List of <see cref="ODPairBalancer">ODPairBalancers</see>
        ''' </summary>
        Public ReadOnly Property Balancers As IList(Of ODPairBalancer)
            Get
                Return _balancers
            End Get
        End Property


        ''' <summary>
        ''' Constructs a balancing matrix
        ''' </summary>
        ''' <param name="balancersIn"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal balancersIn As List(Of ODPairBalancer), ByVal maxIterations As Integer)
            If balancersIn Is Nothing Then Throw New ArgumentNullException("balancersIn")

            ' The caller's list is kept, not copied, so later changes to it show in Balancers.
            _balancers = balancersIn
            _maxIterations = maxIterations
        End Sub

        ''' <summary>
        ''' Balances paths within ODPairBalancers until all are balanced or the iteration limit is reached, then distributes the results
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Balance()
            Dim iteration As Integer = 0

            ' Stops once every balancer's last transfer is negligible or after _maxIterations
            ' passes; an empty list or a limit of zero or less goes straight to distribution.
            While Not Me.Balancers.All(Function(balancer) balancer.HasNegligibleFlow()) And iteration < _maxIterations

                ' Balancers that have already settled are still stepped on each pass.
                For Each balancer In Me.Balancers
                    balancer.RebalanceOnce()
                Next
                iteration += 1
            End While

            ' Runs even when the limit was reached before all balancers settled.
            For Each balancer In Me.Balancers
                balancer.DistributeSummedFlow()
            Next

        End Sub

    End Class
End Namespace
