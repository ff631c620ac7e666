Namespace Transyt.CycleTiming
''' <summary>
''' Effective flare storage from the chance that queued traffic uses the flare.
''' </summary>
Friend Class QueueStorageCalculator

    ''' <summary>
    ''' Each queued vehicle takes the flare with probability flareShare, and the flare goes on
    ''' filling until a vehicle that does not use it blocks the way in, up to maximumVehicles. The
    ''' expected number stored is flareShare + flareShare^2 + ... + flareShare^N, e.g. 3 vehicles
    ''' at 50% give 0.875; at 100% the whole flare is used.
    ''' </summary>
    Public Shared Function ExpectedFlareStorage(ByVal maximumVehicles As MeasureModel.Occupancy, ByVal flareShare As Double) As MeasureModel.Occupancy
        Dim capacity As Double = maximumVehicles.value
        If flareShare <= 0.0 OrElse capacity <= 0.0 Then Return MeasureModel.Occupancy.Zero
        If flareShare >= 1.0 Then Return New MeasureModel.Occupancy(capacity)
        Return New MeasureModel.Occupancy(flareShare * (1.0 - Math.Pow(flareShare, capacity)) / (1.0 - flareShare))
    End Function

End Class
End Namespace
