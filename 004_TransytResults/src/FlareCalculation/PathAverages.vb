' Computes flow-weighted averages of journey time and distance along a predefined path for one
' time segment. Each average loops over every vehicle type from VehicleTypeHelper and asks a Sum
' function for that type's total along the path. It then weights that total by the path's
' calculated pcu/hour for that type. The Sum functions read the path's comma-separated items and
' rebuild a per-type identifier for any item with an arm/stream separator, so each vehicle type
' resolves to its own unmerged link. Items that match no link add nothing.
Imports FrameworkModelUnits
Imports Cpdm.Units
Imports DelayMetrics
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports App.Serialization
Imports App.TransytHelpers
Imports NetworkModel
Imports Datamodel = TRANSYTDataModel.TRANSYTData

Namespace FlareCalculation
Friend Class PathAverages

    ''' <summary>
    ''' Weighted mean over vehicle types: with 100 pcu/h at 60 s and 20 pcu/h at 90 s, the result is
    ''' (6000 + 1800) / 120 = 65 s.
    ''' </summary>
    Public Shared Function GetAverageJourneyTime(ByVal timeSegmentIndex As Integer, ByVal network As INetwork, ByVal odMatrix As Datamodel.ODMatrix, _
                                                   AimsunPath As Datamodel.ODMatrixPathsPath, _
                              ByVal vehicleTypes As List(Of TRANSYTDataModel.Utilities.VehicleType)) As AverageDelayPerPcu

        Dim SEGsum As Double = 0
        Dim PCUHoursum As Double = 0

        'SUMPRODUCT(pcuhourmatrix, journeytimematrix) / SUMPRODUCT(pcuhourmatrix, number(true))

        Dim PathPcuHour As Double
        Dim JourneyTime As Double
        For Each VehicleType As TRANSYTDataModel.Utilities.VehicleType In VehicleTypeHelper.AllVehicleTypes()
            PathPcuHour = AimsunPath.GetFlowsAndResultsItem(timeSegmentIndex).GetCalculatedFlow(VehicleType).pcu.hour
            JourneyTime = SumJourneyTime(timeSegmentIndex, network, AimsunPath, VehicleType)
            SEGsum += JourneyTime * PathPcuHour
            PCUHoursum += PathPcuHour
        Next

        Dim meanstops As AverageDelayPerPcu
        ' With no flow on the path for any type, the average is 0 s rather than a division by
        ' zero.
        If Not PCUHoursum = 0 Then
            meanstops = New AverageDelayPerPcu(SEGsum / PCUHoursum, Kind.Seconds)
        Else
            meanstops = New AverageDelayPerPcu(0, Kind.Seconds)
        End If

        Return meanstops

    End Function
    ''' <summary>
    ''' Total journey time per pcu, in seconds, along the path for one vehicle type, summed link by
    ''' link from each link's stopline results.
    ''' </summary>
    Public Shared Function SumJourneyTime(ByVal timeSegmentIndex As Integer, ByVal network As INetwork, AimsunPath As Datamodel.ODMatrixPathsPath, _
                                     vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Double

        Dim TRANSYTLinkReferences As List(Of String) = AimsunPath.PathItems.ValueCsv
        Dim UniquePathId As String = AimsunPath.UniqueID.Value

        Dim journeyTime As Double = 0.0

        For Each Transytlinkreference As String In TRANSYTLinkReferences

            If ArmTrafficStreamId.HasSeparator(Transytlinkreference) Then 'nested path item identified
                Dim thisPathItem As New ArmTrafficStreamId(Transytlinkreference)
                Dim link_Arm As String = thisPathItem.Arm
                Dim link_Stream As String = thisPathItem.TrafficStream

                ' The three-part identifier combines arm, stream and the path's unique ID prefixed
                ' with the vehicle type, so the same path item can resolve to a different link for
                ' each type.
                Transytlinkreference = ArmTrafficStreamId.BuildThreePartId(link_Arm, link_Stream, VehicleTypeHelper.PrefixWithVehicleType(UniquePathId, vehicleType))

            Else 'link identifier (single compound link TRANSYT identifier)
                'do nothing further
            End If

            Dim link As Approach
            ' Looked up in the unmerged link set. References with no link are skipped and add 0.
            link = network.InputData.LinksUnmerged(Transytlinkreference)
            If Not link Is Nothing Then
                Dim linkResults As IStoplineResults = network(link).Results
                journeyTime += XmlHelpers.UtilXmlIO.SafeDouble(linkResults.JourneyTimePerPcu.second)
            End If

        Next

        Return journeyTime

    End Function

    ''' <summary>
    ''' Uses the same weighting as GetAverageJourneyTime. With zero total flow it returns the plain
    ''' mean of the per-type distances of the types whose links are found instead of 0; for
    ''' example, two types each seeing 500 m give 500 m.
    ''' </summary>
    Public Shared Function GetAverageDistance(ByVal timeSegmentIndex As Integer, ByVal network As INetwork, ByVal odMatrix As Datamodel.ODMatrix, _
                                               AimsunPath As Datamodel.ODMatrixPathsPath, _
                          ByVal vehicleTypes As List(Of TRANSYTDataModel.Utilities.VehicleType)) As FrameworkModelUnits.UnitDistance

        Dim SEGsum As Double = 0
        Dim PCUHoursum As Double = 0
        Dim sum As Double = 0
        Dim typesWithLinks As Integer = 0

        'SUMPRODUCT(pcuhourmatrix, distancematrix) / SUMPRODUCT(pcuhourmatrix, number(true))

        Dim PathPcuHour As Double
        Dim Distance As Double
        ' With flow, 100 pcu/h over 400 m and 20 pcu/h over 700 m give (40000 + 14000) / 120 = 450
        ' m.
        For Each VehicleType As TRANSYTDataModel.Utilities.VehicleType In VehicleTypeHelper.AllVehicleTypes()
            PathPcuHour = AimsunPath.GetFlowsAndResultsItem(timeSegmentIndex).GetCalculatedFlow(VehicleType).pcu.hour
            Distance = SumDistance(timeSegmentIndex, network, AimsunPath, VehicleType)
            SEGsum += Distance * PathPcuHour
            sum += Distance
            ' A type counts toward the fallback mean only when its summed distance is positive.
            If Distance > 0 Then typesWithLinks += 1
            PCUHoursum += PathPcuHour
        Next

        Dim meanstops As FrameworkModelUnits.UnitDistance
        If Not PCUHoursum = 0 Then
            meanstops = New UnitDistance(SEGsum / PCUHoursum, Phase.Metre)
        Else
            ' Math.Max keeps the divisor at least 1, so when no type finds any link the result is
            ' 0 m.
            meanstops = New UnitDistance(sum / Math.Max(typesWithLinks, 1), Phase.Metre)
        End If

        Return meanstops

    End Function
    ''' <summary>
    ''' Total length in metres of the path's links for one vehicle type, with items resolved the
    ''' same way as in SumJourneyTime.
    ''' </summary>
    Public Shared Function SumDistance(ByVal timeSegmentIndex As Integer, ByVal network As INetwork, AimsunPath As Datamodel.ODMatrixPathsPath, _
                                     vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Double

        Dim TRANSYTLinkReferences As List(Of String) = AimsunPath.PathItems.ValueCsv
        Dim UniquePathId As String = AimsunPath.UniqueID.Value

        Dim distance As Double = 0.0

        For Each Transytlinkreference As String In TRANSYTLinkReferences

            If ArmTrafficStreamId.HasSeparator(Transytlinkreference) Then 'nested path item identified
                Dim thisPathItem As New ArmTrafficStreamId(Transytlinkreference)
                Dim link_Arm As String = thisPathItem.Arm
                Dim link_Stream As String = thisPathItem.TrafficStream

                Transytlinkreference = ArmTrafficStreamId.BuildThreePartId(link_Arm, link_Stream, VehicleTypeHelper.PrefixWithVehicleType(UniquePathId, vehicleType))

            Else 'link identifier (single compound link TRANSYT identifier)
                'do nothing further
            End If

            Dim link As Approach
            link = network.InputData.LinksUnmerged(Transytlinkreference)
            If Not link Is Nothing Then
                ' Distance depends only on link lengths, not on any stopline results.
                distance += XmlHelpers.UtilXmlIO.SafeDouble(link.Length.metre)
            End If

        Next

        Return distance

    End Function

End Class
End Namespace
