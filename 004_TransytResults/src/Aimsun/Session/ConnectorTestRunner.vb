' Tests an Aimsun connection on the local host. It connects, takes the first experiment and first
' control plan from the handshake, then calls result gathering 501 times and a single simulation
' run 50,001 times, with a message box before each phase.
Namespace Aimsun.Session
Friend Class ConnectorTestRunner

    Public Sub RunGatheringTest()

        Dim aimsunConnector As New AimsunController

        aimsunConnector.ConnectToAimsun("127.0.0.1", "9050")


        ' now gather the data
        '*********************
        Dim handShake = aimsunConnector.RequestHandshake()
        aimsunConnector.Transyt_Aimsun_Experiment = handShake.experiments(0)
        aimsunConnector.TRANSYT_Aimsun_ControlPlan = handShake.controlplans(0)

        MsgBox("Testing Results Gathering")
        For i = 0 To 500

            'get the pc results
            aimsunConnector.GetResults()

        Next

        MsgBox("Testing Running")
        For j = 0 To 50000

            'run network
            aimsunConnector.RunSimulationOnce(1, 42, False)

        Next

    End Sub

End Class
End Namespace
