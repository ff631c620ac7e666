Imports ModelNetworks
Imports NetworkModel
Imports TRANSYTDataModel


Namespace Aimsun.Session
''' <summary>
''' Session that pairs a NetworkPlan with an AimsunController so the pair can be driven through
''' ISimulationRunner.
''' </summary>
Public Class TransytAimsunSession
    Implements ISimulationRunner


    Private _inputData As NetworkPlan
    Private _aimsunController As AimsunController
    Private _firstRun As Boolean = True
    Private _runCount As Integer = 0
    Private _transytData As TRANSYTData.TRANSYTDATA

    ''' <summary>
    ''' Exposes the plan only as INetworkModel, the type ISimulationRunner asks for.
    ''' </summary>
    Private ReadOnly Property InputData As INetworkModel Implements ISimulationRunner.InputData
        Get
            Return _inputData
        End Get
    End Property


    Public Sub New(inputDataIn As NetworkPlan, aimsunConnectorIn As AimsunController, dataIn As TRANSYTData.TRANSYTDATA)

        ' keep references to the input data
        _inputData = inputDataIn
        _aimsunController = aimsunConnectorIn
        _transytData = dataIn
        _firstRun = True


    End Sub


    Public Sub Execute() Implements ISimulationRunner.Execute

    End Sub

    ''' <summary>
    ''' Sends the plan's current green periods to Aimsun, runs it once per seed and returns the
    ''' mean performance index. The arguments are not used; the zero-PI check is made on the first
    ''' run only.
    ''' </summary>
    Public Function ComputeValue(threshold As Double, updateResults As Boolean) As Double Implements ISimulationRunner.ComputeValue
        _inputData.signals.ApplyGreenPeriods()
        _aimsunController.BuildAndSendSignals(_inputData.signals)
        Dim performanceIndex = _aimsunController.RunSimulation(_transytData, _firstRun)
        _firstRun = False
        Return performanceIndex
    End Function


    ''' <summary>
    ''' Private, so this can only be called through an ISimulationRunner reference. It drops the
    ''' plan and the controller.
    ''' </summary>
    Private Sub Dispose() Implements ISimulationRunner.Dispose

        _inputData = Nothing
        _aimsunController = Nothing

    End Sub


End Class
End Namespace
