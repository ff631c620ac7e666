' Maps vehicle-type values to display prefixes and to the data model's source traffic types.
' AllVehicleTypes lists Kind0 to Kind3, while StreamVehicleTypes leaves out Kind3. Kind3 is the
' kind that ToSourceTrafficType rejects and that neither matching function accepts. Looping over
' StreamVehicleTypes therefore never reaches a throwing branch and never falls through to a
' default false. All four mapping functions use the same pairing: Kind0 with Normal, Kind1 with
' Bus or Buses, and Kind2 with Tram or Trams.
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData

Namespace App.TransytHelpers
Class VehicleTypeHelper
    ''' <summary>
    ''' Each call builds a new list, so a caller that adds or removes items does not change what
    ''' later calls return.
    ''' </summary>
    Public Shared Function AllVehicleTypes() As List(Of TRANSYTDataModel.Utilities.VehicleType)
        Dim tmp As New List(Of TRANSYTDataModel.Utilities.VehicleType) From {
            TRANSYTDataModel.Utilities.VehicleType.Kind0,
            TRANSYTDataModel.Utilities.VehicleType.Kind1,
            TRANSYTDataModel.Utilities.VehicleType.Kind2,
            TRANSYTDataModel.Utilities.VehicleType.Kind3
        }
        Return tmp
    End Function
    ''' <summary>
    ''' Kind3 is left out because the stream-related conversions below do not handle it.
    ''' </summary>
    Public Shared Function StreamVehicleTypes() As List(Of TRANSYTDataModel.Utilities.VehicleType)
        Dim tmp As New List(Of TRANSYTDataModel.Utilities.VehicleType) From {
            TRANSYTDataModel.Utilities.VehicleType.Kind0,
            TRANSYTDataModel.Utilities.VehicleType.Kind1,
            TRANSYTDataModel.Utilities.VehicleType.Kind2
        }
        Return tmp
    End Function

    ''' <summary>
    ''' The result is one letter, a hyphen, then the given text. For example, "12" with Kind1 gives
    ''' "B-12". Any value other than the four listed kinds throws.
    ''' </summary>
    Public Shared Function PrefixWithVehicleType(numberToPrepend As String, vehicleType As TRANSYTDataModel.Utilities.VehicleType) As String
        Select Case vehicleType
            Case TRANSYTDataModel.Utilities.VehicleType.Kind0
                Return String.Format("N-{0}", numberToPrepend)
            Case TRANSYTDataModel.Utilities.VehicleType.Kind1
                Return String.Format("B-{0}", numberToPrepend)
            Case TRANSYTDataModel.Utilities.VehicleType.Kind2
                Return String.Format("T-{0}", numberToPrepend)
            Case TRANSYTDataModel.Utilities.VehicleType.Kind3
                Return String.Format("P-{0}", numberToPrepend)
            Case Else
                Throw New NotImplementedException("Unknown Vehicle Type")
        End Select
    End Function

    ''' <summary>
    ''' This is an equality check against the same mapping that ToSourceTrafficType uses. Kind3 and
    ''' unknown values return False here instead of throwing.
    ''' </summary>
    Public Shared Function MatchesTrafficType(sourceTrafficType As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType, vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Boolean
        Select Case vehicleType
            Case TRANSYTDataModel.Utilities.VehicleType.Kind0
                Return sourceTrafficType = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
            Case TRANSYTDataModel.Utilities.VehicleType.Kind1
                Return sourceTrafficType = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
            Case TRANSYTDataModel.Utilities.VehicleType.Kind2
                Return sourceTrafficType = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' The match is on a substring of the setting's text form, not on its enum value. Any text that
    ''' contains "Bus" counts for Kind1, and the comparison is case-sensitive. Kind3 and unknown
    ''' values skip every case and reach the final False.
    ''' </summary>
    Public Shared Function MatchesSourceTypeName(popData As TransytResults.TrafficTypeSetting.TrafficType, vehicleType As TRANSYTDataModel.Utilities.VehicleType) As Boolean
        Select Case vehicleType
            Case TRANSYTDataModel.Utilities.VehicleType.Kind0
                If TransytResults.TrafficTypeSetting.ToText(popData).Contains("Normal") Then
                    Return True
                End If
            Case TRANSYTDataModel.Utilities.VehicleType.Kind1
                If TransytResults.TrafficTypeSetting.ToText(popData).Contains("Bus") Then
                    Return True
                End If
            Case TRANSYTDataModel.Utilities.VehicleType.Kind2
                If TransytResults.TrafficTypeSetting.ToText(popData).Contains("Tram") Then
                    Return True
                End If

        End Select
        Return False

    End Function

    ''' <summary>
    ''' Kind3 and unknown values both throw, each with its own message. Values taken from
    ''' StreamVehicleTypes always return a result.
    ''' </summary>
    Public Shared Function ToSourceTrafficType(vehicleType As TRANSYTDataModel.Utilities.VehicleType) As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType
        Select Case vehicleType
            Case TRANSYTDataModel.Utilities.VehicleType.Kind0
                Return MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
            Case TRANSYTDataModel.Utilities.VehicleType.Kind1
                Return MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
            Case TRANSYTDataModel.Utilities.VehicleType.Kind2
                Return MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
            Case TRANSYTDataModel.Utilities.VehicleType.Kind3
                Throw New NotImplementedException("Not for Traffic Stream.")
            Case Else
                Throw New NotImplementedException("Invalid Traffic Type")
        End Select
    End Function
End Class
End Namespace
