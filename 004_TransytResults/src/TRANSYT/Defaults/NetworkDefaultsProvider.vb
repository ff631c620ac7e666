Imports App.Utilities
Imports SchemaModel
Imports App.Serialization
Imports VehicleEmissions
Imports App.Common
Imports AppGlobals
Imports Framework.Utilities.App_Options

Namespace Transyt.Defaults
    ''' <summary>
    ''' Returns default values, as strings, for schema properties picked out by lookup path or by
    ''' name, and default colours picked out by property name. The bus and tram numbers appear in
    ''' several branches and must be kept the same in each.
    ''' </summary>
    Friend Class NetworkDefaultsProvider
        Inherits SchemaNodeHelper


#Region "Property defaulter method"
        ''' <summary>
        ''' Default setting and added to Project. Note that is the Property does not exist in 
        ''' the Project, then a value will NOT be created for it, in this method.
        ''' Override this method to set a value (other than the Framework default e.g. False) 
        ''' for a Property.
        ''' </summary>
        ''' <param name="prop">Property in the Project for which the value is to be set.</param>
        ''' <returns><c>Valid value for the Property OR Nothing when a value is not valid / needed.</c></returns>
        ''' <remarks><c>Called by the default value setter method of the Project when deserializing a Project from XML OR when creating Properties.</c></remarks>
        Public Overrides Function GetCustomDefault(ByVal prop As SchemaElement) As String
            'Note that is the Property does not exist in the Project, then a value will NOT be created for it.
            If prop.Lookup.StartsWith("*/TRANSYTNetwork/NetworkOptions/TrafficOptions/Advanced/BusParameters/") Then
                ' Read on every call, so a default depends on the Chilean PDM setting at the
                ' moment the property is created or loaded, not when the project was first made.
                Dim bChilean As Boolean = GlobalSettings.settings.EnableChileanPdmOption
                Select Case prop.Name
                    Case "Acceleration"
                        If bChilean Then 'use default Acceleration speeds for UK Standard PDM. Note that when enabling Chilean PDM these values will need to adjusting accordingly.
                            Return "1.0"
                        Else
                            Return "0.94"
                        End If
                    ' Bus dispersion defaults, 70 and 15, do not depend on the PDM setting. Only
                    ' acceleration and travel-time coefficients switch.
                    Case "DispersionCoefficient1" : Return "70"
                    Case "DispersionCoefficient2" : Return "15"
                    Case "Name" : Return "Bus"
                    Case "PCUFactor" : Return "1"
                    Case "TravelTimeCoefficient1"
                        If bChilean Then
                            Return "60"
                        Else
                            Return "30"
                        End If
                    Case "TravelTimeCoefficient2"
                        If bChilean Then
                            Return "70"
                        Else
                            Return "85"
                        End If
                    ' An unrecognised name under this path throws instead of returning Nothing, so
                    ' a new property added to this schema node needs its own Case here.
                    Case Else : Throw New NotImplementedException("Unknown Bus Parameter!")
                End Select
            ElseIf prop.Lookup.StartsWith("*/TRANSYTNetwork/NetworkOptions/TrafficOptions/Advanced/TramParameters/") Then
                Dim bChilean As Boolean = GlobalSettings.settings.EnableChileanPdmOption
                Select Case prop.Name
                    Case "Acceleration"
                        If bChilean Then 'use default Acceleration speeds for UK Standard PDM. Note that when enabling Chilean PDM these values will need to adjusting accordingly.
                            Return "1.0"
                        Else
                            Return "0.94"
                        End If
                    ' Trams default to zero dispersion and travel-time coefficients of 100,
                    ' whatever the PDM setting.
                    Case "DispersionCoefficient1" : Return "0"
                    Case "DispersionCoefficient2" : Return "0"
                    Case "Name" : Return "Tram"
                    Case "PCUFactor" : Return "1"
                    Case "TravelTimeCoefficient1" : Return "100"
                    Case "TravelTimeCoefficient2" : Return "100"
                    Case Else : Throw New NotImplementedException("Unknown Bus Parameter!")
                End Select
            ElseIf prop.Lookup.StartsWith("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Buses/Advanced/") Then
                Dim bChilean As Boolean = GlobalSettings.settings.EnableChileanPdmOption
                Select Case prop.Name
                    Case "DispersionCoefficient1" : Return "70"
                    Case "DispersionCoefficient2" : Return "15"
                    Case "Acceleration"
                        If bChilean Then 'use default Acceleration speeds for UK Standard PDM. Note that when enabling Chilean PDM these values will need to adjusting accordingly.
                            Return "1.0"
                        Else
                            Return "0.94"
                        End If
                    Case "TravelTimeCoefficient1"
                        If bChilean Then
                            Return "60"
                        Else
                            Return "30"
                        End If
                    Case "TravelTimeCoefficient2"
                        If bChilean Then
                            Return "70"
                        Else
                            Return "85"
                        End If
                    Case "UseNetworkDefaultAcceleration"
                        ' Boolean.TrueString is "True", the same text returned for UseChileanPDM
                        ' further down.
                        Return Boolean.TrueString
                    Case Else : Throw New NotImplementedException("Unknown Bus Parameter!")
                End Select
            ElseIf prop.Lookup.StartsWith("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Trams/Advanced/") Then
                Dim bChilean As Boolean = GlobalSettings.settings.EnableChileanPdmOption
                Select Case prop.Name
                    Case "DispersionCoefficient1" : Return "0"
                    Case "DispersionCoefficient2" : Return "0"
                    Case "Acceleration"
                        If bChilean Then 'use default Acceleration speeds for UK Standard PDM. Note that when enabling Chilean PDM these values will need to adjusting accordingly.
                            Return "1.0"
                        Else
                            Return "0.94"
                        End If
                    Case "TravelTimeCoefficient1" : Return "100"
                    Case "TravelTimeCoefficient2" : Return "100"
                    Case "UseNetworkDefaultAcceleration" : Return Boolean.TrueString
                    Case Else : Throw New NotImplementedException("Unknown Tram Parameter!")
                End Select
            ElseIf prop.Lookup.StartsWith("*/TRANSYTNetwork/Links/Link/Modelling/Advanced/") Then
                Dim bChilean As Boolean = GlobalSettings.settings.EnableChileanPdmOption
                Select Case prop.Name

                    ' Links keep bus and tram values in one node under prefixed names. These
                    ' values must match the separate Bus and Tram branches above.
                    Case "BusAcceleration"
                        If bChilean Then 'use default Acceleration speeds for UK Standard PDM. Note that when enabling Chilean PDM these values will need to adjusting accordingly.
                            Return "1.0"
                        Else
                            Return "0.94"
                        End If
                    Case "BusDispersionCoefficient1" : Return "70"
                    Case "BusDispersionCoefficient2" : Return "15"
                    Case "BusTravelTimeCoefficient1"
                        If bChilean Then
                            Return "60"
                        Else
                            Return "30"
                        End If
                    Case "BusTravelTimeCoefficient2"
                        If bChilean Then
                            Return "70"
                        Else
                            Return "85"
                        End If
                    Case "TramAcceleration"
                        If bChilean Then 'use default Acceleration speeds for UK Standard PDM. Note that when enabling Chilean PDM these values will need to adjusting accordingly.
                            Return "1.0"
                        Else
                            Return "0.94"
                        End If
                    Case "TramDispersionCoefficient1" : Return "0"
                    Case "TramDispersionCoefficient2" : Return "0"
                    Case "TramTravelTimeCoefficient1" : Return "100"
                    Case "TramTravelTimeCoefficient2" : Return "100"

                    ' Both flags default to True, so links start out using the network-wide
                    ' acceleration.
                    Case "UseBusNetworkDefaultAcceleration", "UseTramNetworkDefaultAcceleration"
                        Return Boolean.TrueString
                    Case Else : Throw New NotImplementedException("Unknown Bus Parameter!")
                End Select
            ElseIf prop.Lookup.StartsWith("*/TRANSYTNetwork/NetworkOptions/FuelConsumption/") Then
                ' This branch has no Case Else. An unmatched name falls through to the checks
                ' below and ends at Nothing. A name that is matched but missing from the
                ' dictionary raises KeyNotFoundException.
                Dim d As Dictionary(Of Axis, Double) = VehicleProportionsTable.GetInstance().Proportions
                Select Case prop.Name
                    Case "ProportionCarDiesel"
                        ' Rounded to three decimals before saving, so a proportion of 0.12345 is
                        ' stored as 0.123. The stored proportions may therefore not add up to
                        ' exactly 1.
                        Return XmlHelpers.UtilXmlIO.WriteDouble(Math.Round(d(Axis.CarDiesel), 3))
                    Case "ProportionCarPetrol"
                        Return XmlHelpers.UtilXmlIO.WriteDouble(Math.Round(d(Axis.CarPetrol), 3))
                    Case "ProportionLGVDiesel"
                        Return XmlHelpers.UtilXmlIO.WriteDouble(Math.Round(d(Axis.LgvDiesel), 3))
                    Case "ProportionLGVPetrol"
                        Return XmlHelpers.UtilXmlIO.WriteDouble(Math.Round(d(Axis.LgvPetrol), 3))
                    Case "ProportionOGV1"
                        Return XmlHelpers.UtilXmlIO.WriteDouble(Math.Round(d(Axis.Ogv1), 3))
                    Case "ProportionOGV2"
                        Return XmlHelpers.UtilXmlIO.WriteDouble(Math.Round(d(Axis.Ogv2), 3))
                    Case "ProportionPSV"
                        Return XmlHelpers.UtilXmlIO.WriteDouble(Math.Round(d(Axis.Psv), 3))
                End Select
            End If

            ' This is a separate If rather than an ElseIf. Only the fuel branch can reach it
            ' without returning or throwing.
            If prop.Lookup = "*/FileDescription/DrivingSide" Then
                Select Case AppHost.SettingsFramework.DefaultDrivingSide
                    Case EnumDefaultDrivingSide.DriveOnRight : Return "Right"
                    Case EnumDefaultDrivingSide.DriveOnLeft : Return "Left"
                    ' A new driving-side enumeration value throws here until it is given a Case.
                    Case Else : Throw New NotImplementedException("Default driving side preference - enumeration value not recognised.")
                End Select
            End If

            If prop.Lookup = "*/FileDescription/Enumerator" Then
                My.User.InitializeWithWindowsUser()
                Return My.User.Name
            ElseIf prop.Lookup = "*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/GiveWayData/AllMovements/Conflict/ControllingType" Then
                Return "TrafficStream"
            ElseIf prop.Lookup = "*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/GiveWayData/Movement/Conflict/ControllingType" Then
                Return "TrafficStream"
            ElseIf prop.Lookup = "*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/PathSegments/PathSegment/GiveWayData/Conflict/ControllingType" Or prop.Lookup = "*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/PathSegmentsFeeder/PathSegment/GiveWayData/Conflict/ControllingType" Then
                Return "TrafficStream"
            ElseIf prop.Lookup = "*/TRANSYTNetwork/Links/Link/GiveWayData/Conflict/ControllingType" Then
                Return "LinkShare"
            ElseIf prop.Lookup = "*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing/Side/EntryLink/GiveWayData/Conflict/ControllingType" Or prop.Lookup = "*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing/Side/ExitLink/GiveWayData/Conflict/ControllingType" Then
                Return "TrafficStream"
            ElseIf prop.Lookup.StartsWith("*/Options/Units") AndAlso Not String.IsNullOrEmpty(GlobalSettings.settings.CostUnit) Then
                Return GlobalSettings.settings.CostUnit
            ElseIf prop.Lookup = "*/TRANSYTNetwork/NetworkOptions/TrafficOptions/UseChileanPDM" Then
                ' Mirrors the global option, so a new project opens with the same PDM choice as
                ' the bus and tram values above.
                Return If(GlobalSettings.settings.EnableChileanPdmOption, "True", "False")
            ElseIf prop.Name = "ScenarioName" Then
                ' The four-digit year from the local clock.
                Return Date.Now.Year.ToString
            End If

            ' Nothing means there is no custom default, and the caller keeps the framework default
            ' for the property's type.
            Return Nothing 'don't know how to default this Property.

        End Function
