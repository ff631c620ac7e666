' Builds a model for the current time segment and records a performance index for one approach or
' CTM link at each stage shift across a signal cycle. Path segments are rebuilt from traffic
' streams before the network is built. The model run is then taken for the current time segment.
' Only a model that is an INetwork is evaluated; any other model is disposed and yields an empty
' dictionary. GetPI and SumPI read results back from that same model after each recompute.
Imports TRANSYT.Model.TrafficStreams
Imports App.NetworkSimulation
Imports ModelNetworks
Imports NetworkModel
Imports SignalControl

Namespace PerformanceCalculation
Friend Class CyclePerformanceCalculator

    ''' <summary>
    ''' Keys run from 0 to the cycle length inclusive, so a cycle of 60 gives 61 entries. Each key
    ''' is the number of one-step stage shifts applied before that evaluation.
    ''' </summary>
    Public Shared Function CalculatePerformanceByCycle(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt, networkObject As Object, timeIncrements As Integer) As Dictionary(Of Integer, Double)

        ConvertTrafficStreamsToPathSegments.BuildPathSegments(dataFileTransyt)

        Dim state = TransytModelBuilder.BuildNetwork(dataFileTransyt.TransytData)

        Dim model = OptimisationRunner.BuildModelRuns(dataFileTransyt, state, False)(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment)


        If Not (TypeOf model Is INetwork) Then
            model.Dispose()
            Return New Dictionary(Of Integer, Double)
        End If
        Dim ccModel = DirectCast(model, INetwork)

        Dim VP = GetCCVehicleStream(ccModel, networkObject)

        ' The network cycle time is used only when no controller is found for the object.
        Dim cycleLength = dataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value

        If VP IsNot Nothing Then
            cycleLength = VP.ControllerStream.CycleTime
        End If

        Dim returnVal = New Dictionary(Of Integer, Double)

        For i = 0 To cycleLength
            model.ComputeValue(0, True)
            returnVal.Add(i, GetPI(ccModel, networkObject))

            If VP IsNot Nothing Then
                ' Shifts add up on the model's controller, so entry i is measured after i shifts
                ' in total.
                VP.ControllerStream.ShiftStages(1)
            End If

        Next
        ccModel.Dispose()

        Return returnVal

    End Function

    ''' <summary>
    ''' Approaches are looked up by Id and CTM links through stoplinesByID; any other type throws.
    ''' </summary>
    Private Shared Function GetCCVehicleStream(model As INetwork, networkObject As Object) As CompositeController

        If TypeOf (networkObject) Is Approach Then
            Return model.InputData(DirectCast(networkObject, Approach).Id).Stopline._phase
        ElseIf TypeOf (networkObject) Is CtmLink Then
            Return model.InputData.stoplinesByID(DirectCast(networkObject, CtmLink)._id)._phase
        Else
            Throw New NotImplementedException("Unknown Type of Network Object!")
        End If
    End Function

    ''' <summary>
    ''' An approach is summed on its own, while a CTM link sums every approach attached to its
    ''' stopline.
    ''' </summary>
    Private Shared Function GetPI(model As INetwork, networkObject As Object) As Double

        If TypeOf (networkObject) Is Approach Then
            Dim ccLink = model.InputData(DirectCast(networkObject, Approach).Id)
            Dim l = New List(Of Approach)
            l.Add(ccLink)
            Return SumPI(model, l)
        ElseIf TypeOf (networkObject) Is CtmLink Then
            Dim ccStopLine = model.InputData.stoplinesByID(DirectCast(networkObject, CtmLink)._id)
            Dim links = New List(Of Approach)
            links.AddRange(ccStopLine.Links)
            Return SumPI(model, links)
        Else
            Throw New NotImplementedException("Unknown Type of Network Object!")
        End If
    End Function

    ''' <summary>
    ''' Recomputes the model, then adds FinalPerformanceIndex only for links flagged IncludeInPi, so
    ''' an empty or fully excluded list gives 0.
    ''' </summary>
    Private Shared Function SumPI(model As INetwork, links As List(Of Approach)) As Double
        model.ComputeValue(0, True)
        Dim total As Double = 0
        For Each link In links
            If link.IncludeInPi = True Then
                total = total + model(link).Results.FinalPerformanceIndex
            End If
        Next
        Return total
    End Function

End Class
End Namespace
