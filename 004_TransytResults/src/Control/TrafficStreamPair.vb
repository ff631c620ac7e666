' Pairs a source TrafficStream with a destination stream and renders the pair as text, writing
' Nowhere when Destination is Nothing.
Imports LaneSimulationModel.Layout

Namespace Control
    Public Class TrafficStreamPair
        Public ReadOnly Source As TrafficStream
        Public ReadOnly Destination As TrafficStream

        Public Sub New(ByVal sourceIn As TrafficStream, ByVal destIn As TrafficStream)
            Source = sourceIn
            Destination = destIn
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(" from {0} to {1}", Source.Name, If(Destination IsNot Nothing, Destination.Name, "Nowhere"))
        End Function

        ''' <summary>
        ''' Key form: streams A and B give "A-B". Source must not be Nothing, since both methods
        ''' read its Name.
        ''' </summary>
        Public Function ToKey() As String
            Return String.Format("{0}-{1}", Source.Name, If(Destination IsNot Nothing, Destination.Name, "Nowhere"))
        End Function
    End Class
End Namespace
