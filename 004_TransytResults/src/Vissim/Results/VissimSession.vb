Imports ModelNetworks
Imports NetworkModel
Imports TRANSYTDataModel.TRANSYTData

Namespace Vissim.Results
    ''' <summary>
    ''' Execute does nothing. Dispose and InputData are Private, so they are reachable only through
    ''' an ISimulationRunner reference. After Dispose, InputData returns Nothing.
    ''' </summary>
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
