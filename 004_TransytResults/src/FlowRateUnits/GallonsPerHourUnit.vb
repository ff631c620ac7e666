' Converts a flow rate between the stored base value and gallons per hour for display. The display
' value is the base value times GallonsPerLitre, and the base value is the display value divided
' by it. Both directions are rounded to the application's internal data-file decimal places.
Option Strict On
Option Explicit On
Option Compare Binary

Imports Framework.DataFileNS
Imports Core

Namespace FlowRateUnits

    Friend Class GallonsPerHourUnit
        Inherits ReversibleUnitConverter

        Public Overrides Function ConvertForward(ByVal source As IXmlTextSerializable, ByVal decIn As Double) As Double

            ' Rounding here and in ConvertBackward means a round trip can differ from the input in
            ' its last kept digit.
            Return System.Math.Round(decIn * (FuelEconomyUnits.VolumeDistanceUnitsBase.GallonsPerLitre), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)

        End Function

        Public Overrides Function ConvertBackward(ByVal source As IXmlTextSerializable, ByVal decIn As Double) As Double

            Return System.Math.Round(decIn / (FuelEconomyUnits.VolumeDistanceUnitsBase.GallonsPerLitre), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)

        End Function

        Protected Overrides Function UnitLabel() As String

            Return Localisation.Translator.Translate("Gallons per hour")

        End Function

    End Class

End Namespace
