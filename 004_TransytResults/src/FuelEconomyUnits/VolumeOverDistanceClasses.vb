' Four volume-per-distance unit classes supply the scalings and translated labels that
' VolumeDistanceUnitsBase dispatches to. That base class's three-argument ToDisplayValue calls
' ToInternalValue here, and its ToBaseValue calls the two-argument ToDisplayValue, so each class
' only defines a pair of one-value conversions. Every result that is not a fixed 0 is rounded to
' DecimalPlacesDataFileInternal places.
Imports Core
Imports Framework.DataFileNS

Namespace FuelEconomyUnits
''' <summary>A volume with respect to distance</summary>
Friend Class GallonsPerMileUnits
    Inherits VolumeDistanceUnitsBase
#Region " CONVERSIONS "

    Public Overrides Function ToInternalValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        ' This is reached through the base class's three-argument ToDisplayValue. For example, 10
        ' becomes 2.19969157 before rounding.
        Return Math.Round(value * VolumeDistanceUnitsBase.GallonsPerLitre, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    ''' <summary>
    ''' This is reached through the base class's ToBaseValue, so that path yields 0 for this unit
    ''' whatever the input.
    ''' </summary>
    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        ' Can't really convert Gallons to anything else other than litres
        Return 0
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    ''' <summary>The units</summary>
    ''' <returns></returns>
    Protected Overrides Function UnitLabel() As String
        ' The English text is passed to Translator.Translate, so editing it changes what gets
        ' looked up.
        Return Localisation.Translator.Translate("Gallons per mile")
    End Function

#End Region ' Overrides
End Class

''' <summary>A volume with respect to distance</summary>
Friend Class LitresPer100KmUnits
    Inherits VolumeDistanceUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToInternalValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        ' This is the display path's scaling: 0.08 becomes 8.
        Return Math.Round(value * 100, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        ' This reverses the multiplication in ToInternalValue, so 8 becomes 0.08 again, apart from
        ' rounding.
        Return Math.Round(value / 100, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    ''' <summary>The units</summary>
    ''' <returns></returns>
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("Litres per 100 km")
    End Function

#End Region ' Overrides

End Class

''' <summary>A volume with respect to distance</summary>
Friend Class LitresPerKmUnits
    Inherits VolumeDistanceUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToInternalValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        ' The factor is 1, so only rounding changes the value: with 2 decimal places, 1.236
        ' becomes 1.24.
        Return Math.Round(value * 1, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        ' Division by 1 likewise leaves the value unchanged except for rounding.
        Return Math.Round(value / 1, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    ''' <summary>The units</summary>
    ''' <returns></returns>
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("Litres per km")
    End Function

#End Region ' Overrides

End Class

''' <summary>A volume with respect to distance</summary>
Friend Class LitresPerMileUnits
    Inherits VolumeDistanceUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToInternalValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        ' Both directions return 0 for any input, so no value passes through this class on either
        ' path.
        Return 0 ' Done by fuel tool
    End Function

    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        Return 0 ' Done by fuel tool
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    ''' <summary>The units</summary>
    ''' <returns></returns>
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("Litres per mile")
    End Function

#End Region ' Overrides

End Class
End Namespace
