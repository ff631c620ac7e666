' Runs the connected simulator as an ISimulationRunner, using the plan, connector and data given
' to the constructor. ComputeValue writes the plan's timings to the simulator and returns its
' averaged result. Dispose drops the plan and connector, after which ComputeValue fails with a
' NullReferenceException.
Imports ModelNetworks
Imports NetworkModel
Imports TRANSYTDataModel.TRANSYTData

Namespace Vissim.Results
    Public Class VissimSession
        Implements ISimulationRunner

        Private _data As TRANSYTDATA
        Private _inputData As NetworkPlan
        Private _isActive As Boolean = True
        Private _vissimConnector As VissimConnector

        Public Sub New(ByVal inputDataIn As NetworkPlan, ByVal vissimConnectorIn As VissimConnector, ByVal dataIn As TRANSYTDATA)
            _inputData = inputDataIn
            _vissimConnector = vissimConnectorIn
            _data = dataIn
            _isActive = True
        End Sub

        Public Sub Execute() Implements ISimulationRunner.Execute
        End Sub

        ''' <summary>
        ''' Writes the plan's current green periods to the simulator's signal files, then runs it
        ''' once per seed and returns the mean performance index. The arguments are not used.
        ''' </summary>
        Public Function ComputeValue(ByVal threshold As Double, ByVal updateResults As Boolean) As Double Implements ISimulationRunner.ComputeValue
            ' Applied first, so the signal timings pushed next carry the plan's current green
            ' periods.
            _inputData.signals.ApplyGreenPeriods()
            _vissimConnector.PushSignalTimings(_inputData.signals)
            Return _vissimConnector.RunAveragedPerformance(_data, True)
        End Function

        ''' <summary>
        ''' Private, so it can be reached only through the ISimulationRunner interface, as can
        ''' InputData below.
        ''' </summary>
        Private Sub Dispose() Implements ISimulationRunner.Dispose
            _inputData = Nothing
            _vissimConnector = Nothing
        End Sub

        Private ReadOnly Property InputData As INetworkModel Implements ISimulationRunner.InputData
            Get
                Return _inputData
            End Get
        End Property

    End Class
End Namespace
