' Pairs a total queue with its uniform part in two forms. ComponentPair holds Fraction values and
' throws when either value is NaN. DelayComponents holds QueueState values and can be built from a
' ComponentPair plus a factor that is handed to each QueueState. In both, the random part is never
' stored; it is derived on each read as total minus uniform. Every operator combines the two
' stored parts separately and builds its result through the constructor.
Imports MeasureModel

Namespace Cpdm.Units
Friend Structure DelayComponents
    Private mQueue As QueueState
    Private mUniformComponent As QueueState
    Public ReadOnly Property queue As QueueState
        Get
            Return mQueue
        End Get
    End Property
    Public ReadOnly Property UniformComponent As QueueState
        Get
            Return mUniformComponent
        End Get
    End Property
    ''' <summary>
    ''' Computed with QueueState subtraction on every read, so it always follows the current total
    ''' and uniform values.
    ''' </summary>
    Public ReadOnly Property RandomComponent As QueueState
        Get
            Return mQueue - mUniformComponent
        End Get
    End Property
    Public Sub New(ByVal queueIn As QueueState, ByVal uniformComponentIn As QueueState)
        mQueue = queueIn
        mUniformComponent = uniformComponentIn
    End Sub
    ''' <summary>
    ''' Each Fraction of the pair is wrapped in its own QueueState, and both get the same factorIn.
    ''' </summary>
    Public Sub New(ByVal queueIn As ComponentPair, ByVal factorIn As Double)
        mQueue = New QueueState(queueIn.queue, factorIn)
        mUniformComponent = New QueueState(queueIn.UniformComponent, factorIn)
    End Sub
    ''' <summary>
    ''' Component-wise: totals combine with totals and uniform parts with uniform parts, and the
    ''' random part follows from the results.
    ''' </summary>
    Public Shared Operator +(l As DelayComponents, r As DelayComponents) As DelayComponents
        Return New DelayComponents(l.queue + r.queue, l.UniformComponent + r.UniformComponent)
    End Operator
    Public Shared Operator -(l As DelayComponents, r As DelayComponents) As DelayComponents
        Return New DelayComponents(l.queue - r.queue, l.UniformComponent - r.UniformComponent)
    End Operator
    Public Shared Operator *(l As DelayComponents, r As Double) As DelayComponents
        Return New DelayComponents(l.queue * r, l.UniformComponent * r)
    End Operator
End Structure
Friend Structure ComponentPair
    Private mQueue As Fraction
    Private mUniformComponent As Fraction
    Public ReadOnly Property queue As Fraction
        Get
            Return mQueue
        End Get
    End Property
    Public ReadOnly Property UniformComponent As Fraction
        Get
            Return mUniformComponent
        End Get
    End Property
    ''' <summary>
    ''' Derived on read like the QueueState version; it is not covered by the NaN checks in the
    ''' constructor.
    ''' </summary>
    Public ReadOnly Property RandomComponent As Fraction
        Get
            Return mQueue - mUniformComponent
        End Get
    End Property
    Public Sub New(ByVal queueIn As Fraction, ByVal uniformComponentIn As Fraction)
        mQueue = queueIn
        mUniformComponent = uniformComponentIn
        ' Both checks run after the fields are set. They also cover the results of +, - and *,
        ' since all three build through this constructor.
        If Double.IsNaN(mQueue.value) Then Throw New Exception("Queue is Odd!")
        If Double.IsNaN(mUniformComponent.value) Then Throw New Exception("Queue is Odd!")
    End Sub
    Public Shared Operator +(l As ComponentPair, r As ComponentPair) As ComponentPair
        Return New ComponentPair(l.queue + r.queue, l.UniformComponent + r.UniformComponent)
    End Operator
    Public Shared Operator -(l As ComponentPair, r As ComponentPair) As ComponentPair
        Return New ComponentPair(l.queue - r.queue, l.UniformComponent - r.UniformComponent)
    End Operator
    Public Shared Operator *(l As ComponentPair, r As Double) As ComponentPair
        Return New ComponentPair(l.queue * r, l.UniformComponent * r)
    End Operator
End Structure
End Namespace
