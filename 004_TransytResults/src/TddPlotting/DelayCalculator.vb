' Computes the travel-time offsets and dispersion (smoothing) factors used to place arrivals for a
' link, path segment or traffic stream (the primary item) fed by one of its sources (the secondary
' item). Normal traffic uses the primary item's travel-time and dispersion coefficients together
' with the source's cruise time. Bus and tram sources instead use the network-wide bus or tram
' parameters, the source's stationary time and free-running speed, and
' NetworkModel.LinkSource.ComputeStoppedTime. CalculateDispersionDelay ties these together: it
' gets the factor from linkDispersedValue and the offset from GetTravelTimeOffset, then turns both
' into an arrival time in getArrivalTime. Every helper throws NotImplementedException on an item
' type or traffic type it does not handle.
Namespace TddPlotting
Class DelayCalculator

    ''' <summary>
    ''' The data file must be a DataFileTransyt, or CType throws. Buses and trams each map to their
    ''' own parameter block under the network's advanced traffic options, and any other traffic type
    ''' throws. The bus and tram paths therefore differ only in which block this returns.
    ''' </summary>
    Private Shared Function getTRams(dataFile As Framework.DataFileNS.DataFile, _
                                     sourceTrafficType As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType) _
                                                    As TransytResults.ILinkType

        Dim result As TransytResults.ILinkType
        Select Case sourceTrafficType
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                result = CType(dataFile, TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                result = CType(dataFile, TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters
            Case Else
                Throw New [NotImplementedException](String.Format("Unrecognised Source Traffic Type: '{0}'", sourceTrafficType))
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Reads the Length field of whichever of the three primary item types is passed in. The bus
    ''' and tram paths use it as the distance given to ComputeStoppedTime.
    ''' </summary>
    Private Shared Function getLinkLength(ByVal xItem As Core.IModelObject) As FrameworkModelUnits.UnitDistance
        Dim result As FrameworkModelUnits.UnitDistance

        If TypeOf xItem Is TRANSYTDataModel.TRANSYTData.Link Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.Link).Length.Value
        ElseIf TypeOf xItem Is TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment).Length.Value
        ElseIf TypeOf xItem Is TRANSYTDataModel.TRANSYTData.TrafficStream Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.TrafficStream).Length.Value
        Else
            Throw New [NotImplementedException]("Unknown Item for Travel Time Coefff")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Link and path-segment sources expose CruiseTime, but traffic-stream sources expose
    ''' NormalCruiseTime, so a traffic-stream source always gives its normal-traffic cruise time
    ''' whatever vehicles it carries.
    ''' </summary>
    Private Shared Function getCruiseTime(ByVal xItem As Core.IModelObject) As Double
        Dim result As Double

        If TypeOf xItem Is TRANSYTDataModel.TRANSYTData.LinkSourcesSource Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.LinkSourcesSource).CruiseTime.Value
        ElseIf TypeOf xItem Is TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegmentSourcesSource).CruiseTime.Value
        ElseIf TypeOf xItem Is TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource).NormalCruiseTime.Value
        Else
            Throw New [NotImplementedException]("Unknown Item for Travel Time Coefff")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Traffic-stream sources skip the traffic-type check and give their cruise time directly. For
    ''' ILinkSource, Normal gives the cruise time, while Buses and Trams give the stopped time in
    ''' seconds over the supplied distance. The two branches match except for which parameter block
    ''' getTRams returns, and that block supplies the acceleration.
    ''' </summary>
    Public Shared Function GetSourceCruiseTimeFactor(ByVal dataFile As Framework.DataFileNS.DataFile, _
                                                     ByVal distance As FrameworkModelUnits.UnitDistance, _
                                                     ByVal xsource As Core.IModelObject) As Double

        Dim result As Double

        If TypeOf xsource Is TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource Then
            result = getCruiseTime(xsource)
        ElseIf TypeOf xsource Is TRANSYTDataModel.TRANSYTData.ILinkSource Then

            Dim xss As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType = CType(xsource, TRANSYTDataModel.TRANSYTData.ILinkSource).SourceTrafficType.Value

            Select Case xss
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
                    result = getCruiseTime(xsource)

                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                    Dim acceleration As Double = getTRams(dataFile, CType(xsource, TRANSYTDataModel.TRANSYTData.ILinkSource).SourceTrafficType.Value).Acceleration.Value
                    Dim bl_fixedquantityIn As Cpdm.Units.Duration = GetStationaryTime(xsource)
                    Dim bl_unknownquantityIn As Cpdm.Units.Speed = GetFreeRunningSpeed(xsource)

                    Dim out1 As Cpdm.Units.Duration = NetworkModel.LinkSource.ComputeStoppedTime(distance, _
                                                                                                  bl_unknownquantityIn, _
                                                                                                  bl_fixedquantityIn, _
                                                                                                  acceleration)

                    result = out1.second

                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                    Dim acceleration As Double = getTRams(dataFile, CType(xsource, TRANSYTDataModel.TRANSYTData.ILinkSource).SourceTrafficType.Value).Acceleration.Value
                    Dim bl_fixedquantityIn As Cpdm.Units.Duration = GetStationaryTime(xsource)
                    Dim bl_unknownquantityIn As Cpdm.Units.Speed = GetFreeRunningSpeed(xsource)

                    Dim out1 As Cpdm.Units.Duration = NetworkModel.LinkSource.ComputeStoppedTime(distance, _
                                                                                                  bl_unknownquantityIn, _
                                                                                                  bl_fixedquantityIn, _
                                                                                                  acceleration)

                    result = out1.second

                ' Any other traffic type leaves result at its default of 0, so the caller receives
                ' 0 rather than an exception.
                Case Else
                    'Nothing to do:
            End Select
        Else
            Throw New [NotImplementedException]("Unknown Source Type")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Looks the field up by name, so any source object with a StationaryTime field of type
    ''' DoubleField works without a type check. If the field is missing or of another type, the cast
    ''' fails. The value is taken as seconds.
    ''' </summary>
    Public Shared Function GetStationaryTime(ByVal sourceobject As Core.IModelObject) As Cpdm.Units.Duration
        'this is an ugly but expedient approach.
        Return New Cpdm.Units.Duration(CType(Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(sourceobject, "StationaryTime"), DataTypes.DoubleField).Value, _
                                       Cpdm.Units.Kind.Seconds)
    End Function

    ''' <summary>
    ''' Same name-based lookup as GetStationaryTime, with the value taken as kilometres per hour.
    ''' </summary>
    Public Shared Function GetFreeRunningSpeed(ByVal sourceobject As Core.IModelObject) As Cpdm.Units.Speed
        'this is an ugly but expedient approach.
        Return New Cpdm.Units.Speed(CType(Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(sourceobject, "FreeRunningSpeed"), DataTypes.DoubleField).Value, _
                                    Cpdm.Units.SpeedUnit.KilometresPerHour)
    End Function

    ''' <summary>
    ''' Adds a travel-time component to sourceValue. Traffic-stream sources and Normal link sources
    ''' use the cruise-time formula. Every other traffic type goes to the bus/tram formula, where
    ''' getTRams throws for anything except Buses or Trams.
    ''' </summary>
    Public Shared Function GetTravelTimeOffset(ByVal dataFile As Framework.DataFileNS.DataFile, _
                                               ByVal xItemPrimary As Core.IModelObject, _
                                               ByVal xItemSecondary As Core.IModelObject, _
                                               ByVal sourceValue As Double) As Double
        Dim result As Double

        If TypeOf xItemSecondary Is TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource Then
            result = normalLinkCruiseTime(dataFile, xItemPrimary, xItemSecondary, sourceValue)
        ElseIf TypeOf xItemSecondary Is TRANSYTDataModel.TRANSYTData.ILinkSource Then
            Dim headertype As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType
            headertype = CType(xItemSecondary, TRANSYTDataModel.TRANSYTData.ILinkSource).SourceTrafficType.Value

            Select Case headertype
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
                    result = normalLinkCruiseTime(dataFile, xItemPrimary, xItemSecondary, sourceValue)
                Case Else 'buses or trams
                    result = tramLinkCruiseTime(dataFile, xItemPrimary, CType(xItemSecondary, TRANSYTDataModel.TRANSYTData.ILinkSource), sourceValue)
            End Select
        Else
            Throw New [NotImplementedException]("Unknown Source Type")
        End If

        Return result
    End Function

#Region "Link Dispersal Value"
    ''' <summary>
    ''' Uses the same dispatch as GetTravelTimeOffset, but it returns a factor instead of a time.
    ''' Traffic-stream and Normal sources use the primary item's own coefficients, and buses or
    ''' trams use the network parameter block.
    ''' </summary>
    Private Shared Function linkDispersedValue(ByVal dataFile As Framework.DataFileNS.DataFile, _
                                               ByVal xItemPrimary As Core.IModelObject, _
                                               ByVal xitemSecondary As Core.IModelObject) As Double
        'A dispersion factor is applied to normal vehicles, buses and trams

        Dim result As Double

        If TypeOf xitemSecondary Is TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource Then
            result = normalLinkDisperseFactor(dataFile, xItemPrimary, xitemSecondary)
        ElseIf TypeOf xitemSecondary Is TRANSYTDataModel.TRANSYTData.ILinkSource Then
            Dim headertype As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType
            headertype = CType(xitemSecondary, TRANSYTDataModel.TRANSYTData.ILinkSource).SourceTrafficType.Value

            Select Case headertype
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
                    result = normalLinkDisperseFactor(dataFile, xItemPrimary, xitemSecondary)
                Case Else 'buses or trams
                    result = tramLinkDisperseFactor(dataFile, xItemPrimary, CType(xitemSecondary, TRANSYTDataModel.TRANSYTData.ILinkSource))
            End Select
        Else
            Throw New [NotImplementedException]("Unknown Source Type")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Link and path segment keep the coefficient under Modelling.Advanced, and a traffic stream
    ''' keeps it under Normal.Advanced. Callers divide the stored value by 100, so it is held as a
    ''' percentage.
    ''' </summary>
    Private Shared Function getDispersionCoefficient1(ByVal xItem As Core.IModelObject) As Double
        Dim result As Double
        If TypeOf xItem Is TRANSYTDataModel.TRANSYTData.Link Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.Link).Modelling.Advanced.NormalDispersalCoefficient.Value
        ElseIf TypeOf xItem Is TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment).Modelling.Advanced.NormalDispersalCoefficient.Value
        ElseIf TypeOf xItem Is TRANSYTDataModel.TRANSYTData.TrafficStream Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.TrafficStream).Normal.Advanced.NormalDispersalCoefficient.Value
        Else
            Throw New [NotImplementedException]("Unknown Item for Travel Time Coefff")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same lookup paths as getDispersionCoefficient1, but for the travel-time coefficient. It is
    ''' also a percentage.
    ''' </summary>
    Private Shared Function getTravelTimeCoefficient1(ByVal xItem As Core.IModelObject) As Double
        Dim result As Double
        If TypeOf xItem Is TRANSYTDataModel.TRANSYTData.Link Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.Link).Modelling.Advanced.NormalTravelTimeCoefficient.Value
        ElseIf TypeOf xItem Is TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment).Modelling.Advanced.NormalTravelTimeCoefficient.Value
        ElseIf TypeOf xItem Is TRANSYTDataModel.TRANSYTData.TrafficStream Then
            result = CType(xItem, TRANSYTDataModel.TRANSYTData.TrafficStream).Normal.Advanced.NormalTravelTimeCoefficient.Value
        Else
            Throw New [NotImplementedException]("Unknown Item for Travel Time Coefff")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Result = sourceValue + (coefficient/100) × cruise time. Example: coefficient 80, cruise time
    ''' 20 s and sourceValue 5 give 5 + 0.8 × 20 = 21.
    ''' </summary>
    Private Shared Function normalLinkCruiseTime(ByVal dataFile As Framework.DataFileNS.DataFile, _
                                                 ByVal xItemPrimary As Core.IModelObject, _
                                                 ByVal xItemSecondary As Core.IModelObject, _
                                                 ByVal sourceValue As Double) As Double
        Dim traveltimecoefficient1 As Double = getTravelTimeCoefficient1(xItemPrimary) / 100
        Dim cruiseTime As Double = getCruiseTime(xItemSecondary)

        Return getLinkDelay(traveltimecoefficient1, cruiseTime, sourceValue)
    End Function

    ''' <summary>
    ''' Result = sourceValue + (TravelTimeCoefficient1/100) × stationary time +
    ''' (TravelTimeCoefficient2/100) × stopped time. The stopped time comes from ComputeStoppedTime
    ''' over the primary item's length. Example: coefficients 50 and 100, stationary time 10 s,
    ''' stopped time 30 s and sourceValue 2 give 2 + 5 + 30 = 37.
    ''' </summary>
    Private Shared Function tramLinkCruiseTime(ByVal dataFile As Framework.DataFileNS.DataFile, _
                                               ByVal xItemPrimary As Core.IModelObject, _
                                               ByVal xItemSecondary As TRANSYTDataModel.TRANSYTData.ILinkSource, _
                                               ByVal sourceValue As Double) As Double
        Dim LinkLength As FrameworkModelUnits.UnitDistance = getLinkLength(xItemPrimary)
        Dim Tramobj As TransytResults.ILinkType = getTRams(dataFile, xItemSecondary.SourceTrafficType.Value())
        Dim acceleration As Double = Tramobj.Acceleration.Value
        Dim TAEstopandreset1 As Double = Tramobj.TravelTimeCoefficient1.Value / 100
        Dim TAEstopandreset2 As Double = Tramobj.TravelTimeCoefficient2.Value / 100

        Dim stoppingtime As Cpdm.Units.Duration = GetStationaryTime(xItemSecondary)
        Dim freerunningspeed As Cpdm.Units.Speed = GetFreeRunningSpeed(xItemSecondary)

        Dim out1 As Cpdm.Units.Duration
        out1 = NetworkModel.LinkSource.ComputeStoppedTime(LinkLength, freerunningspeed, stoppingtime, acceleration)

        Return getLinkDelay(TAEstopandreset1, stoppingtime.second, _
                            TAEstopandreset2, out1.second, sourceValue)
    End Function

    ''' <summary>
    ''' Two-term form used by the bus/tram path: offset plus two weighted times.
    ''' </summary>
    Private Shared Function getLinkDelay(ByVal traveltimecoefficient1 As Double, _
                                         ByVal cruiseTime As Double, _
                                         ByVal traveltimecoefficient2 As Double, _
                                         ByVal constantSpeedTime As Double, _
                                         ByVal dispersalValue As Double) As Double

        Return dispersalValue + (traveltimecoefficient1 * cruiseTime) + (traveltimecoefficient2 * constantSpeedTime)
    End Function

    ''' <summary>
    ''' One-term form used by the normal-traffic path.
    ''' </summary>
    Private Shared Function getLinkDelay(ByVal traveltimecoefficient1 As Double, _
                                   ByVal cruiseTime As Double, _
                                   ByVal dispersalValue As Double) As Double

        Return dispersalValue + (traveltimecoefficient1 * cruiseTime)
    End Function

    ''' <summary>
    ''' Gives 1 / (1 + D × T × cruise time), with both coefficients converted from percentages.
    ''' Example: D 35, T 80 and cruise time 20 s give 1 / (1 + 0.35 × 0.8 × 20) = 1 / 6.6 ≈ 0.152.
    ''' </summary>
    Private Shared Function normalLinkDisperseFactor(ByVal dataFile As Framework.DataFileNS.DataFile, _
                                                  ByVal xItemPrimary As Core.IModelObject, _
                                                  ByVal xItemSecondary As Core.IModelObject) As Double
        'D11 is Dispersion coefficient 1 for non-tram/trams/pedestrians
        Dim dispersecoefficient1 As Double = getDispersionCoefficient1(xItemPrimary) / 100
        Dim traveltimecoefficient1 As Double = getTravelTimeCoefficient1(xItemPrimary) / 100
        Dim CruiseTime As Double = getCruiseTime(xItemSecondary)

        Return getDispersionValue(dispersecoefficient1, traveltimecoefficient1, _
                                  CruiseTime)
    End Function

    ''' <summary>
    ''' Uses the bus or tram DispersionCoefficient1 and DispersionCoefficient2 (as percentages) to
    ''' weight the stationary time and stopped time. Example: 50 and 10, stationary time 10 s and
    ''' stopped time 30 s give 1 / (1 + 5 + 3) ≈ 0.111.
    ''' </summary>
    Private Shared Function tramLinkDisperseFactor(ByVal dataFile As Framework.DataFileNS.DataFile, _
                                   ByVal xItemPrimary As Core.IModelObject, _
                                   ByVal xItemSecondary As TRANSYTDataModel.TRANSYTData.ILinkSource) As Double

        Dim LinkLength As FrameworkModelUnits.UnitDistance = getLinkLength(xItemPrimary)
        Dim tramObj As TransytResults.ILinkType = getTRams(dataFile, xItemSecondary.SourceTrafficType.Value())
        Dim acceleration As Double = tramObj.Acceleration.Value
        Dim TAEstopandreset1 As Double = tramObj.DispersionCoefficient1.Value / 100
        Dim TAEstopandreset2 As Double = tramObj.DispersionCoefficient2.Value / 100


        Dim stoppingtime As Cpdm.Units.Duration = GetStationaryTime(xItemSecondary)
        Dim freerunningspeed As Cpdm.Units.Speed = GetFreeRunningSpeed(xItemSecondary)

        Dim out1 As Cpdm.Units.Duration
        out1 = NetworkModel.LinkSource.ComputeStoppedTime(LinkLength, freerunningspeed, stoppingtime, acceleration)

        Return getDispersionValue(TAEstopandreset1, _
                                  stoppingtime.second, TAEstopandreset2, out1.second)
    End Function

    ''' <summary>
    ''' For non-negative inputs the result lies in (0, 1], and it is exactly 1 when both weighted
    ''' terms are zero.
    ''' </summary>
    Private Shared Function getDispersionValue(ByVal traveltimecoefficient1 As Double, _
                                           ByVal stoppingtime As Double, _
                                           ByVal traveltimecoefficient2 As Double, _
                                           ByVal constantSpeedTime As Double) As Double

        Return 1 / (1 + (traveltimecoefficient1 * stoppingtime) + (traveltimecoefficient2 * constantSpeedTime))
    End Function

    ''' <summary>
    ''' Multiplies all three inputs into a single term, so the order of the arguments does not
    ''' change the result.
    ''' </summary>
    Private Shared Function getDispersionValue(ByVal traveltimecoefficient1 As Double, _
                                      ByVal stoppingtime As Double, _
                                      ByVal traveltimecoefficient2 As Double) As Double

        Return 1 / (1 + (traveltimecoefficient1 * stoppingtime * traveltimecoefficient2))
    End Function

    ''' <summary>
    ''' endRedTime holds the dispersion factor from linkDispersedValue. DarrivalComponent is
    ''' DispersedCruiseTime shifted by the travel-time offset. DispersedValue becomes the step count
    ''' n in getArrivalTime. D12 and D11 are passed along, but the arrival formula does not use
    ''' them.
    ''' </summary>
    Public Shared Function CalculateDispersionDelay(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal xItemPrimary As Core.IModelObject, ByVal xItemSecondary As Core.IModelObject, ByVal DispersedCruiseTime As Double, DispersedValue As Double) As Double
        Dim D12 As Double = getTravelTimeCoefficient1(xItemPrimary) / 100
        Dim D11 As Double = getDispersionCoefficient1(xItemPrimary) / 100
        Dim endRedTime As Double = linkDispersedValue(dataFile, xItemPrimary, xItemSecondary)
        Dim DarrivalComponent As Double = GetTravelTimeOffset(dataFile, xItemPrimary, xItemSecondary, DispersedCruiseTime)

        Dim arrival As Double = getArrivalTime(D12, D11, DispersedValue, endRedTime, DarrivalComponent)
        Return arrival
    End Function

    ''' <summary>
    ''' With factor F and count n: steps = Round(ln(0.05·n·F / (1 − (1−F)^n)) / ln(1−F)) − 1,
    ''' returned added to cruisetime. Example: F 0.2 and n 10 give ratio 0.1 / 0.8926 ≈ 0.112, ln ≈
    ''' −2.189, divided by ln 0.8 ≈ −0.223 gives 9.81, rounded to 10, so 9 steps. Math.Round rounds
    ''' halves to even. If F is exactly 0, this evaluates 0/0, which gives NaN.
    ''' </summary>
    Private Shared Function getArrivalTime(ByVal traveltimecoefficient2 As Double, _
                                           ByVal dispersionCoefficient1 As Double, _
                                           ByVal DispersalCruisetime As Double, _
                                           ByVal dispersedvalue As Double, _
                                           ByVal cruisetime As Double) As Double

        Dim non_dispersed_factor As Double = 1 - dispersedvalue
        Dim arrivaltimes As Double = Math.Round(Math.Log((0.05 * DispersalCruisetime * (1 - non_dispersed_factor)) / (1 - (non_dispersed_factor ^ DispersalCruisetime))) / Math.Log(non_dispersed_factor)) - 1
        ' Clamps only negative step counts to 0. A NaN step count fails this comparison and
        ' carries through into the returned value.
        If arrivaltimes < 0 Then arrivaltimes = 0

        Return cruisetime + arrivaltimes
    End Function

#End Region
End Class
End Namespace
