' Reads simulation results from a live VISSIM COM object rather than from result files. Each of
' the three methods fetches every object in one network collection: delay measurements, queue
' counters or vehicle travel time measurements. It sums named attributes across those objects,
' divides by the object count, and returns a new dictionary keyed by short attribute names. All
' calls go through a plain Object, so collection and attribute names are resolved by the COM
' server at run time. When reportMessages is true, each method also records a message in the base
' class's DiscoveredMessages with the number of keys it found.
Namespace Vissim.Results
''' <summary>
''' Reads results straight from the VISSIM COM object instead of from files. Keys are mixed case
''' ("QLen", "TravTm"), unlike the upper-case file keys, and dictionary lookups are case-sensitive.
''' </summary>
Friend Class VissimComResultReader
    Inherits VissimResultReaderBase

    ''' <summary>
    ''' Holds the same object given to the base constructor; keeping it typed as Object makes every
    ''' member access on it late-bound.
    ''' </summary>
    Private _vissimCom As Object

    Public Sub New(vissim As Object)

        MyBase.New(vissim)
        Me._vissimCom = vissim

    End Sub

    Public Overrides Function GetMessagesB(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue)

        Dim results As Dictionary(Of String, ResultValue) = New Dictionary(Of String, ResultValue)()
        ' GetAll returns the whole collection as an array, so the averages cover every delay
        ' measurement in the network.
        Dim value As Object() = Me._vissimCom.Net.DelayMeasurements.GetAll()
        Dim rowCount As Integer = 0
        Dim num As Double = 0
        Dim avgStopDelay As Double = 0
        Dim avgNumStops As Double = 0
        Dim avgVehDelay As Double = 0
        Dim avgNumVehs As Double = 0
        Dim avgPersDelay As Double = 0

        ' Each variable holds the attribute read into it, whatever its name. The key added below
        ' matches the attribute, not the variable name.
        For Each Item In value

            ' CDbl turns each late-bound attribute value into a Double before it is added to the
            ' running total.
            num += CDbl(Item.AttValue("StopDelay(Avg, Avg, All)"))
            avgStopDelay += CDbl(Item.AttValue("Stops(Avg, Avg, All)"))
            avgNumStops += CDbl(Item.AttValue("VehDelay(Avg, Avg, All)"))
            avgVehDelay += CDbl(Item.AttValue("Vehs(Avg, Avg, All)"))
            avgNumVehs += CDbl(Item.AttValue("PersDelay(Avg, Avg,All)"))
            avgPersDelay += CDbl(Item.AttValue("Pers(Avg, Avg,All)"))
            rowCount += 1

        Next

        ' Each value is the plain mean over the measurement objects. With no objects, nothing is
        ' added and the message reports no result items.
        If (rowCount > 0) Then

            ' For example, two measurements with StopDelay 10 and 20 sum to 30, and dividing by
            ' rowCount 2 gives 15.
            num /= rowCount
            avgStopDelay /= rowCount
            avgNumStops /= rowCount
            avgVehDelay /= rowCount
            avgNumVehs /= rowCount
            avgPersDelay /= rowCount
            ' Dictionary.Add throws on a duplicate key, but each key is added once into a
            ' dictionary created in this call.
            results.Add("StopDelay", New ResultValue("StopDelay", num))
            results.Add("Stops", New ResultValue("Stops", avgStopDelay))
            results.Add("VehDelay", New ResultValue("VehDelay", avgNumStops))
            results.Add("Vehs", New ResultValue("Vehs", avgVehDelay))
            results.Add("PersDelay", New ResultValue("PersDelay", avgNumVehs))
            results.Add("Pers", New ResultValue("Pers", avgPersDelay))

        End If

        If reportMessages Then
            ' The count passed is 6 when any measurement exists and 0 otherwise; the status text
            ' is "Success" in both cases.
            VissimFileHelper.AddResultMessage("Delay Counter File", results.Count, "Success", Me.DiscoveredMessages)
        End If

        Return results

    End Function

    Public Overrides Function GetMessagesC(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue)

        Dim results As Dictionary(Of String, ResultValue) = New Dictionary(Of String, ResultValue)()

        ' Queue counters are read through the same GetAll pattern, and the averaged values are
        ' keyed without the "(Avg, Avg)" suffix.
        Dim value As Object() = Me._vissimCom.Net.QueueCounters.GetAll()
        Dim rowCount As Integer = 0
        Dim qlenmax As Double = 0
        Dim qlen As Double = 0
        Dim qstops As Double = 0

        For Each Item In value

            qlenmax += CDbl(Item.AttValue("QLenMax(Avg, Avg)"))
            qlen += CDbl(Item.AttValue("QLen(Avg, Avg)"))
            qstops += CDbl(Item.AttValue("QStops(Avg, Avg)"))
            rowCount += 1

        Next

        ' Three counters with QLen 2, 4 and 6 give QLen 4.
        If (rowCount > 0) Then

            qlenmax /= rowCount
            qlen /= rowCount
            qstops /= rowCount
            results.Add("QLen", New ResultValue("QLen", qlen))
            results.Add("QLenMax", New ResultValue("QLenMax", qlenmax))
            results.Add("QStops", New ResultValue("QStops", qstops))

        End If

        If reportMessages Then
            ' The count passed here is 3 or 0.
            VissimFileHelper.AddResultMessage("Queue Counter File", results.Count, "Success", Me.DiscoveredMessages)
        End If

        Return results

    End Function

    Public Overrides Function GetMessagesD(ByVal reportMessages As Boolean, Optional filePath As String = "") As Dictionary(Of String, ResultValue)

        Dim results As Dictionary(Of String, ResultValue) = New Dictionary(Of String, ResultValue)()
        ' Every vehicle travel time measurement is read, including any whose attribute values are
        ' zero; each one adds 1 to num.
        Dim value As Object() = Me._vissimCom.Net.VehicleTravelTimeMeasurements.GetAll()
        Dim num As Integer = 0
        Dim vehs As Double = 0
        Dim traveltime As Double = 0

        For Each Item In value

            vehs += CDbl(Item.AttValue("Vehs(Avg, Avg, All)"))
            traveltime += CDbl(Item.AttValue("TravTm(Avg, Avg, All)"))
            num += 1

        Next

        ' Averages are per measurement object, not weighted by vehicle count.
        If (num > 0) Then

            vehs /= num
            traveltime /= num
            results.Add("Vehs", New ResultValue("Vehs", vehs))
            ' For example, measurements with TravTm 30 and 50 give TravTm 40, whatever their Vehs
            ' values are.
            results.Add("TravTm", New ResultValue("TravTm", traveltime))

        End If

        If reportMessages Then
            ' The count passed here is 2 or 0.
            VissimFileHelper.AddResultMessage("Travel Time File", results.Count, "Success", Me.DiscoveredMessages)
        End If

        Return results

    End Function

End Class
End Namespace
