' Resolves dispersion settings into concrete coefficients across a network data file: first at
' network level, then on every link, traffic stream and pedestrian-crossing side. Network
' normal-traffic, bus, tram and pedestrian parameters are filled from their dispersal type, using
' fixed values for None and Default and a derived dispersal coefficient for Custom. The PDM option
' chooses between two Default pairs. Links and traffic streams marked NetworkDefault then copy the
' network values just resolved, so the network stage must run before the per-object loops. An
' unrecognised network or normal-traffic dispersal type throws NotImplementedException, possibly
' after earlier values were already written.
Imports System.Runtime.InteropServices
Imports TRANSYT.DataFileNS
Imports TransytResults
Imports TRANSYTDataModel

Namespace Transyt.CycleTiming
Friend Class DispersalDefaults

#Region "Public Shared Methods"


    ''' <summary>
    ''' Mutates the data file in place. The same AdvancedParameters object is read again by the link
    ''' and stream loops, so the values set in the first half are what NetworkDefault objects
    ''' inherit.
    ''' </summary>
    Public Shared Sub ApplyDispersalDefaults(ByVal dataFile As DataFileTransyt)
        ' Default Dispersal type.
        Dim dispersionAdvanced As AdvancedParameters = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced
        Dim usePDM As Boolean = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.Value

        ' For normal traffic, None means no platoon spreading (dispersal 0, travel time 100
        ' percent). Default picks one of two fixed pairs depending on the PDM option.
        Select Case dispersionAdvanced.NormalParameters.DispersalType.Value
            Case DispersionSetting.DispersionType.None
                dispersionAdvanced.NormalParameters.DispersalCoefficient.Value = 0
                dispersionAdvanced.NormalParameters.TravelTimeCoefficient.Value = 100
            Case DispersionSetting.DispersionType.[Default]

                If usePDM Then
                    dispersionAdvanced.NormalParameters.DispersalCoefficient.Value = 54
                    dispersionAdvanced.NormalParameters.TravelTimeCoefficient.Value = 65
                Else
                    dispersionAdvanced.NormalParameters.DispersalCoefficient.Value = 35
                    dispersionAdvanced.NormalParameters.TravelTimeCoefficient.Value = 80
                End If
            Case DispersionSetting.DispersionType.Custom
                ' Custom keeps the user's travel-time coefficient t and derives the dispersal
                ' coefficient as 100(1-t)/t, rounded by CInt. For example, t = 65 gives 100 × 0.35
                ' / 0.65 ≈ 53.85, stored as 54. A travel-time coefficient of 0 makes the quotient
                ' infinite, and CInt then raises OverflowException.
                Dim travelTimeValue As Double = (dispersionAdvanced.NormalParameters.TravelTimeCoefficient.Value / 100)
                dispersionAdvanced.NormalParameters.DispersalCoefficient.Value = CInt(100 * (1 - travelTimeValue) / travelTimeValue)
            Case Else
                Throw New NotImplementedException("Unknown Dispersal type!")
        End Select
        ' For bus travel-time coefficients, Custom leaves both user values untouched. The matching
        ' dispersion coefficients are derived from them after all three selects.
        Select Case dispersionAdvanced.BusParameters.DispersalType.Value
            Case DispersionSetting.DispersionType.None
                dispersionAdvanced.BusParameters.TravelTimeCoefficient1.Value = 100
                dispersionAdvanced.BusParameters.TravelTimeCoefficient2.Value = 100
            Case DispersionSetting.DispersionType.[Default]

                If usePDM Then
                    dispersionAdvanced.BusParameters.TravelTimeCoefficient1.Value = 60
                    dispersionAdvanced.BusParameters.TravelTimeCoefficient2.Value = 70
                Else
                    dispersionAdvanced.BusParameters.TravelTimeCoefficient1.Value = 30
                    dispersionAdvanced.BusParameters.TravelTimeCoefficient2.Value = 85
                End If
            Case DispersionSetting.DispersionType.Custom
            Case Else
                Throw New NotImplementedException("Unknown Dispersal type!")
        End Select

        ' Trams get 100 for both travel-time coefficients under None and under Default, so neither
        ' setting spreads tram platoons. Custom is again left as entered.
        Select Case dispersionAdvanced.TramParameters.DispersalType.Value
            Case DispersionSetting.DispersionType.None
                dispersionAdvanced.TramParameters.TravelTimeCoefficient1.Value = 100
                dispersionAdvanced.TramParameters.TravelTimeCoefficient2.Value = 100
            Case DispersionSetting.DispersionType.[Default]
                dispersionAdvanced.TramParameters.TravelTimeCoefficient1.Value = 100
                dispersionAdvanced.TramParameters.TravelTimeCoefficient2.Value = 100
            Case DispersionSetting.DispersionType.Custom
            Case Else
                Throw New NotImplementedException("Unknown Dispersal type!")
        End Select


        ' These are recomputed after the selects so they follow whichever travel-time values are
        ' now in place, including Custom ones. For example, the non-PDM bus defaults of 30 and 85
        ' give dispersion coefficients of 70 and 15.
        dispersionAdvanced.BusParameters.DispersionCoefficient1.Value = 100 - dispersionAdvanced.BusParameters.TravelTimeCoefficient1.Value
        dispersionAdvanced.BusParameters.DispersionCoefficient2.Value = 100 - dispersionAdvanced.BusParameters.TravelTimeCoefficient2.Value

        dispersionAdvanced.TramParameters.DispersionCoefficient1.Value = 100 - dispersionAdvanced.TramParameters.TravelTimeCoefficient1.Value
        dispersionAdvanced.TramParameters.DispersionCoefficient2.Value = 100 - dispersionAdvanced.TramParameters.TravelTimeCoefficient2.Value

        ' Only None and Default are reset to no dispersion. Custom pedestrian coefficients are
        ' kept as entered and are later copied to every crossing side.
        If dispersionAdvanced.PedestrianParameters.DispersalType.Value = DispersionSetting.DispersionType.None Or dispersionAdvanced.PedestrianParameters.DispersalType.Value = DispersionSetting.DispersionType.[Default] Then
            dispersionAdvanced.PedestrianParameters.DispersalCoefficient.Value = 0
            dispersionAdvanced.PedestrianParameters.TravelTimeCoefficient.Value = 100
        End If

        'Assign to all
        For Each link As TransytData.Link In dataFile.TransytData.Network.Links.Links

            ' Each link's normal traffic follows the same rules as the network level, except that
            ' NetworkDefault copies the network values resolved above instead of fixed constants.
            Select Case link.Modelling.Advanced.NormalDispersalType.Value
                Case DispersionTypeNode.DispersionKind.NetworkDefault
                    ' Use Network d, t values
                    link.Modelling.Advanced.NormalDispersalCoefficient.Value = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.DispersalCoefficient.Value
                    link.Modelling.Advanced.NormalTravelTimeCoefficient.Value = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.TravelTimeCoefficient.Value
                Case DispersionTypeNode.DispersionKind.Custom
                    ' Use invDisp Dispersion coefficient.
                    Dim travelTimeValue As Double = (link.Modelling.Advanced.NormalTravelTimeCoefficient.Value / 100)
                    ' Uses the same 100(1-t)/t rule as the network Custom case, but with the
                    ' link's own travel-time coefficient, so the same zero-coefficient overflow
                    ' applies.
                    link.Modelling.Advanced.NormalDispersalCoefficient.Value = CInt(100 * (1 - travelTimeValue) / travelTimeValue)
                Case DispersionTypeNode.DispersionKind.None
                    'No Dispersion 
                    link.Modelling.Advanced.NormalDispersalCoefficient.Value = 0
                    link.Modelling.Advanced.NormalTravelTimeCoefficient.Value = 100
                Case Else
                    Throw New NotImplementedException("Unknown Dispersal type!")
            End Select

            ' Unlike the normal-traffic select, the bus and tram selects have no Case Else. A kind
            ' outside the three listed therefore leaves the link's coefficients unchanged without
            ' throwing.
            Select Case link.Modelling.Advanced.BusDispersalType.Value
                Case DispersionTypeNode.DispersionKind.NetworkDefault
                    link.Modelling.Advanced.BusTravelTimeCoefficient1.Value = dispersionAdvanced.BusParameters.TravelTimeCoefficient1.Value
                    link.Modelling.Advanced.BusTravelTimeCoefficient2.Value = dispersionAdvanced.BusParameters.TravelTimeCoefficient2.Value
                Case DispersionTypeNode.DispersionKind.Custom
                Case DispersionTypeNode.DispersionKind.None
                    link.Modelling.Advanced.BusTravelTimeCoefficient1.Value = 100
                    link.Modelling.Advanced.BusTravelTimeCoefficient2.Value = 100
            End Select

            Select Case link.Modelling.Advanced.TramDispersalType.Value
                Case DispersionTypeNode.DispersionKind.NetworkDefault
                    link.Modelling.Advanced.TramTravelTimeCoefficient1.Value = dispersionAdvanced.TramParameters.TravelTimeCoefficient1.Value
                    link.Modelling.Advanced.TramTravelTimeCoefficient2.Value = dispersionAdvanced.TramParameters.TravelTimeCoefficient2.Value
                Case DispersionTypeNode.DispersionKind.Custom
                Case DispersionTypeNode.DispersionKind.None
                    link.Modelling.Advanced.TramTravelTimeCoefficient1.Value = 100
                    link.Modelling.Advanced.TramTravelTimeCoefficient2.Value = 100
            End Select

            ' Link bus and tram dispersion coefficients are always re-derived as 100 minus the
            ' travel-time coefficient, whichever branch set that coefficient.
            link.Modelling.Advanced.BusDispersionCoefficient1.Value = 100 - link.Modelling.Advanced.BusTravelTimeCoefficient1.Value
            link.Modelling.Advanced.BusDispersionCoefficient2.Value = 100 - link.Modelling.Advanced.BusTravelTimeCoefficient2.Value

            link.Modelling.Advanced.TramDispersionCoefficient1.Value = 100 - link.Modelling.Advanced.TramTravelTimeCoefficient1.Value
            link.Modelling.Advanced.TramDispersionCoefficient2.Value = 100 - link.Modelling.Advanced.TramTravelTimeCoefficient2.Value

            ' Accelerations are copied from the network only when the link opts in; otherwise the
            ' link keeps its own value.
            If link.Modelling.Advanced.UseBusNetworkDefaultAcceleration.Value Then
                link.Modelling.Advanced.BusAcceleration.Value = dispersionAdvanced.BusParameters.Acceleration.Value
            End If
            If link.Modelling.Advanced.UseTramNetworkDefaultAcceleration.Value Then
                link.Modelling.Advanced.TramAcceleration.Value = dispersionAdvanced.TramParameters.Acceleration.Value
            End If
        Next

        ' Traffic streams on every arm get the same treatment as links, reading the same network
        ' parameters. The normal-traffic select throws on an unknown kind, while the bus and tram
        ' selects do not.
        For Each arm As TransytData.Arm In dataFile.TransytData.Network.Arms.Arms
            For Each ts As TransytData.TrafficStream In arm.TrafficStreams.TrafficStreams

                Select Case ts.Normal.Advanced.NormalDispersalType.Value
                    Case DispersionTypeNode.DispersionKind.NetworkDefault
                        ' Use Network d, t values
                        ts.Normal.Advanced.NormalDispersalCoefficient.Value = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.DispersalCoefficient.Value
                        ts.Normal.Advanced.NormalTravelTimeCoefficient.Value = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.TravelTimeCoefficient.Value
                    Case DispersionTypeNode.DispersionKind.Custom
                        ' Use invDisp Dispersion coefficient.
                        Dim travelTimeValue As Double = (ts.Normal.Advanced.NormalTravelTimeCoefficient.Value / 100)
                        ts.Normal.Advanced.NormalDispersalCoefficient.Value = CInt(100 * (1 - travelTimeValue) / travelTimeValue)
                    Case DispersionTypeNode.DispersionKind.None
                        'No Dispersion 
                        ts.Normal.Advanced.NormalDispersalCoefficient.Value = 0
                        ts.Normal.Advanced.NormalTravelTimeCoefficient.Value = 100
                    Case Else
                        Throw New NotImplementedException("Unknown Dispersal type!")
                End Select

                Select Case ts.Buses.Advanced.DispersalType.Value
                    Case DispersionTypeNode.DispersionKind.NetworkDefault
                        ts.Buses.Advanced.TravelTimeCoefficient1.Value = dispersionAdvanced.BusParameters.TravelTimeCoefficient1.Value
                        ts.Buses.Advanced.TravelTimeCoefficient2.Value = dispersionAdvanced.BusParameters.TravelTimeCoefficient2.Value
                    Case DispersionTypeNode.DispersionKind.Custom
                    Case DispersionTypeNode.DispersionKind.None
                        ts.Buses.Advanced.TravelTimeCoefficient1.Value = 100
                        ts.Buses.Advanced.TravelTimeCoefficient2.Value = 100
                End Select

                Select Case ts.Trams.Advanced.DispersalType.Value
                    Case DispersionTypeNode.DispersionKind.NetworkDefault
                        ts.Trams.Advanced.TravelTimeCoefficient1.Value = dispersionAdvanced.TramParameters.TravelTimeCoefficient1.Value
                        ts.Trams.Advanced.TravelTimeCoefficient2.Value = dispersionAdvanced.TramParameters.TravelTimeCoefficient2.Value
                    Case DispersionTypeNode.DispersionKind.Custom
                    Case DispersionTypeNode.DispersionKind.None
                        ts.Trams.Advanced.TravelTimeCoefficient1.Value = 100
                        ts.Trams.Advanced.TravelTimeCoefficient2.Value = 100
                End Select

                ts.Buses.Advanced.DispersionCoefficient1.Value = 100 - ts.Buses.Advanced.TravelTimeCoefficient1.Value
                ts.Buses.Advanced.DispersionCoefficient2.Value = 100 - ts.Buses.Advanced.TravelTimeCoefficient2.Value

                ts.Trams.Advanced.DispersionCoefficient1.Value = 100 - ts.Trams.Advanced.TravelTimeCoefficient1.Value
                ts.Trams.Advanced.DispersionCoefficient2.Value = 100 - ts.Trams.Advanced.TravelTimeCoefficient2.Value

                If ts.Buses.Advanced.UseNetworkDefaultAcceleration.Value Then
                    ts.Buses.Advanced.Acceleration.Value = dispersionAdvanced.BusParameters.Acceleration.Value
                End If
                If ts.Trams.Advanced.UseNetworkDefaultAcceleration.Value Then
                    ts.Trams.Advanced.Acceleration.Value = dispersionAdvanced.TramParameters.Acceleration.Value
                End If
            Next
        Next

        ' Each pedestrian crossing side takes its dispersal kind from the network pedestrian type:
        ' None maps to None, Default to NetworkDefault and Custom to Custom. Both coefficients are
        ' copied from the network pedestrian parameters regardless of kind, so the None and
        ' Default sides receive the values reset above.
        For Each pedx As TransytData.PedestrianCrossing In dataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings
            For Each side As TransytData.Side In pedx.Sides

                Select Case dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.PedestrianParameters.DispersalType.Value
                    Case DispersionSetting.DispersionType.None
                        side.Modelling.Advanced.NormalDispersalType.Value = DispersionTypeNode.DispersionKind.None
                    Case DispersionSetting.DispersionType.[Default]
                        side.Modelling.Advanced.NormalDispersalType.Value = DispersionTypeNode.DispersionKind.NetworkDefault
                    Case DispersionSetting.DispersionType.Custom
                        side.Modelling.Advanced.NormalDispersalType.Value = DispersionTypeNode.DispersionKind.Custom
                End Select

                side.Modelling.Advanced.NormalDispersalCoefficient.Value = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.PedestrianParameters.DispersalCoefficient.Value
                side.Modelling.Advanced.NormalTravelTimeCoefficient.Value = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.PedestrianParameters.TravelTimeCoefficient.Value

            Next
        Next
    End Sub

#End Region

End Class
End Namespace
