' Translates a TRANSYT data model into a SignalizedNetwork and the per-link objects that feed it.
' BuildModelParameters reads the network-wide options, turns percentage inputs into fractions,
' constructs the network, and then passes it to UpdateTRANSYTNetworkFromTRANSYTData before
' returning it. The private helpers convert single items: flows per time segment, storage flows,
' link and entry sources with dispersion settings chosen by traffic kind, give-way conflicts,
' visibility restrictions and walk-on-red crossing data. The conflict and restriction helpers look
' up dictionaries that map data-model links and traffic streams to already built Approach and
' CtmLink objects, so those maps must be filled before the helpers run; a missing key raises
' KeyNotFoundException.
Namespace NetworkModel
''' <summary>
''' Helper utils to create the common parameter types from the TRANSYTDataModel. These are generally
''' used to set up TRANSYT subject to the common interface defined in TRANSYTLibrary, and tested
''' against results generated in a modern version of TRANSYT with a reasonably extensively edited
''' input file. As such there is a lot of subtle nuance as to how exactly the input files should
''' be interpreted. Therefore, to ensure consistency with TRANSYT, all developers should attempt
''' to use the methods in this library to pass parameters to TRANSYT, not just constuct their own.
''' </summary>
''' <remarks></remarks>
Partial Friend Class SignalModelBuilder

    ''' <summary>
    ''' Helps construct the TRANSYT network object from a TRANSYT data model
    ''' </summary>
    ''' <param name="transytdata">The TRANSYT to generate from</param>
    ''' <param name="gittransit">The signal plan to build the network with</param>
    ''' <param name="cruisetimeorspeed">The base duration used together with the network resolution</param>
    ''' <param name="selectednodeids">A collection of the NIDs of the node to select (traffic behaviour will be observed here)</param>
    ''' <returns>A new TRANSYTNetwork object</returns>
    ''' <remarks></remarks>
    Public Shared Function BuildModelParameters(ByVal transytdata As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal gittransit As SignalControl.SignalPlan, ByVal cruisetimeorspeed As Cpdm.Units.Duration, ByVal ilinks As ICollection(Of TRANSYTDataModel.TRANSYTData.ILink), ByVal observechildren As Boolean, ByVal selectednodeids As ICollection(Of String), ByVal historictrainstarttime As Integer) As SignalizedNetwork


        ' Update Time Segments in a TRANSYT Network

        Dim sd As Integer


        ' The network resolution is multiplied by the seconds of the passed duration, and the
        ' product is stored in an Integer; for example a resolution of 2 and a 3 s duration give
        ' 6.
        sd = transytdata.Network.NetworkOptions.TrafficOptions.Advanced.Resolution.Value * cruisetimeorspeed.second




        ' The stored segment length is read as minutes, so a value of 15 becomes a 15 minute
        ' Duration; the count of segments is passed on unchanged beside it.
        Dim default_time_segment_length As New Cpdm.Units.Duration(transytdata.Network.NetworkOptions.NetworkTimings.TimeSegmentLength.Value, Cpdm.Units.Kind.Minutes)
        Dim numberoftimesegments = transytdata.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value

        ' Configure default PDM Data 
        Dim usechileanpdm = transytdata.Network.NetworkOptions.TrafficOptions.UseChileanPDM.Value
        ' Bus and tram defaults come from the network-wide advanced options, while per-source
        ' values are later read from the owning link in CreateLinkSource and CreateEntrySource.
        Dim bus_dispersal_parameters = ConvertTRANSYTFriendlyDispersalParameters(transytdata.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters)
        Dim tram_dispersal_parameters = ConvertTRANSYTFriendlyDispersalParameters(transytdata.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters)

        ' Configure default Fuel Consumption Data
        Dim fuelconsumptionparameters As New VehicleEmissions.EmissionsModel(transytdata.Network.NetworkOptions.FuelConsumption)

        ' Configure default Scale Factors
        Dim vehicle_flow_scale_factor As Double = transytdata.Network.NetworkOptions.TrafficOptions.VehicleFlowScalingFactor.Value / 100.0
        ' Scaling factors are entered as percentages and stored as fractions, so 100 becomes 1.0
        ' (no change) and 110 becomes 1.1.
        Dim pedestrian_flow_scale_factor As Double = transytdata.Network.NetworkOptions.TrafficOptions.PedestrianFlowScalingFactor.Value / 100.0
        ' The cruise factor starts as a plain fraction, for example 125 becomes 1.25, before the
        ' speed-mode check below may invert it.
        Dim cruise_time_scale_factor As Double = transytdata.Network.NetworkOptions.TrafficOptions.Advanced.CruiseScalingFactor.Value / 100.0
        ' In speed mode the factor is inverted, so an entered 125 percent becomes 1.0 / 1.25 =
        ' 0.8; a value of 0 would give infinity here.
        If transytdata.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Speeds Then cruise_time_scale_factor = 1.0 / cruise_time_scale_factor
        Dim ped_delay_value As Double = transytdata.Network.NetworkOptions.Economics.PedestrianMonetaryValueOfDelay.Value
        Dim veh_delay_value As Double = transytdata.Network.NetworkOptions.Economics.VehicleMonetaryValueOfDelay.Value
        Dim veh_stop_value As Double = transytdata.Network.NetworkOptions.Economics.VehicleMonetaryValueOfStops.Value
        ' The degree of saturation threshold is kept as an Integer, and the PCU length is passed
        ' on in its unit form without conversion.
        Dim degree_of_saturation_threshold As Integer = transytdata.Network.NetworkOptions.TrafficOptions.Advanced.DOSThreshold.Value
        Dim pcu_length As FrameworkModelUnits.UnitDistance = transytdata.Network.NetworkOptions.TrafficOptions.Advanced.PCULength.Value

        ' Convert legacy random delay mode
        Dim userandomdelay As Boolean = False
        ' Only the Classic random delay mode turns random delay on; every other mode leaves the
        ' flag False.
        If transytdata.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Value = TransytResults.RandomDelayModeSetting.RandomDelayMode.Classic Then
            userandomdelay = True
        End If

        ' The platoon threshold is read from the signal options rather than the traffic options
        ' and passed on unscaled.
        Dim txcplatoon As Double = transytdata.Network.NetworkOptions.SignalsOptions.Advanced.TxCPlatoonThreshold.Value

        ' Link-by-link dispersion is selected only when the traffic model is exactly
        ' LinkByLinkPDM; any other model gives False.
        Dim useLBL As Boolean = (transytdata.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.LinkByLinkPDM)


        ' Construct the TRANSYT Network
        Dim network As New SignalizedNetwork(gittransit, cruisetimeorspeed, _
                                     sd, default_time_segment_length, numberoftimesegments, _
                                     usechileanpdm, bus_dispersal_parameters, tram_dispersal_parameters, fuelconsumptionparameters, vehicle_flow_scale_factor, pedestrian_flow_scale_factor, cruise_time_scale_factor, _
                                     ped_delay_value, veh_delay_value, veh_stop_value, degree_of_saturation_threshold, pcu_length, userandomdelay, txcplatoon, useLBL)

        ' Update properties for Network from TRANSYT Data
        UpdateTRANSYTNetworkFromTRANSYTData(network, transytdata, ilinks, observechildren, selectednodeids, historictrainstarttime)

        ' The network is returned only after the update routine has run on it with the links, node
        ' selection and start time.
        Return network

    End Function


    ''' <summary>
    ''' Converts one set of bus or tram options into DispersionParameters. The two dispersion and
    ''' two travel-time coefficients are divided by 100, while acceleration is passed through
    ''' unchanged.
    ''' </summary>
    Private Shared Function ConvertTRANSYTFriendlyDispersalParameters(ByVal transytdispersalparams As TransytResults.ILinkType) As DispersionParameters

        ' The argument order is dispersion 1, dispersion 2, acceleration, travel time 1, travel
        ' time 2, the same order used when bus and tram parameters are built in the source
        ' helpers.
        Return New DispersionParameters( _
            transytdispersalparams.DispersionCoefficient1.Value / 100.0, _
            transytdispersalparams.DispersionCoefficient2.Value / 100.0, _
            transytdispersalparams.Acceleration.Value, _
            transytdispersalparams.TravelTimeCoefficient1.Value / 100.0, _
            transytdispersalparams.TravelTimeCoefficient2.Value / 100.0 _
            )


    End Function

    ''' <summary>
    ''' Finds the flow entry of a link whose time-segment attribute equals the given number.
    ''' </summary>
    Private Shared Function GetFlowForTimeSegment(ByVal transytlink As TRANSYTDataModel.TRANSYTData.ILink, ByVal timesegmentnumber As Integer) As TransytResults.IFlowInput

        ' FirstOrDefault gives the first match when segments repeat, and Nothing when no entry has
        ' that segment number.
        Return (From item In transytlink.Flows.Flows Where item.AttTimesegment.Value = timesegmentnumber).FirstOrDefault

    End Function

    ''' <summary>
    ''' Wraps one flare's saturation flow and effective storage in a StorageFlow that is tied to the
    ''' given network object.
    ''' </summary>
    Private Shared Function CreateStorageFlow(ByVal transytlaneproperty As TransytResults.IFlare, ByVal random_delay_obj As SignalizedNetwork) As StorageFlow

        Return New StorageFlow(random_delay_obj, transytlaneproperty.SaturationFlow.Value, transytlaneproperty.EffectiveStorage.Value)

    End Function

    ''' <summary>
    ''' Converts the TransytDataModel specification for a link source into a TRANSYTLibrary fixed traffic source
    ''' </summary>
    ''' <param name="random_delay_obj">the base network for TRANSYT</param>
    ''' <param name="node_source">The traffic specification to convert</param>
    ''' <returns>The TRANSYTLibrary link source</returns>
    ''' <remarks></remarks>
    Private Shared Function CreateLinkSource( _
                                    ByVal random_delay_obj As SignalizedNetwork, _
                                    ByVal node_source As TRANSYTDataModel.TRANSYTData.ILinkSource, _
                                    ByVal from_link As Approach, _
                                    ByVal to_link As Approach, _
                                    ByVal timesegmentnumber As Integer _
                                    ) As LinkSource

        ' The source must hold a flow for the requested segment, because the lookup result is
        ' dereferenced at once and an absent segment yields Nothing.
        Dim linkflow = GetSourceFlowForTimeSegment(node_source, timesegmentnumber).TotalFlowPCU.Value

        ' Unpack Link Source into TRANSYTLibrary Punchcard
        Dim cruise_time As Cpdm.Units.Duration = Cpdm.Units.Duration.Multiply(Cpdm.Units.Duration.Multiply(New Cpdm.Units.Duration(node_source.CruiseTime.Value, Cpdm.Units.Kind.Seconds), random_delay_obj.CruiseScalingFactor), to_link.FlowFactor)
        ' Cruise time is multiplied by the network cruise factor and by the to-link FlowFactor,
        ' and speed is divided by both, so the two forms stay consistent. For example, 20 s with a
        ' factor of 1.25 and a FlowFactor of 1.0 gives 25 s, and 40 speed units give 32.
        Dim cruise_speed As Cpdm.Units.Speed = Cpdm.Units.Speed.Multiply(Cpdm.Units.Speed.Multiply(node_source.CruiseSpeed.Value, 1.0 / random_delay_obj.CruiseScalingFactor), 1.0 / to_link.FlowFactor)
        ' Stationary time and free-running speed are taken as entered and are not scaled.
        Dim stopped_time As New Cpdm.Units.Duration(node_source.StationaryTime.Value, Cpdm.Units.Kind.Seconds)
        Dim freerunning_speed As Cpdm.Units.Speed = node_source.FreeRunningSpeed.Value


        ' These stay 0.0 for bus and tram sources, which carry their dispersion in the separate
        ' parameter objects instead.
        Dim near_lane_normal_dispersal As Double = 0.0
        Dim far_lane_travel_time_coefficient As Double = 0.0


        ' Advanced options are read from the nearest ancestor ILink of the source, so coefficients
        ' are per link rather than network-wide.
        Dim [interface] As TransytResults.IAdvancedOptions = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ILink)(node_source).Modelling.Advanced

        ' When the options are missing this throws a plain Exception, whereas CreateEntrySource
        ' raises ArgumentException in the same situation.
        If [interface] Is Nothing Then Throw New Exception("Source does not appear to belong to an appropriate parent item (either a link or a path segment)")


        Dim busdispersal1 As Double
        Dim busdispersal2 As Double
        Dim bustt1 As Double
        Dim bustt2 As Double
        Dim busacceleration As Double
        Dim tramdispersal1 As Double
        Dim tramdispersal2 As Double
        Dim tramtt1 As Double
        Dim tramtt2 As Double
        Dim tramacceleration As Double


        ' At most one of these two objects is set by the switch below, depending on the traffic
        ' kind; the other is passed to LinkSource as Nothing.
        Dim name_bus_parameters As DispersionParameters = Nothing
        Dim name_tram_parameters As DispersionParameters = Nothing

        ' Only need cruise time to be set here, joining signals can now differ
        Dim fixed_source_type As TrafficKind = TrafficKind.Normal


        ' Fill in default values for source parameters
        Select Case node_source.SourceTrafficType.Value

            ' Normal traffic uses the link's normal dispersion and travel-time coefficients, each
            ' turned from a percentage into a fraction, for example 35 becomes 0.35.
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
                fixed_source_type = TrafficKind.Normal
                near_lane_normal_dispersal = [interface].NormalDispersalCoefficient.Value / 100.0
                far_lane_travel_time_coefficient = [interface].NormalTravelTimeCoefficient.Value / 100.0

            ' Bus sources fill only the bus parameter object from the link's bus coefficients, so
            ' the normal dispersion values stay 0.0.
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                fixed_source_type = TrafficKind.Bus
                busdispersal1 = [interface].BusDispersionCoefficient1.Value / 100.0
                busdispersal2 = [interface].BusDispersionCoefficient2.Value / 100.0
                bustt1 = [interface].BusTravelTimeCoefficient1.Value / 100.0
                bustt2 = [interface].BusTravelTimeCoefficient2.Value / 100.0
                busacceleration = [interface].BusAcceleration.Value
                name_bus_parameters = New DispersionParameters(busdispersal1, busdispersal2, busacceleration, bustt1, bustt2)

            ' Tram sources mirror the bus case but read the tram coefficients and fill only the
            ' tram parameter object.
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                fixed_source_type = TrafficKind.Tram
                tramdispersal1 = [interface].TramDispersionCoefficient1.Value / 100.0
                tramdispersal2 = [interface].TramDispersionCoefficient2.Value / 100.0
                tramtt1 = [interface].TramTravelTimeCoefficient1.Value / 100.0
                tramtt2 = [interface].TramTravelTimeCoefficient2.Value / 100.0
                tramacceleration = [interface].TramAcceleration.Value
                name_tram_parameters = New DispersionParameters(tramdispersal1, tramdispersal2, tramacceleration, tramtt1, tramtt2)

            ' Pedestrian sources reuse the normal dispersion and travel-time coefficients, exactly
            ' as the Normal case does.
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Pedestrian
                fixed_source_type = TrafficKind.Pedestrian
                near_lane_normal_dispersal = [interface].NormalDispersalCoefficient.Value / 100.0
                far_lane_travel_time_coefficient = [interface].NormalTravelTimeCoefficient.Value / 100.0

            ' Any source type not listed above stops the build with NotImplementedException.
            Case Else
                Throw New NotImplementedException("Unknown Source Type")

        End Select

        ' The flow is passed as its hourly value, together with the scaled cruise values, the
        ' dispersion data for the chosen kind, and both approaches.
        Dim traffic_of_source As New LinkSource( _
            random_delay_obj, _
            linkflow.hour, _
            cruise_time, _
            cruise_speed, _
            stopped_time, _
            freerunning_speed, _
            near_lane_normal_dispersal, _
            far_lane_travel_time_coefficient, _
            name_bus_parameters, _
            name_tram_parameters, _
            fixed_source_type, _
            from_link, _
            to_link _
            )

        Return traffic_of_source

    End Function

    ''' <summary>
    ''' Builds an entry LinkSource from a source's Entry settings. The cruise values are scaled the
    ''' same way as in CreateLinkSource, but the flow is fixed at 0.0 and no time segment is
    ''' involved.
    ''' </summary>
    Private Shared Function CreateEntrySource(ByVal random_delay_obj As SignalizedNetwork, ByVal transyt_source As TransytResults.ILinkSources, ByVal from_link As Approach, ByVal to_link As Approach) As LinkSource

        ' Set Individual Source Data
        Dim cruise_time As Cpdm.Units.Duration = Cpdm.Units.Duration.Multiply(Cpdm.Units.Duration.Multiply(New Cpdm.Units.Duration(transyt_source.Entry.CruiseTime.Value, Cpdm.Units.Kind.Seconds), random_delay_obj.CruiseScalingFactor), to_link.FlowFactor)
        ' The speed is divided by the cruise factor and by the to-link FlowFactor, the inverse of
        ' the time scaling on the line above.
        Dim cruise_speed As Cpdm.Units.Speed = Cpdm.Units.Speed.Multiply(Cpdm.Units.Speed.Multiply(transyt_source.Entry.CruiseSpeed.Value, 1.0 / random_delay_obj.CruiseScalingFactor), 1.0 / to_link.FlowFactor)
        Dim stopped_time As New Cpdm.Units.Duration(transyt_source.Entry.StationaryTime.Value, Cpdm.Units.Kind.Seconds)
        Dim freerunning_speed As Cpdm.Units.Speed = transyt_source.Entry.FreeRunningSpeed.Value

        ' Unlike CreateLinkSource, the normal coefficients are filled below for every traffic
        ' kind, including buses and trams.
        Dim near_lane_normal_dispersal As Double = 0.0
        Dim far_lane_travel_time_coefficient As Double = 0.0


        ' The parent ILink supplies the advanced options; the Nothing check that follows raises
        ' ArgumentException.
        Dim [interface] As TransytResults.IAdvancedOptions = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ILink)(transyt_source).Modelling.Advanced

        If [interface] Is Nothing Then Throw New ArgumentException("Source does not appear to belong to an appropriate parent item (either a link or a path segment)")

        ' Normal dispersion and travel-time percentages become fractions, so 50 becomes 0.5.
        near_lane_normal_dispersal = [interface].NormalDispersalCoefficient.Value / 100.0
        far_lane_travel_time_coefficient = [interface].NormalTravelTimeCoefficient.Value / 100.0

        ' These locals hold the coefficients of whichever kind is chosen below; the bus case and
        ' the tram case each fill them before building that kind's parameter object.
        Dim tramdispersal1 As Double = 0.0
        Dim tramdispersal2 As Double = 0.0
        Dim bustt1 As Double = 0.0
        Dim bustt2 As Double = 0.0
        Dim busacceleration As Double = 0.0
        Dim name_bus_parameters As DispersionParameters = Nothing
        Dim name_tram_parameters As DispersionParameters = Nothing

        ' Only need cruise time to be set here, joining signals can now differ
        Dim fixed_source_type As TrafficKind = TrafficKind.Normal


        ' Fill in default values for source parameters
        Select Case transyt_source.Entry.SourceTrafficType.Value

            ' Normal sources set only the kind and rely on the normal coefficients already filled
            ' above.
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
                fixed_source_type = TrafficKind.Normal

            ' The bus case reads the link's bus dispersion, travel-time and acceleration values
            ' and sets only the bus parameter object.
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                fixed_source_type = TrafficKind.Bus
                tramdispersal1 = [interface].BusDispersionCoefficient1.Value / 100.0
                tramdispersal2 = [interface].BusDispersionCoefficient2.Value / 100.0
                bustt1 = [interface].BusTravelTimeCoefficient1.Value / 100.0
                bustt2 = [interface].BusTravelTimeCoefficient2.Value / 100.0
                busacceleration = [interface].BusAcceleration.Value
                name_bus_parameters = New DispersionParameters(tramdispersal1, tramdispersal2, busacceleration, bustt1, bustt2)


            ' The tram case reads the tram values into the same locals and sets only the tram
            ' parameter object.
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                fixed_source_type = TrafficKind.Tram
                tramdispersal1 = [interface].TramDispersionCoefficient1.Value / 100.0
                tramdispersal2 = [interface].TramDispersionCoefficient2.Value / 100.0
                bustt1 = [interface].TramTravelTimeCoefficient1.Value / 100.0
                bustt2 = [interface].TramTravelTimeCoefficient2.Value / 100.0
                busacceleration = [interface].TramAcceleration.Value
                name_tram_parameters = New DispersionParameters(tramdispersal1, tramdispersal2, busacceleration, bustt1, bustt2)

            ' Pedestrian sources set only the kind and keep the normal coefficients filled
            ' earlier.
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Pedestrian
                fixed_source_type = TrafficKind.Pedestrian


            Case Else
                Throw New NotImplementedException("Unknown Source Type")

        End Select


        ' Entry sources always carry a flow of 0.0 here, while every other field matches the
        ' layout used by CreateLinkSource.
        Dim traffic_of_source As New LinkSource( _
            random_delay_obj, _
            0.0, _
            cruise_time, _
            cruise_speed, _
            stopped_time, _
            freerunning_speed, _
            near_lane_normal_dispersal, _
            far_lane_travel_time_coefficient, _
            name_bus_parameters, _
            name_tram_parameters, _
            fixed_source_type, _
            from_link, _
            to_link _
            )

        Return traffic_of_source

    End Function

    ''' <summary>
    ''' Finds the flow of a link source whose time-segment attribute matches the given number.
    ''' </summary>
    Private Shared Function GetSourceFlowForTimeSegment(ByVal ilinksource As TRANSYTDataModel.TRANSYTData.ILinkSource, ByVal timesegmentnumber As Integer) As TransytResults.IFlowInput

        ' Returns the first match, or Nothing when the source has no flow for that segment.
        Return (From item In ilinksource.Flows Where item.AttTimesegment.Value = timesegmentnumber).FirstOrDefault

    End Function


    ''' <summary>
    ''' Collects every give-way conflict of one approach into GivewayInfo entries, resolving each
    ''' controlling item to one or more approaches, and then stores them with the link's capacity
    ''' settings through SetGivewayData.
    ''' </summary>
    Private Shared Sub UpdateGiveWayData( _
            ByVal transytdata As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, _
            ByVal createdlinks As Dictionary(Of Approach, TRANSYTDataModel.TRANSYTData.ILink), _
            ByVal link_conv_reverse As Dictionary(Of TRANSYTDataModel.TRANSYTData.ILink, Approach), _
            ByVal traffic_stream_lookup As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, CtmLink), _
            ByVal trals_link As Approach, _
            ByVal links_by_stream As Dictionary(Of CtmLink, List(Of Approach)), _
            ByVal downstream_links As Dictionary(Of Approach, List(Of Approach)))

        ' Collects one entry per affected approach, so a single conflict can add several entries.
        Dim all_valid_conflicts As New List(Of GivewayInfo)

        ' The approach must be a key of createdlinks, or the lookup throws KeyNotFoundException.
        Dim link = createdlinks(trals_link)

        ' A conflict whose controlling type matches none of the cases below adds no entry and
        ' raises no error.
        For Each conflict As TransytResults.IConflict In link.GiveWayData.Conflict
            ' The opposing percentage becomes a fraction, so 60 becomes 0.6; the slope is used as
            ' entered.
            Dim percent_opposing As Double = conflict.PercentageOpposing.Value / 100.0
            Dim slope As Double = conflict.SlopeCoefficient.Value

            ' Conflict shift and duration are read as seconds.
            Dim conflict_shift As New Cpdm.Units.Duration(conflict.ConflictShift.Value, Cpdm.Units.Kind.Seconds)
            Dim duration As New Cpdm.Units.Duration(conflict.ConflictDuration.Value, Cpdm.Units.Kind.Seconds)
            Dim upstream_signals_visible As Boolean = conflict.UpstreamSignalsVisible.Value

            ' The controlling type decides whether one approach, all approaches on a stopline, all
            ' approaches of a traffic stream, or only approaches making a given movement are
            ' added.
            Select Case conflict.ControllingType.Value
                ' The Link case adds exactly one entry, for the approach mapped from the
                ' controlling link.
                Case TransytResults.ControllingTypeNode.ControllingKind.Link
                    ' Is a link by link, just confirm link exists by getting links
                    Dim controlstreamid = conflict.ControllingLink.Value

                    Dim controlstream = transytdata.Network.FindLink(controlstreamid)


                    ' The controlling link must already have an approach in link_conv_reverse, or
                    ' the lookup throws.
                    Dim tlink = link_conv_reverse(controlstream)

                    all_valid_conflicts.Add( _
                     New GivewayInfo( _
                        percent_opposing, _
                        slope, _
                        conflict_shift, _
                        duration, _
                        tlink, _
                        upstream_signals_visible _
                        ) _
                    )


                ' The LinkShare case adds one entry for every approach that shares the controlling
                ' link's stopline CtmLink.
                Case TransytResults.ControllingTypeNode.ControllingKind.LinkShare

                    ' Is a link to alllink conflict, get link if exists
                    Dim controlstreamid = conflict.ControllingLink.Value

                    Dim controlstream As TRANSYTDataModel.TRANSYTData.ILink = transytdata.Network.FindLink(controlstreamid)


                    Dim tlink = link_conv_reverse(controlstream)

                    ' links_by_stream must hold the stopline as a key; each approach listed there
                    ' gets a copy of the same conflict values.
                    For Each alllink In links_by_stream(tlink.Stopline)

                        all_valid_conflicts.Add(New GivewayInfo( _
                         percent_opposing, _
                         slope, _
                         conflict_shift, _
                         duration, _
                         alllink, _
                         upstream_signals_visible _
                         ))

                    Next


                ' The TrafficStream case resolves the stream from its arm-and-stream id and adds
                ' one entry for every approach built on that stream.
                Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream

                    Dim controlstreamid = conflict.ControllingTrafficStream.Value

                    ' The raw id string is parsed into an ArmTrafficStreamId before the network
                    ' search.
                    Dim tstr As New App.TransytHelpers.ArmTrafficStreamId(controlstreamid)

                    Dim controlstream = transytdata.Network.FindTrafficStream(tstr)

                    ' The found stream must already be mapped to a CtmLink in
                    ' traffic_stream_lookup.
                    Dim tlink = traffic_stream_lookup(controlstream)

                    For Each alllink In links_by_stream(tlink)

                        all_valid_conflicts.Add(New GivewayInfo( _
                         percent_opposing, _
                         slope, _
                         conflict_shift, _
                         duration, _
                         alllink, _
                         upstream_signals_visible _
                         ))

                    Next


                ' The movement case keeps only approaches of the from-stream that lead into the
                ' to-stream.
                Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                    Dim controlstreamid_from = conflict.ControllingFromTrafficStream.Value
                    Dim controlstreamid_to = conflict.ControllingToTrafficStream.Value

                    Dim tstr_from As New App.TransytHelpers.ArmTrafficStreamId(controlstreamid_from)
                    Dim tstr_to As New App.TransytHelpers.ArmTrafficStreamId(controlstreamid_to)

                    Dim tstr_from_conv = transytdata.Network.FindTrafficStream(tstr_from)
                    Dim tstr_to_conv = transytdata.Network.FindTrafficStream(tstr_to)

                    Dim tstr_from_conv_conv = traffic_stream_lookup(tstr_from_conv)
                    Dim tstr_to_conv_conv = traffic_stream_lookup(tstr_to_conv)

                    ' For each from-stream approach, the loop scans its downstream approaches and
                    ' adds an entry whenever a downstream stopline equals the to-stream CtmLink.
                    ' Two matching downstream approaches therefore add the from approach twice.
                    For Each from_alllink In links_by_stream(tstr_from_conv_conv)
                        For Each to_alllink In downstream_links(from_alllink)
                            ' Equals compares the downstream stopline with the CtmLink of the
                            ' to-stream.
                            If to_alllink.Stopline.Equals(tstr_to_conv_conv) Then
                                all_valid_conflicts.Add(New GivewayInfo( _
                                    percent_opposing, _
                                    slope, _
                                    conflict_shift, _
                                    duration, _
                                    from_alllink, _
                                    upstream_signals_visible _
                                 ))
                            End If
                        Next

                    Next


            End Select

        Next

        ' The three flow limits are passed as entered, with no unit or percentage conversion.
        Dim maxflow = link.GiveWayData.MaxFlowAtGiveWay.Value
        Dim unopposedmax = link.GiveWayData.MaxFlowAtGiveWayUnopposed.Value
        Dim maxcongestedcapacity = link.GiveWayData.MaxCongestedCapacity.Value
        ' Both breakpoints are entered as percentages and stored as fractions, for example 80
        ' becomes 0.8.
        Dim giveway_breakpoint = link.GiveWayData.PercentageOpposed.Value / 100.0
        Dim conflictone_breakpoint = link.GiveWayData.OpposedByConflict1Only.Value / 100.0

        ' The approach receives the capacity settings and the full conflict list in a single call,
        ' which replaces whatever give-way data it held before.
        trals_link.SetGivewayData(New GivewayParameters(maxflow, unopposedmax, giveway_breakpoint, conflictone_breakpoint, maxcongestedcapacity, all_valid_conflicts))

    End Sub

    ''' <summary>
    ''' Update the specified CtmLink object (around a TRANSYT traffic stream) with properties from a given TRANSYTDataModel Traffic Stream (or link)
    ''' </summary>
    ''' <param name="createdlinks">Lookup that allows translation between TRANSYT specification objects and create TRANSYT library objects</param>
    ''' <param name="link_conv_reverse">Dictionary access of an approach by the index of a given ILink item</param>
    ''' <param name="traffic_stream_lookup">Dictionary access of a CtmLink item by the index of a given traffic stream</param>
    ''' <param name="target_stream">The CtmLink to update</param>
    ''' <remarks></remarks>
    Private Shared Sub UpdateVisibilityRestriction( _
                ByVal createdlinks As Dictionary(Of CtmLink, TRANSYTDataModel.TRANSYTData.ILink), _
                ByVal link_conv_reverse As Dictionary(Of TRANSYTDataModel.TRANSYTData.ILink, Approach), _
                ByVal traffic_stream_lookup As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, CtmLink), _
                ByVal target_stream As CtmLink)

        ' The target stream must be a key of createdlinks; its ILink supplies all the give-way
        ' values read below.
        Dim target_link = createdlinks(target_stream)

        ' Vertical GiveWayData Update
        Dim use_RR67_calibration As Boolean = target_link.GiveWayData.UseRR67.Value

        ' The storage-space count is wrapped as an Occupancy, and the turn radius is taken in
        ' metres.
        Dim num_storage_places As New MeasureModel.Occupancy(target_link.GiveWayData.NumberOfStorageSpaces.Value)
        ' The radius is read in metres before being passed on as a plain Double.
        Dim radius_of_turn As Double = target_link.GiveWayData.RadiusOfTurn.Value.metre

        ' Horizontal GiveWayData Update
        Dim visibility_restricted As Boolean = target_link.GiveWayData.VisibilityRestricted.Value

        ' This stays Nothing when visibility is not restricted, and is passed that way to
        ' VisibilityRestriction.
        Dim visibility_giveway As CtmLink = Nothing

        ' The network ancestor is looked up even when there is no restriction, but it is used only
        ' inside the restricted branch.
        Dim network = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Network)(target_link)

        ' Only a restricted link looks up the restricting item; the restriction type decides
        ' whether it is named by traffic stream or by link.
        If visibility_restricted Then

            ' Find the link or traffic stream that restricts it
            Dim restriction_type = target_link.GiveWayData.VisibilityRestrictedBy.Value

            Select Case restriction_type
                ' A traffic-stream restriction parses the id, finds the stream in the network, and
                ' maps it to its CtmLink.
                Case TransytResults.VisibilityRestrictedByType.VisibilityRestriction.TrafficStream

                    Dim visibility_restricted_by_traffic_stream As String = target_link.GiveWayData.VisibilityRestrictedByTrafficStream.Value

                    Dim tstr As New App.TransytHelpers.ArmTrafficStreamId(visibility_restricted_by_traffic_stream)

                    Dim pltraffic_stream = network.FindTrafficStream(tstr)


                    ' The restricting stream must already be in traffic_stream_lookup, or this
                    ' throws.
                    visibility_giveway = traffic_stream_lookup(pltraffic_stream)


                ' A link restriction finds the link by its id and uses the stopline CtmLink of its
                ' approach.
                Case TransytResults.VisibilityRestrictedByType.VisibilityRestriction.Link
                    ' Find the link
                    Dim visibility_restricted_by_link As String = target_link.GiveWayData.VisibilityRestrictedByLink.Value
                    Dim controlstream = network.FindLink(visibility_restricted_by_link)

                    ' The restricting link must have an approach in link_conv_reverse.
                    visibility_giveway = link_conv_reverse(controlstream).Stopline

                ' Any other restriction type throws NotImplementedException, so it never reaches
                ' SetGiveway.
                Case Else
                    Throw New NotImplementedException("Unknown Visiblity Restriction Type!")
            End Select


        End If


        ' Now perform update
        target_stream.SetGiveway(New VisibilityRestriction( _
        use_RR67_calibration, _
        num_storage_places, _
        radius_of_turn, _
        visibility_restricted, _
        visibility_giveway _
        ))

    End Sub

    ''' <summary>
    ''' Update the specified CtmLink object (around a TRANSYT traffic stream) with properties from a given TRANSYTDataModel Traffic Stream (or link)
    ''' </summary>
    ''' <param name="createdlinks">Lookup that allows translation between TRANSYT specification objects and create TRANSYT library objects</param>
    ''' <param name="link_conv_reverse">Dictionary access of an approach by the index of a given ILink item</param>
    ''' <param name="traffic_stream_lookup">Dictionary access of a CtmLink item by the index of a given traffic stream</param>
    ''' <param name="target_stream">The CtmLink to update</param>
    ''' <remarks></remarks>
    Private Shared Sub UpdateWalkOnRedData( _
                ByVal createdlinks As Dictionary(Of CtmLink, TRANSYTDataModel.TRANSYTData.ILink), _
                ByVal link_conv_reverse As Dictionary(Of TRANSYTDataModel.TRANSYTData.ILink, Approach), _
                ByVal traffic_stream_lookup As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, CtmLink), _
                ByVal target_stream As CtmLink)


        ' The target stream's ILink and its network ancestor supply the crossing data and the
        ' conflict lookups.
        Dim target_link = createdlinks(target_stream)
        Dim network = Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Network)(target_link)

        ' This stays Nothing for links that are not pedestrian or do not allow walking on red, and
        ' is still passed to SetWalkOnRed at the end.
        Dim walk_on_red_data As PedestrianCrossingInfo = Nothing

        ' Test for construction of pedestrian data
        If target_link.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian Then 'Pedestrian
            ' Crossing data is built only when both tests pass, that is a pedestrian link with
            ' walk-on-red allowed.
            If target_link.AllowWalkOnRed.Value Then ' Does not need to be updated though, therefore skip if not true


                ' Fill in data on base object (walk on red container)
                Dim traffic_direction As SignalState = SignalState.IntoJunction
                ' The direction setting is mapped to a SignalState; any value outside the three
                ' listed throws.
                Select Case target_link.WalkOnRedData.PedestrianTrafficDirection.Value
                    Case TransytResults.FirstVehicleDirectionSetting.FirstVehicleDirection.IntoJunction
                        traffic_direction = SignalState.IntoJunction
                    Case TransytResults.FirstVehicleDirectionSetting.FirstVehicleDirection.OutOfJunction
                        traffic_direction = SignalState.OutOfJunction
                    ' An isolated crossing is treated the same as traffic moving into the
                    ' junction.
                    Case TransytResults.FirstVehicleDirectionSetting.FirstVehicleDirection.IsolatedCrossing
                        traffic_direction = SignalState.IntoJunction
                    Case Else
                        Throw New NotImplementedException("Unknown Traffic Direction")
                End Select


                Dim look_direction As LinkKind = LinkKind.LookLeft
                ' The look direction maps one to one, with left-and-right becoming LookBoth; an
                ' unknown value throws.
                Select Case target_link.WalkOnRedData.PedestrianLookDirection.Value
                    Case TransytResults.PedestrianLookSetting.PedestrianLookDirection.LookLeft
                        look_direction = LinkKind.LookLeft
                    Case TransytResults.PedestrianLookSetting.PedestrianLookDirection.LookRight
                        look_direction = LinkKind.LookRight
                    Case TransytResults.PedestrianLookSetting.PedestrianLookDirection.LookLeftAndRight
                        look_direction = LinkKind.LookBoth
                    Case Else
                        Throw New NotImplementedException("Unknown Look Direction")
                End Select

                Dim crossing_style As StoplineKind = StoplineKind.IslandToPavement
                ' The three crossing styles map to StoplineKind values with matching names; an
                ' unknown style throws.
                Select Case target_link.WalkOnRedData.PedestrianCrossingStyle.Value
                    Case TransytResults.PedestrianCrossingSetting.PedestrianCrossingStyle.PavementToPavement
                        crossing_style = StoplineKind.PavementToPavement
                    Case TransytResults.PedestrianCrossingSetting.PedestrianCrossingStyle.PavementToIsland
                        crossing_style = StoplineKind.PavementToIsland
                    Case TransytResults.PedestrianCrossingSetting.PedestrianCrossingStyle.IslandToPavement
                        crossing_style = StoplineKind.IslandToPavement
                    Case Else
                        Throw New NotImplementedException("Unknown Crossing Style")
                End Select

                ' The lane count and crossing width are passed through without conversion.
                Dim num_crossing_lanes = target_link.WalkOnRedData.NumberOfLanes.Value
                Dim width_of_crossing = target_link.WalkOnRedData.CrossingWidth.Value
                ' Only the bunching factor is divided by 100, for example 120 becomes 1.2; the
                ' three pedestrian percentages below are passed as entered.
                Dim vehicle_bunching_coefficient As Double = target_link.WalkOnRedData.VehicleBunchingScalingFactor.Value / 100.0
                Dim percent_under18 As Double = target_link.WalkOnRedData.PedestrianUnder18s.Value
                Dim percent_over60 As Double = target_link.WalkOnRedData.PedestrianOver60.Value
                Dim percent_impaired As Double = target_link.WalkOnRedData.PedestrianImpaired.Value

                ' Gap Accepting Analyst Data
                Dim has_gap_accepting_penalty As Boolean = target_link.Modelling.HasPedGapAcceptingPenalty.Value
                ' The gap-accepting settings come from the link's Modelling section rather than
                ' from its walk-on-red data.
                Dim gap_accepting_limit As FrameworkModelUnits.Flow.UnitFlowPCU = target_link.Modelling.GapAcceptingLimit.Value
                Dim excess_gap_accepting_penalty As Double = target_link.Modelling.ExcessGapAcceptingPenalty.Value


                ' Fill in all conflicts
                Dim all_valid_conflicts As New List(Of WalkOnRedConflict)


                ' Each conflict becomes exactly one WalkOnRedConflict, with its clearance time in
                ' seconds and its vehicle saturation flow.
                For Each conflict As TransytResults.IWalkOnRedConflict In target_link.WalkOnRedData.Conflict
                    Dim conflictid As String = conflict.Description.Value
                    Dim deltasmax As New Cpdm.Units.Duration(conflict.VehicleClearanceTime.Value, Cpdm.Units.Kind.Seconds)
                    Dim vehflowmax As FrameworkModelUnits.Flow.UnitFlowPCU = conflict.VehicleSaturationFlow.Value

                    Dim pedtraffic_direction As SignalState = SignalState.IntoJunction
                    ' The per-conflict direction uses the same mapping as the crossing direction,
                    ' including isolated crossings becoming IntoJunction.
                    Select Case conflict.PedestrianTrafficDirection.Value
                        Case TransytResults.FirstVehicleDirectionSetting.FirstVehicleDirection.IntoJunction
                            pedtraffic_direction = SignalState.IntoJunction
                        Case TransytResults.FirstVehicleDirectionSetting.FirstVehicleDirection.OutOfJunction
                            pedtraffic_direction = SignalState.OutOfJunction
                        Case TransytResults.FirstVehicleDirectionSetting.FirstVehicleDirection.IsolatedCrossing
                            pedtraffic_direction = SignalState.IntoJunction
                        Case Else
                            Throw New NotImplementedException("Unknown Traffic Direction")
                    End Select


                    ' Walk-on-red conflicts accept only TrafficStream and LinkShare controllers;
                    ' any other type throws.
                    Select Case conflict.ControllingType.Value
                        Case TransytResults.ControllingTypeSetting.ControllingType.TrafficStream
                            ' Is a alllink, just get the traffic stream index by the id

                            Dim controlstreamid = conflict.ControllingTrafficStream.Value

                            Dim tstr As New App.TransytHelpers.ArmTrafficStreamId(controlstreamid)

                            Dim controlstream = network.FindTrafficStream(tstr)


                            ' The stream found by its parsed id must already be mapped to a
                            ' CtmLink.
                            Dim ctraffic_stream = traffic_stream_lookup(controlstream)


                            ' Fill in conflict properties
                            Dim target_conflict As New WalkOnRedConflict(deltasmax, conflictid, ctraffic_stream, vehflowmax, pedtraffic_direction)

                            ' Now place target conflict into list of conflicts
                            all_valid_conflicts.Add(target_conflict)

                        ' A LinkShare controller resolves to the stopline CtmLink of the
                        ' controlling link's approach.
                        Case TransytResults.ControllingTypeSetting.ControllingType.LinkShare
                            ' Is a Link, Types conflict with target link

                            Dim controlstreamid = conflict.ControllingLink.Value

                            Dim controlstream = network.FindLink(controlstreamid)

                            ' The controlling link must have an approach in link_conv_reverse.
                            Dim tlink = link_conv_reverse(controlstream)

                            ' Fill in conflict properties
                            Dim target_conflict As New WalkOnRedConflict(deltasmax, conflictid, tlink.Stopline, vehflowmax, pedtraffic_direction)

                            ' Now place target conflict into list of conflicts
                            all_valid_conflicts.Add(target_conflict)


                        ' An unsupported controlling type stops the build with
                        ' NotImplementedException.
                        Case Else
                            Throw New NotImplementedException("Unknown Conflict Type")

                    End Select

                Next

                ' The crossing info bundles the mapped settings, the percentages and the conflict
                ' list built above.
                walk_on_red_data = New PedestrianCrossingInfo( _
                    traffic_direction, _
                    look_direction, _
                    crossing_style, _
                    num_crossing_lanes, _
                    width_of_crossing, _
                    vehicle_bunching_coefficient, _
                    percent_under18, _
                    percent_over60, _
                    percent_impaired, _
                    has_gap_accepting_penalty, _
                    gap_accepting_limit, _
                    excess_gap_accepting_penalty, _
                    all_valid_conflicts _
                    )

            End If
        End If

        ' This call runs for every stream, so a stream that does not qualify has its walk-on-red
        ' data set to Nothing.
        target_stream.SetWalkOnRed(walk_on_red_data)
    End Sub

    ''' <summary>
    ''' Returns Nothing when either approach is missing; otherwise it builds the source through
    ''' CreateLinkSource for the given time segment.
    ''' </summary>
    Private Shared Function CreateLinkSourceBetween(ByVal random_delay_obj As SignalizedNetwork, ByVal link_source As TRANSYTDataModel.TRANSYTData.ILinkSource, ByVal fromlink As Approach, ByVal tolink As Approach, ByVal timesegmentnumber As Integer) As LinkSource

        ' Both approaches are tested with Or, so a missing one on either side skips the source.
        If fromlink Is Nothing Or tolink Is Nothing Then

            Return Nothing
        End If

        Return CreateLinkSource(random_delay_obj, link_source, tolink, fromlink, timesegmentnumber)

    End Function

    ''' <summary>
    ''' Return a link source specification for the given network traffic specification.
    ''' Uses links to packe the node from which the traffic comes and also the links to which it 
    ''' is to move. The links have already been expanded to approach objects prior to call
    ''' </summary>
    ''' <param name="random_delay_obj"></param>
    ''' <param name="link_source"></param>
    ''' <param name="fromlink"></param>
    ''' <param name="tolink"></param>
    ''' <param name="timesegmentnumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CreateLinkSourceForLinks(ByVal random_delay_obj As SignalizedNetwork, ByVal link_source As TRANSYTDataModel.TRANSYTData.ILinkSource, ByVal fromlink As TRANSYTDataModel.TRANSYTData.ILink, ByVal tolink As TRANSYTDataModel.TRANSYTData.ILink, ByVal link_lookup As Dictionary(Of TRANSYTDataModel.TRANSYTData.ILink, Approach), ByVal timesegmentnumber As Integer) As LinkSource

        ' A source whose from-link or to-link has no built approach yields Nothing instead of
        ' throwing.
        If Not link_lookup.ContainsKey(fromlink) Then Return Nothing
        If Not link_lookup.ContainsKey(tolink) Then Return Nothing

        ' Both links are known to be keys at this point, so these lookups cannot fail.
        Dim from_nwlink As Approach = link_lookup(fromlink)
        Dim to_nwlink As Approach = link_lookup(tolink)


        ' The link pair is reduced to approaches and handed on, so the Nothing checks in
        ' CreateLinkSourceBetween are the second layer of guarding.
        Return CreateLinkSourceBetween(random_delay_obj, link_source, from_nwlink, to_nwlink, timesegmentnumber)

    End Function

End Class
End Namespace
