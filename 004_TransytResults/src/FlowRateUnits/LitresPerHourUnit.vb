' Supplies the litres-per-hour flow rate unit to the reversible converter: both conversions leave
' the magnitude unchanged apart from rounding, and the label is translated for display.
Option Strict On
Option Explicit On
Option Compare Binary

Imports Framework.DataFileNS
Imports Core

Namespace FlowRateUnits

    Friend Class LitresPerHourUnit
        Inherits ReversibleUnitConverter

        ''' <summary>
        ''' The factor is 1, so both directions only round the value to the data file's internal
        ''' decimal places.
        ''' </summary>
        Public Overrides Function ConvertForward(ByVal source As IXmlTextSerializable, ByVal decIn As Double) As Double

            Return System.Math.Round(decIn / 1.0, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)

        End Function

        ''' <summary>
        ''' Rounds to the same decimal-place setting as ConvertForward, so converting a value
        ''' forward and then back gives the same rounded number.
        ''' </summary>
        Public Overrides Function ConvertBackward(ByVal source As IXmlTextSerializable, ByVal decIn As Double) As Double

            Return System.Math.Round(decIn * 1.0, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)

        End Function

        ''' <summary>
        ''' The label text is passed through the translator before it is returned.
        ''' </summary>
        Protected Overrides Function UnitLabel() As String

            Return Localisation.Translator.Translate("Litres per hour")

        End Function

    End Class

End Namespace
