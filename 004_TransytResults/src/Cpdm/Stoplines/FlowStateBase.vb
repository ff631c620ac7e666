' Base holder for one timestep's flows. It keeps a reference to the input state, three flows that
' can only be written through their setter methods, a running flow sum and a saved copy of the go
' flow. Reset zeroes all five values but keeps the input reference.
Namespace Cpdm.Stoplines
    Public MustInherit Class FlowStateBase
        ''' <summary>
        ''' The input state is fixed at construction and is not cleared by Reset.
        ''' </summary>
        Public ReadOnly Input As NetworkModel.ResettableFlowState

        Private _potentialOutFlow As Double = 0
        Public ReadOnly Property PotentialOutFlow() As Double
            Get
                Return Me._potentialOutFlow
            End Get
        End Property

        Private _resultGoFlow As Double = 0
        Public ReadOnly Property ResultGoFlow() As Double
            Get
                Return Me._resultGoFlow
            End Get
        End Property

        Private _resultOutFlow As Double = 0
        Public ReadOnly Property ResultOutFlow() As Double
            Get
                Return Me._resultOutFlow
            End Get
        End Property

        '-----------------------------------------------------------

        Public FlowSum As Double = 0
        ''' <summary>
        ''' Holds whatever ResultGoFlow was at the last SnapshotGoFlow call, so it stays the same if
        ''' the go flow is set again later.
        ''' </summary>
        Public GoFlowSnapshot As Double = 0

        '-------------------------------------------------------------
        Public Sub SetResultGoFlow(value As Double)
            Me._resultGoFlow = value
        End Sub

        Public Sub SetPotentialOutFlow(value As Double)
            Me._potentialOutFlow = value
        End Sub

        Public Sub SetResultOutFlow(value As Double)
            Me._resultOutFlow = value
        End Sub

        Public Sub SnapshotGoFlow()
            Me.GoFlowSnapshot = Me.ResultGoFlow
        End Sub
        '-------------------------------------------------------------

        Public Sub New(inputDataIn As NetworkModel.ResettableFlowState)
            Me.Input = inputDataIn
        End Sub

        ''' <summary>
        ''' Overridable so that subclasses can clear their own fields after calling this one.
        ''' </summary>
        Public Overridable Sub Reset()
            Me._potentialOutFlow = 0
            Me._resultGoFlow = 0
            Me._resultOutFlow = 0
            Me.FlowSum = 0
            Me.GoFlowSnapshot = 0
        End Sub

    End Class
End Namespace
