' A Single sample buffer with a count and a settable position into it.
Namespace InteractionEvents

    Public Interface IAudioBuffer
        ReadOnly Property Buffer() As Single()
        ReadOnly Property BufferCount() As Integer
        Property BufferPosition() As Integer
    End Interface

End Namespace
