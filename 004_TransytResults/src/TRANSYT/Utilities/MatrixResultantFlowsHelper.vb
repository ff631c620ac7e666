Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults
Imports DataTypes

Namespace TRANSYT.Utilities
    ''' <summary>
    ''' Reads the cells of the OD matrix grids for the data file's current time segment: the
    ''' origin-destination key of a flow element, its entry flows by mode, its journey times and
    ''' distances, and the resultant flows the paths carry between each pair of locations.
    ''' </summary>
    Public Class MatrixResultantFlowsHelper

        Private ReadOnly _dataFile As DataFileNS.DataFileTransyt

        ''' <summary>
        ''' The traffic type whose normal flow GetTrafficTypeFlow reads.
        ''' </summary>
        Public Property TrafficTypeIndex As Integer

        ''' <summary>
        ''' Set by DetectNonInternalMatrices when a matrix it was given carries resultant flows.
        ''' </summary>
        Public Property AMatrixHasResultantFlows As Boolean

        Public Sub New(ByVal dataFileIn As DataFileNS.DataFileTransyt)
            _dataFile = dataFileIn
        End Sub

        Private ReadOnly Property CurrentTimeSegment As Integer
            Get
                Return _dataFile.TimeSegmentManager.CurrentTimeSegment
            End Get
        End Property

        Private Function Current(ByVal element As ODMatrixFlowMatrixFlowelement) As OdMatrixFlowResult
            Return element.FlowsAndResultss(CurrentTimeSegment)
        End Function

#Region "Keys"

        ''' <summary>
        ''' The element's origin and destination location, in that order.
        ''' </summary>
        Public Function GetFromToLocations(ByVal element As ODMatrixFlowMatrixFlowelement) As Tuple(Of String, String)
            Return New Tuple(Of String, String)(element.FromLocation.Value, element.ToLocation.Value)
        End Function

#End Region

#Region "Entry flows"

        Public Function GetFixedPcuFlow(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).NormalFlowPCU
        End Function

        Public Function GetFixedVehicleFlow(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).NormalFlowVeh
        End Function

        Public Function GetBusFlow(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).BusFlow
        End Function

        Public Function GetTramFlow(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).TramFlow
        End Function

        Public Function GetPedestrianFlow(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).PedestrianFlow
        End Function

        ''' <summary>
        ''' The normal flow of the traffic type TrafficTypeIndex names, or Nothing when the element
        ''' holds no flow for that type.
        ''' </summary>
        Public Function GetTrafficTypeFlow(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            For Each typeFlow As ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows In Current(element).NormalFlowss
                If typeFlow.Type.Value = TrafficTypeIndex Then
                    Return typeFlow.NormalFlow
                End If
            Next
            Return Nothing
        End Function

#End Region

#Region "Journey times and distances"

        Public Function GetNormalizedDestination(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).AvgJourneyTime
        End Function

        Public Function GetNormalizedDestinationCar(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).NormalJourneyTime
        End Function

        Public Function GetNormalizedDestinationBus(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).BusJourneyTime
        End Function

        Public Function GetNormalizedDestinationTram(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).TramJourneyTime
        End Function

        Public Function GetNormalizedDestinationPed(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).PedestrianJourneyTime
        End Function

        Public Function GetNormalizedDestinationDist(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).AvgJourneyDist
        End Function

        Public Function GetNormalizedDestinationCarDist(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).NormalJourneyDist
        End Function

        Public Function GetNormalizedDestinationBusDist(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).BusJourneyDist
        End Function

        Public Function GetNormalizedDestinationTramDist(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).TramJourneyDist
        End Function

        Public Function GetNormalizedDestinationPedDist(ByVal element As ODMatrixFlowMatrixFlowelement) As DoubleField
            Return Current(element).PedestrianJourneyDist
        End Function

#End Region

#Region "Resultant flows"

        ''' <summary>
        ''' For each origin and destination in nodes, the flow (PCU/hr) the matrix's paths carry
        ''' between them, warned when it differs from the entry flow asked for between them.
        ''' </summary>
        Public Function GetResultantFlows(ByVal matrix As ODMatrix, ByVal nodes As List(Of String)) As Dictionary(Of String, Dictionary(Of String, Object))
            Dim timeSegment As Integer = CurrentTimeSegment

            Dim demand As New Dictionary(Of Tuple(Of String, String), Double)
            For Each element As ODMatrixFlowMatrixFlowelement In matrix.FlowMatrix.Flowelements
                Dim flows As OdMatrixFlowResult = element.FlowsAndResultss(timeSegment)
                Dim key As Tuple(Of String, String) = GetFromToLocations(element)
                Dim total As Double = flows.NormalFlow.Value.hour + flows.BusFlow.Value.hour + flows.TramFlow.Value.hour + flows.PedestrianFlow.Value.hour
                demand(key) = If(demand.ContainsKey(key), demand(key), 0.0) + total
            Next

            Dim resultant As New Dictionary(Of Tuple(Of String, String), Double)
            For Each path As ODMatrixPathsPath In matrix.Paths.Paths
                Dim results As ODMatrixPathsPathFlowsAndResults = path.FlowsAndResultss(timeSegment)
                Dim key As New Tuple(Of String, String)(path.FromLocation.Value, path.ToLocation.Value)
                Dim total As Double = results.CalculatedTotalFlowPCU.Value.hour + results.PedestrianCalculatedFlow.Value.hour
                resultant(key) = If(resultant.ContainsKey(key), resultant(key), 0.0) + total
            Next

            Dim table As New Dictionary(Of String, Dictionary(Of String, Object))
            For Each origin As String In nodes
                Dim row As New Dictionary(Of String, Object)
                For Each destination As String In nodes
                    Dim key As New Tuple(Of String, String)(origin, destination)
                    Dim carried As Double = If(resultant.ContainsKey(key), resultant(key), 0.0)
                    Dim asked As Double = If(demand.ContainsKey(key), demand(key), 0.0)
                    row.Add(destination, New DataItemWithWarning(carried, asked))
                Next
                table.Add(origin, row)
            Next
            Return table
        End Function

        ''' <summary>
        ''' Records in AMatrixHasResultantFlows whether the matrix's paths carry any calculated
        ''' flow in any time segment. A local matrix counts as internal and is passed over.
        ''' </summary>
        Public Sub DetectNonInternalMatrices(ByVal matrix As ODMatrix, ByVal isLocal As Boolean)
            If isLocal Then Return

            For Each path As ODMatrixPathsPath In matrix.Paths.Paths
                For Each results As ODMatrixPathsPathFlowsAndResults In path.FlowsAndResultss
                    If results.CalculatedTotalFlowPCU.Value.hour > 0 Then
                        AMatrixHasResultantFlows = True
                        Return
                    End If
                Next
            Next
        End Sub

#End Region

    End Class
End Namespace
