' Sets the random parameter and vehicle-in-service inclusion on the advanced modelling data of
' every link and of every traffic stream in every arm. For each item, the type to apply is
' resolved from the network traffic options and the item's own type. A network force setting wins;
' an item set to network default takes the network's plain setting; otherwise the item's own type
' is used. The resolved type then picks a fixed value, and the automatic type chooses by whether
' the item is signal controlled, restricted and give way. Links and traffic streams run two
' matching copies of the same logic because their advanced modelling types differ.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults

Namespace Transyt.CycleTiming
Friend Class TrafficRandomnessUpdater

    ''' <summary>
    ''' The traffic options are read once and passed to each item. The three flags come from the
    ''' item itself, so each link and each traffic stream is judged by its own settings.
    ''' </summary>
    Public Shared Sub ApplyRandomnessToAll(ByVal dataFileTransyt As DataFileTransyt)
        Dim trafficOptions As TrafficOptionsSection = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions
        'Links
        For Each lnk In dataFileTransyt.TransytData.Network.Links.Links
            Dim isRestricted As Boolean = lnk.HasRestrictedFlow.Value
            Dim isSignalControlled As Boolean = lnk.IsSignalControlled.Value
            Dim isGiveWay As Boolean = lnk.IsGiveWay.Value
            TransitionLinkModellingAdvancedX64(lnk.Modelling.Advanced, trafficOptions, isRestricted, isSignalControlled, isGiveWay)
        Next
        'TrafficStreams
        For Each armItem In dataFileTransyt.TransytData.Network.Arms.Arms
            For Each stream In armItem.TrafficStreams.TrafficStreams
                Dim isRestricted As Boolean = stream.HasRestrictedFlow.Value
                Dim isSignalControlled As Boolean = stream.IsSignalControlled.Value
                Dim isGiveWay As Boolean = stream.IsGiveWay.Value
                TransitionTrafficStreamModellingAdvancedX64(stream.Modelling.Advanced, trafficOptions, isRestricted, isSignalControlled, isGiveWay)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The type is resolved before any value is written. A Custom result leaves the stored value
    ''' untouched, while any other result overwrites what the item held. Example: network
    ''' ForceToUniform with the stream set to Custom resolves to Uniform, and the random parameter
    ''' is set to 0.5.
    ''' </summary>
    Private Shared Sub TransitionTrafficStreamModellingAdvancedX64(ByVal streamAdvanced As TrafficStreamModellingAdvanced, ByVal trafficOptions As TrafficOptionsSection, ByVal isRestricted As Boolean, ByVal isSignalControlled As Boolean, ByVal isGiveWay As Boolean)
        Dim defaultRandomParameterType As RandomModeSetting.RandomMode = trafficOptions.Advanced.TypeOfRandomParameter.Value
        Dim defaultVehicleInServiceType As VehicleInServiceSetting.VehicleInServiceType = trafficOptions.Advanced.TypeOfVehicleInService.Value
        Dim trafficStreamRandomParameterType As RandomParameterSetting.RandomParameterType = streamAdvanced.TypeOfRandomParameter.Value
        Dim trafficStreamVehicleInServiceType As LinkVehicleInServiceSetting.VehicleInServiceType = streamAdvanced.TypeOfVehicleInService.Value
        Dim actualRandomParameterType As RandomParameterSetting.RandomParameterType = TransitionRandomParameterTypeX64(defaultRandomParameterType, trafficStreamRandomParameterType)
        Dim actualVehicleInServiceType As LinkVehicleInServiceSetting.VehicleInServiceType = TransitionVehicleInServiceTypeX64(defaultVehicleInServiceType, trafficStreamVehicleInServiceType)
        ' If the resolver hands back NetworkDefault, which happens when the network setting
        ' matches none of its cases, the value falls to Case Else and throws.
        Select Case actualRandomParameterType
            Case RandomParameterSetting.RandomParameterType.Automatic
                ' Example: IsSignalControlled False, HasRestrictedFlow True and IsGiveWay True
                ' give 0.75, while a signal-controlled give-way stream falls through to 0.5.
                If Not isSignalControlled And Not isRestricted And isGiveWay Then
                    'use 1 - not signal controlled, unrestricted give way
                    streamAdvanced.RandomParameter.Value = 1.0
                ElseIf Not isSignalControlled And isRestricted And isGiveWay Then
                    'use 0.75 - not signal controlled, restricted give way
                    streamAdvanced.RandomParameter.Value = 0.75
                Else
                    'All other cases use 0.5 - legacy approach
                    streamAdvanced.RandomParameter.Value = 0.5
                End If
            Case RandomParameterSetting.RandomParameterType.Uniform
                streamAdvanced.RandomParameter.Value = 0.5
            Case RandomParameterSetting.RandomParameterType.Random
                streamAdvanced.RandomParameter.Value = 1.0
            Case RandomParameterSetting.RandomParameterType.Custom
                'Nothing to be done
            Case Else
                Throw New NotImplementedException("Unknown Random Parameter Type...")
        End Select
        Select Case actualVehicleInServiceType
            Case LinkVehicleInServiceSetting.VehicleInServiceType.Automatic
                ' Only the unsignalled, unrestricted give-way case is included. A restricted or
                ' signal-controlled give-way stream is not.
                If Not isSignalControlled And Not isRestricted And isGiveWay Then
                    'use this option - not signal controlled, unrestricted give way
                    streamAdvanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.Included
                Else
                    'do not use this option because adds car force down for queue spill cases
                    streamAdvanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.NotIncluded
                End If
            Case LinkVehicleInServiceSetting.VehicleInServiceType.Uniform
                'Do not use this option because speed problems
                streamAdvanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.NotIncluded
            Case LinkVehicleInServiceSetting.VehicleInServiceType.Random
                streamAdvanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.Included
            Case LinkVehicleInServiceSetting.VehicleInServiceType.Custom
                'Nothing to be done
            Case Else
                Throw New NotImplementedException("Unknown Vehicle In Service Type...")
        End Select
    End Sub

    ''' <summary>
    ''' Mirrors the traffic stream routine step for step on the link's advanced modelling data. A
    ''' change to the rules has to be made in both routines to keep links and traffic streams
    ''' consistent.
    ''' </summary>
    Private Shared Sub TransitionLinkModellingAdvancedX64(ByVal linkAdvanced As LinkModellingAdvanced, ByVal trafficOptions As TrafficOptionsSection, ByVal isRestricted As Boolean, ByVal isSignalControlled As Boolean, ByVal isGiveWay As Boolean)
        Dim defaultRandomParameterType As RandomModeSetting.RandomMode = trafficOptions.Advanced.TypeOfRandomParameter.Value
        Dim defaultVehicleInServiceType As VehicleInServiceSetting.VehicleInServiceType = trafficOptions.Advanced.TypeOfVehicleInService.Value
        Dim linkRandomParameterType As RandomParameterSetting.RandomParameterType = linkAdvanced.TypeOfRandomParameter.Value
        Dim linkVehicleInServiceType As LinkVehicleInServiceSetting.VehicleInServiceType = linkAdvanced.TypeOfVehicleInService.Value
        Dim actualRandomParameterType As RandomParameterSetting.RandomParameterType = TransitionRandomParameterTypeX64(defaultRandomParameterType, linkRandomParameterType)
        Dim actualVehicleInServiceType As LinkVehicleInServiceSetting.VehicleInServiceType = TransitionVehicleInServiceTypeX64(defaultVehicleInServiceType, linkVehicleInServiceType)
        Select Case actualRandomParameterType
            Case RandomParameterSetting.RandomParameterType.Automatic
                If Not isSignalControlled And Not isRestricted And isGiveWay Then
                    'use 1 - not signal controlled, unrestricted give way
                    linkAdvanced.RandomParameter.Value = 1.0
                ElseIf Not isSignalControlled And isRestricted And isGiveWay Then
                    'use 0.75 - not signal controlled, restricted give way
                    linkAdvanced.RandomParameter.Value = 0.75
                Else
                    'All other cases use 0.5 - legacy approach
                    linkAdvanced.RandomParameter.Value = 0.5
                End If
            Case RandomParameterSetting.RandomParameterType.Uniform
                linkAdvanced.RandomParameter.Value = 0.5
            Case RandomParameterSetting.RandomParameterType.Random
                linkAdvanced.RandomParameter.Value = 1.0
            Case RandomParameterSetting.RandomParameterType.Custom
                'Nothing to be done
            Case Else
                Throw New NotImplementedException("Unknown Random Parameter Type...")
        End Select
        ' Vehicle in service is resolved separately from the random parameter. An item can
        ' therefore keep a Custom value for one and receive a fixed value for the other.
        Select Case actualVehicleInServiceType
            Case LinkVehicleInServiceSetting.VehicleInServiceType.Automatic
                If Not isSignalControlled And Not isRestricted And isGiveWay Then
                    'use this option - not signal controlled, unrestricted give way
                    linkAdvanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.Included
                Else
                    'do not use this option because adds car force down for queue spill cases
                    linkAdvanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.NotIncluded
                End If
            Case LinkVehicleInServiceSetting.VehicleInServiceType.Uniform
                'Do not use this option because speed problems
                linkAdvanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.NotIncluded
            Case LinkVehicleInServiceSetting.VehicleInServiceType.Random
                linkAdvanced.VehicleInService.Value = VehicleInServiceInclusionSetting.InclusionState.Included
            Case LinkVehicleInServiceSetting.VehicleInServiceType.Custom
                'Nothing to be done
            Case Else
                Throw New NotImplementedException("Unknown Vehicle In Service Type...")
        End Select
    End Sub

    ''' <summary>
    ''' Maps the network-level vehicle-in-service setting and the item's own setting onto the item
    ''' enumeration. Example: network Uniform with item Random returns Random; network Uniform with
    ''' item NetworkDefault returns Uniform; network ForceToAutomatic returns Automatic whatever the
    ''' item holds.
    ''' </summary>
    Private Shared Function TransitionVehicleInServiceTypeX64(ByVal networkLevelType As VehicleInServiceSetting.VehicleInServiceType, ByVal itemLevelType As LinkVehicleInServiceSetting.VehicleInServiceType) As LinkVehicleInServiceSetting.VehicleInServiceType
        Select Case networkLevelType
            Case VehicleInServiceSetting.VehicleInServiceType.ForceToAutomatic
                Return LinkVehicleInServiceSetting.VehicleInServiceType.Automatic
            Case VehicleInServiceSetting.VehicleInServiceType.ForceToUniform
                Return LinkVehicleInServiceSetting.VehicleInServiceType.Uniform
            Case VehicleInServiceSetting.VehicleInServiceType.ForceToRandom
                Return LinkVehicleInServiceSetting.VehicleInServiceType.Random
            Case Else
                ' Reached only when the network setting is not a force option. An explicit item
                ' type, including Custom, is then kept.
                Select Case itemLevelType
                    Case LinkVehicleInServiceSetting.VehicleInServiceType.NetworkDefault
                        Select Case networkLevelType
                            Case VehicleInServiceSetting.VehicleInServiceType.Automatic
                                Return LinkVehicleInServiceSetting.VehicleInServiceType.Automatic
                            Case VehicleInServiceSetting.VehicleInServiceType.Uniform
                                Return LinkVehicleInServiceSetting.VehicleInServiceType.Uniform
                            Case VehicleInServiceSetting.VehicleInServiceType.Random
                                Return LinkVehicleInServiceSetting.VehicleInServiceType.Random
                        End Select
                    Case Else
                        Return itemLevelType
                End Select
        End Select
        ' Reached only when the item is NetworkDefault and the network value matches none of the
        ' inner cases. NetworkDefault is then returned, and the caller's Case Else throws.
        Return itemLevelType
    End Function

    ''' <summary>
    ''' Applies the same resolution as the vehicle-in-service resolver, for the random parameter
    ''' type. Force options override the item; NetworkDefault takes the network's plain Automatic,
    ''' Uniform or Random; any other item type is returned unchanged.
    ''' </summary>
    Private Shared Function TransitionRandomParameterTypeX64(ByVal networkLevelType As RandomModeSetting.RandomMode, ByVal itemLevelType As RandomParameterSetting.RandomParameterType) As RandomParameterSetting.RandomParameterType
        Select Case networkLevelType
            Case RandomModeSetting.RandomMode.ForceToAutomatic
                Return RandomParameterSetting.RandomParameterType.Automatic
            Case RandomModeSetting.RandomMode.ForceToUniform
                Return RandomParameterSetting.RandomParameterType.Uniform
            Case RandomModeSetting.RandomMode.ForceToRandom
                Return RandomParameterSetting.RandomParameterType.Random
            Case Else
                Select Case itemLevelType
                    Case RandomParameterSetting.RandomParameterType.NetworkDefault
                        Select Case networkLevelType
                            Case RandomModeSetting.RandomMode.Automatic
                                Return RandomParameterSetting.RandomParameterType.Automatic
                            Case RandomModeSetting.RandomMode.Uniform
                                Return RandomParameterSetting.RandomParameterType.Uniform
                            Case RandomModeSetting.RandomMode.Random
                                Return RandomParameterSetting.RandomParameterType.Random
                        End Select
                    Case Else
                        Return itemLevelType
                End Select
        End Select
        ' As in the other resolver, only an item NetworkDefault with an unmatched network value
        ' reaches here, and NetworkDefault goes back to the caller.
        Return itemLevelType
    End Function


End Class
End Namespace
