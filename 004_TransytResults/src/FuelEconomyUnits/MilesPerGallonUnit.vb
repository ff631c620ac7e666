' Converts fuel economy between the stored value and miles per gallon. Both directions use the
' same formula, k / x, where k is MilesPerKilometre divided by GallonsPerLitre. This formula is
' its own inverse: x becomes k / x, and k / (k / x) = x, apart from rounding to the internal
' data-file decimal places.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System.Math
Imports Framework.DataFileNS
Imports Core

Namespace FuelEconomyUnits
    Friend Class MilesPerGallonUnit
        Inherits VolumeDistanceUnitsBase

        Public Overrides Function ToInternalValue(ByVal source As IXmlTextSerializable, ByVal decIn As Double) As Double

            Dim returnValue As Double
            ' A zero input returns 0 rather than dividing by zero, which for a Double would give
            ' infinity. So 0 stays 0 in both directions.
            If decIn = 0 Then
                returnValue = 0
            Else
                returnValue = Round(1.0 / decIn * (VolumeDistanceUnitsBase.MilesPerKilometre / VolumeDistanceUnitsBase.GallonsPerLitre), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
            End If
            Return returnValue

        End Function

        Public Overloads Overrides Function ToDisplayValue(ByVal source As IXmlTextSerializable, ByVal decIn As Double) As Double

            If decIn = 0 Then Return 0
            Return Round(1.0 / decIn * (VolumeDistanceUnitsBase.MilesPerKilometre / VolumeDistanceUnitsBase.GallonsPerLitre), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)

        End Function

        Protected Overrides Function UnitLabel() As String

            Return Localisation.Translator.Translate("Miles / gal")

        End Function

     End Class

End Namespace
