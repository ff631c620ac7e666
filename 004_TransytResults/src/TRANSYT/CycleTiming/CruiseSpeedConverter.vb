' Rebuilds the paired cruise time and cruise speed fields across the network so that each pair
' agrees with its element's length. ConvertAllCruiseValues reads one network-wide option to decide
' which member of each pair is the input. It then walks links, arm traffic streams, pedestrian
' crossings with their side links, and crossing connectors. Each pair goes to ConvertCruiseValue,
' directly or through ConvertLinkCruiseValues, which derives the other value, clamps both, may
' round them, and writes both back into the model.
Imports TransytResults
Imports DataTypes
Imports TRANSYTDataModel

Namespace Transyt.CycleTiming
    Friend Class CruiseSpeedConverter

        Public Shared Sub ConvertAllCruiseValues(ByVal data_file As TRANSYT.DataFileNS.DataFileTransyt)
            ' True when speeds are the entered values, so times are derived from them; otherwise
            ' times are entered and speeds are derived.
            Dim calculate_cruise_speed As Boolean = data_file.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = CruiseModeSetting.CruiseMode.Speeds

            For Each link In data_file.TransytData.Network.Links.Links
                CruiseSpeedConverter.ConvertLinkCruiseValues(link, calculate_cruise_speed)
            Next

            For Each arm In data_file.TransytData.Network.Arms.Arms
                For Each stream In arm.TrafficStreams.TrafficStreams
                    ' Every cruise pair of a stream, the entry pair and each listed source pair,
                    ' uses the stream's own length as its distance.
                    Dim Distance As FrameworkModelUnits.UnitDistance = stream.Length.Value
                    Dim CruiseTime As DoubleField = stream.Sources.Entry.NormalCruiseTime
                    Dim CruiseSpeed As DoubleField = stream.Sources.Entry.NormalCruiseSpeed
                    CruiseSpeedConverter.ConvertCruiseValue(Distance, CruiseTime, CruiseSpeed, calculate_cruise_speed)
                    For Each streamsource As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource In stream.Sources.Sources
                        CruiseSpeedConverter.ConvertCruiseValue(Distance, streamsource.NormalCruiseTime, streamsource.NormalCruiseSpeed, calculate_cruise_speed)
                    Next
                Next
            Next

            For Each ped_crossing In data_file.TransytData.Network.PedestrianCrossings.PedestrianCrossings
                Dim Distance As FrameworkModelUnits.UnitDistance = ped_crossing.Length.Value
                Dim CruiseTime As DoubleField = ped_crossing.CruiseTime
                Dim CruiseSpeed As DoubleField = ped_crossing.CruiseSpeed
                CruiseSpeedConverter.ConvertCruiseValue(Distance, CruiseTime, CruiseSpeed, calculate_cruise_speed)
                ' Besides the crossing's own pair, the entry and exit links on each side carry
                ' their own cruise fields and are converted as links.
                For Each side As TRANSYTDataModel.TRANSYTData.Side In ped_crossing.Sides
                    CruiseSpeedConverter.ConvertLinkCruiseValues(side.EntryLink, calculate_cruise_speed)
                    CruiseSpeedConverter.ConvertLinkCruiseValues(side.ExitLink, calculate_cruise_speed)
                Next
            Next
            For Each ped_crossing_connector In data_file.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors
                Dim Distance As FrameworkModelUnits.UnitDistance = ped_crossing_connector.Length.Value
                Dim CruiseTime As DoubleField = ped_crossing_connector.CruiseTime
                Dim CruiseSpeed As DoubleField = ped_crossing_connector.CruiseSpeed
                CruiseSpeedConverter.ConvertCruiseValue(Distance, CruiseTime, CruiseSpeed, calculate_cruise_speed)
            Next

        End Sub

        ''' <summary>
        ''' Converts the entry cruise pair of a link and then each additional source pair, all
        ''' measured against the link's length.
        ''' </summary>
        Private Shared Sub ConvertLinkCruiseValues(ByVal link_item As TRANSYTDataModel.TRANSYTData.ILink, speeds_are_input As Boolean)
            Dim Distance As FrameworkModelUnits.UnitDistance = link_item.Length.Value
            Dim linkSources As ILinkSources = link_item.Sources
            Dim CruiseTime As DoubleField = linkSources.Entry.CruiseTime
            Dim CruiseSpeed As DoubleField = linkSources.Entry.CruiseSpeed
            CruiseSpeedConverter.ConvertCruiseValue(Distance, CruiseTime, CruiseSpeed, speeds_are_input)
            For Each AdditionalSource As TRANSYTDataModel.TRANSYTData.ILinkSource In link_item.Sources.Source
                Dim CruiseTime2 As DoubleField = AdditionalSource.CruiseTime
                Dim CruiseSpeed2 As DoubleField = AdditionalSource.CruiseSpeed
                CruiseSpeedConverter.ConvertCruiseValue(Distance, CruiseTime2, CruiseSpeed2, speeds_are_input)
            Next
        End Sub

        ''' <summary>
        ''' Both fields are overwritten on every call, including the one treated as input, because
        ''' both pass through the clamp below.
        ''' </summary>
        Private Shared Sub ConvertCruiseValue(ByVal distance_value As FrameworkModelUnits.UnitDistance, ByVal cruise_time_field As DoubleField, ByVal cruise_speed_field As DoubleField, speeds_are_input As Boolean)
            Dim CurrentCruiseTime As Double = cruise_time_field.Value

            Dim CurrentCruiseSpeed As Double = cruise_speed_field.Value
            If speeds_are_input = True Then
                Try
                    ' Distance is turned into kilometres; dividing by speed and multiplying by
                    ' 3600 gives the time, e.g. 500 m at speed 30 gives 0.5 / 30 * 3600 = 60.
                    Dim km_per_hour As Double = distance_value.metre / 1000
                    Dim cruise_speed As Double = cruise_speed_field.Value
                    Dim cruise_time As Double = km_per_hour / cruise_speed
                    ' Double division by zero gives infinity rather than an exception, so a zero
                    ' speed is caught here and the time becomes 0, which the clamp then lifts to
                    ' 1.
                    If cruise_speed = 0 Then
                        cruise_time = 0
                    End If

                    cruise_time = cruise_time * 3600
                    CurrentCruiseTime = cruise_time
                Catch
                    CurrentCruiseTime = 0
                End Try
            Else
                'Calculate Speed
                Try
                    Dim km_per_hour As Double = distance_value.metre / 1000
                    ' Time is divided by 3600 before distance is divided by it, e.g. 400 m with
                    ' time 48 gives 0.4 / (48 / 3600) = 30.
                    Dim cruise_time_per_hour As Double = cruise_time_field.Value / 3600
                    Dim cruise_speed As Double = km_per_hour / cruise_time_per_hour

                    ' A zero time would give infinity, so the speed is forced to 0 and ends as 1
                    ' after the clamp.
                    If cruise_time_per_hour = 0 Then
                        cruise_speed = 0
                    End If

                    CurrentCruiseSpeed = cruise_speed
                Catch
                    CurrentCruiseSpeed = 0
                End Try

            End If

            Dim min_spd As Double = 1
            Dim max_spd As Double = 100
            Dim min_time As Double = 1
            Dim max_time As Double = 1000
            ' Clamping comes after the derivation, so the derived value uses the unclamped input:
            ' a 500 m stream with speed 150 gets time 12 while its speed is written back as 100.
            CurrentCruiseTime = Math.Min(Math.Max(CurrentCruiseTime, min_time), max_time)
            CurrentCruiseSpeed = Math.Min(Math.Max(CurrentCruiseSpeed, min_spd), max_spd)

            ' Under this flag both values are rounded to five decimal places, halves away from
            ' zero, before being stored.
            If FeatureToggles.FeatureFlags.EnableFeature1 Then
                CurrentCruiseTime = Math.Round(CurrentCruiseTime, 5, MidpointRounding.AwayFromZero)
                CurrentCruiseSpeed = Math.Round(CurrentCruiseSpeed, 5, MidpointRounding.AwayFromZero)
            End If


            cruise_time_field.Value = CurrentCruiseTime
            cruise_speed_field.Value = CurrentCruiseSpeed

        End Sub

    End Class
End Namespace