#End Region

#Region "Color defaulter method"
        ''' <summary>
        ''' Method for setting a default value for a setting of type Colour.
        ''' Called by Properties when reading in a project from xml when a color has not been specified in the xml.
        ''' </summary>
        ''' <param name="property">Property in the Project for which the colour is to be set.</param>
        ''' <returns>Default value for Colour.</returns>
        Public Overrides Function GetDefaultPoint(ByVal [property] As SchemaElement) As Colour

            ' Matched by name only, so a colour name shared by several element types, such as
            ' "Colour", gets the same default everywhere.
            Select Case [property].Name

                Case "Background_Colour"
                    ' Given with an explicit alpha and the GDI colour space, unlike the
                    ' three-argument entries.
                    Return New Colour(255, 255, 255, 255, Colour.ColourSpace.Gdi)
                Case "Colour" 'label / plot / GPS / Variable message sign / user arrow / Zones in simulation module.
                    Return New Colour(0, 0, 0)
                Case "Connector_Colour" : Return New Colour(160, 160, 160)
                Case "Connector_Colour_FlowCone" : Return New Colour(255, 0, 0)
                Case "Connector_Stub_Colour" : Return New Colour(160, 160, 160)
                Case "Foreground_Colour" : Return New Colour(0, 0, 0, 255, Colour.ColourSpace.Gdi)
                Case "Link_Colour_PedLinkArrows" : Return New Colour(255, 255, 255)
                Case "Link_Colour_StdLinkArrows" : Return New Colour(0, 0, 0)
                Case "Link_Colour_UserArrows" : Return New Colour(0, 192, 192)
                Case "Arm_Colour_UserArrows" : Return New Colour(0, 192, 192)
                Case "Node_Colour_SignalsCone" : Return New Colour(0, 255, 0)
                Case "Node_Colour_TrafficCone" : Return New Colour(0, 0, 255)
                Case "Arm_Colour_PedLinkArrows" : Return New Colour(255, 255, 255)
                Case "Arm_Colour_StdLinkArrows" : Return New Colour(0, 0, 0)
                Case "Arm_Colour_ID" : Return New Colour(0, 0, 128)
                Case "Link_Colour_ID" : Return New Colour(0, 0, 128)
                Case "OverlayBox_RootColour" : Return New Colour(100, 100, 255, 255, Colour.ColourSpace.Gdi)
                Case "Quantity_Bar_Colour_3D" : Return New Colour(100, 100, 255, 255, Colour.ColourSpace.Gdi)
                Case "Stopline_Colour"
                    'Stoplines always appeared black, never coloured.
                    Return New Colour(0, 0, 0, 255, Colour.ColourSpace.Gdi)
            End Select

            ' Every colour property must have a Case above. An unmatched name stops loading with
            ' this exception instead of getting a fallback colour.
            Throw New NotImplementedException(String.Format("Colour Defaulter - Missing colour! ( {0} )", [property].Name))

        End Function

#End Region

    End Class
End Namespace
