Imports Core
Imports DefaultBehaviour
Imports Framework.DataFileNS
Imports FrameworkModelUnits.Flow
Imports Units.Time
Imports Units.Distance
Imports Units.Flow
Imports PcuRateUnits
Imports PedestrianRateUnits
Imports VehicleRateUnits
Imports MassUnits
Imports SpeedUnits
Imports App.Traffic
Imports FuelEconomyUnits
Imports FlowRateUnits


Namespace Units.Flow
''' <summary>
''' Units for input flows - always same units as any other input, so just a class to override the time aspect
''' </summary>
Public MustInherit Class FlowResultsUnitsBase
    Inherits UnitsBase

    ''' <summary>
    ''' The wrapped converter supplies the quantity (PCU or vehicles) and its label, and subclasses
    ''' add only the time scaling around it. It is kept by reference as passed in. A Nothing
    ''' argument is not caught here; it fails with NullReferenceException at the first conversion or
    ''' label call.
    ''' </summary>
    Protected _trafficResults As TrafficResultsUnitsBase
    Sub New(ByVal trafficResultsUnitsIn As TrafficResultsUnitsBase)
        _trafficResults = trafficResultsUnitsIn
    End Sub

    ''' <summary>V.small - return the hourly value</summary>
    ''' <param name="flow"></param>
    ''' <returns></returns>
    Public Function ConvertFlowToInternal(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal flow As UnitFlowPCU) As Double
        ' Only the hour component of the flow is read. It still goes through the overriding
        ' ToBaseValue, so a per-minute subclass divides it by 60 and a per-time-segment subclass
        ' divides it by its segment factor.
        Return ToBaseValue(uc, dataFile, flow.hour)
    End Function
End Class

''' <summary>
''' Time factor 1. This differs from the wrapped converter only by a second rounding of its result.
''' </summary>
Friend Class FlowPerHourUnits
    Inherits FlowResultsUnitsBase

#Region " CONSTRUCTION "

    Sub New(ByVal trafficResultsUnitsIn As TrafficResultsUnitsBase)
        MyBase.New(trafficResultsUnitsIn)
    End Sub

#End Region ' CONSTRUCTION

#Region " CONVERSIONS "

    ''' <summary>Conversion to display units</summary>
    ''' <param name="dataFile">Conversions aren't (usually) dependent on the program data</param>
    ''' <param name="value">Flow value to convert</param>
    ''' <returns></returns>
    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        ' Math.Round with a digit count rounds halves to even, so at two places 0.125 gives 0.12.
        ' DecimalPlacesDataFileInternal must lie between 0 and 15, or Math.Round throws
        ' ArgumentOutOfRangeException.
        Return Math.Round(_trafficResults.ToDisplayValue(uc, dataFile, value), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    ''' <summary>How to represent the flow in the storage units</summary>
    ''' <param name="dataFile">Conversions aren't (usually) dependent on the program data</param>
    ''' <param name="value">Flow value</param>
    ''' <returns></returns>
    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(_trafficResults.ToBaseValue(uc, dataFile, value), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        ' The template is translated before the wrapped label is substituted, so every translation
        ' of "{0}/hr" must keep the {0} placeholder.
        Return String.Format(Localisation.Translator.Translate("{0}/hr"), _trafficResults.GetUnitsLabel())
    End Function


#End Region ' Overrides

End Class

''' <summary>
''' Time factor 60. Display divides by it and base multiplies by it, so the two calls undo each
''' other apart from rounding.
''' </summary>
Friend Class FlowPerMinuteUnits
    Inherits FlowResultsUnitsBase

#Region " CONSTRUCTION "

    Sub New(ByVal trafficResultsUnitsIn As TrafficResultsUnitsBase)
        MyBase.New(trafficResultsUnitsIn)
    End Sub

#End Region ' CONSTRUCTION

#Region " CONVERSIONS "

    ''' <summary>Conversion to display units</summary>
    ''' <param name="dataFile">Conversions aren't (usually) dependent on the program data</param>
    ''' <param name="value">Flow value to convert</param>
    ''' <returns></returns>
    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        ' Scaling comes before the wrapped conversion here and after it in ToBaseValue. For
        ' example, 150 becomes 2.5 before the wrapped conversion, and 2.5 comes back as 150.
        Return Math.Round(_trafficResults.ToDisplayValue(uc, dataFile, value / 60), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    ''' <summary>How to represent the flow in the storage units</summary>
    ''' <param name="dataFile">Conversions aren't (usually) dependent on the program data</param>
    ''' <param name="value">Flow value</param>
    ''' <returns></returns>
    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        ' The wrapped result is rounded before the multiplication and again after it.
        Return Math.Round(_trafficResults.ToBaseValue(uc, dataFile, value) * 60, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/min"), _trafficResults.GetUnitsLabel())
    End Function
#End Region ' Overrides
End Class

''' <summary>
''' Time factor 3600. A stored 180 is passed on as 0.05.
''' </summary>
Friend Class FlowPerSecondUnits
    Inherits FlowResultsUnitsBase

#Region " CONVERSIONS "

    Sub New(ByVal trafficResultsUnitsIn As TrafficResultsUnitsBase)
        MyBase.New(trafficResultsUnitsIn)
    End Sub

    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(_trafficResults.ToDisplayValue(uc, dataFile, value / 3600), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(_trafficResults.ToBaseValue(uc, dataFile, value) * 3600, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/s"), _trafficResults.GetUnitsLabel())
    End Function
#End Region ' Overrides

End Class

''' <summary>
''' The factor is 60 divided by the segment length in minutes, read from the data file. Unlike the
''' other flow units, this class needs a non-null dataFile with a TimeSegmentManager.
''' </summary>
Friend Class FlowPerTimeSegmentUnits
    Inherits FlowResultsUnitsBase

#Region " CONVERSIONS "

    Sub New(ByVal trafficResultsUnitsIn As TrafficResultsUnitsBase)
        MyBase.New(trafficResultsUnitsIn)
    End Sub

    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        ' The length is read on every call, so changing the segment length rescales displayed
        ' values without touching stored ones. With 15-minute segments the factor is 4, and a
        ' stored 400 is passed on as 100.
        Dim minutesPerTsU As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        ' A zero segment length makes the factor +Infinity, so any finite value is shown as 0.
        Return Math.Round(_trafficResults.ToDisplayValue(uc, dataFile, value / (60 / minutesPerTsU)), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Dim minutesPerTsU As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        ' A zero segment length makes the factor +Infinity, so the stored value is Infinity, or NaN
        ' for 0.
        Return Math.Round(_trafficResults.ToBaseValue(uc, dataFile, value) * (60 / minutesPerTsU), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/TS"), _trafficResults.GetUnitsLabel())
    End Function
#End Region ' Overrides
End Class
End Namespace

Namespace PcuRateUnits
''' <summary>Units for input flows - always same units as any other input, so just a class to override the time aspect</summary>
Public MustInherit Class PcuRateUnitsBase
    Inherits UnitsBase

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' This is an overload without the converter argument. The three-argument ToBaseValue
    ''' forwards here and drops uc.
    ''' </summary>
    Public MustOverride Overloads Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double

    Public MustOverride Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double

    ''' <summary>Same units, so no conversion</summary>
    ''' <param name="dataFile"></param>
    ''' <param name="value">In same as out for any of this type of conversion</param>
    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        ' This delegates to the subclass's two-argument ToDisplayValue, so its time scaling applies.
        ' uc is not passed on.
        Return ToDisplayValue(dataFile, value)
    End Function

    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToInternalValue(dataFile, value)
    End Function
End Class

''' <summary>
''' Factor 1, so only rounding changes the value.
''' </summary>
Friend Class PcuPerHourUnits
    Inherits PcuRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        ' String.Format with no arguments still parses braces. A translation containing an
        ' unpaired '{' or '}' throws FormatException.
        Return String.Format(Localisation.Translator.Translate("PCU/hr"))
    End Function

#End Region ' Overrides
End Class

''' <summary>
''' Factor 60: a shown 2 converts to a stored 120, and 120 displays as 2.
''' </summary>
Friend Class PcuPerMinuteUnits
    Inherits PcuRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value * 60, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value / 60, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("PCU/min"))
    End Function

#End Region ' Overrides
End Class

''' <summary>
''' Factor 3600: a shown 0.01 converts to a stored 36.
''' </summary>
Friend Class PcuPerSecondUnits
    Inherits PcuRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value * 3600, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value / 3600, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("PCU/s"))
    End Function

#End Region ' Overrides
End Class

''' <summary>
''' Same segment factor as FlowPerTimeSegmentUnits, with the same behaviour at zero length. With
''' 15-minute segments a shown 100 converts to a stored 400.
''' </summary>
Friend Class PcuPerTimeSegmentUnits
    Inherits PcuRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Dim minutesPerTsU As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        Return Math.Round(value * (60 / minutesPerTsU), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Dim minutesPerTsU As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        Return Math.Round(value / (60 / minutesPerTsU), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("PCU/TS"))
    End Function

#End Region ' Overrides
End Class

End Namespace

Namespace PedestrianRateUnits
''' <summary>Units for input flows - always same units as any other input, so just a class to override the time aspect</summary>
Public MustInherit Class PedestrianRateUnitsBase
    Inherits UnitsBase


    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Same contract as PcuRateUnitsBase: subclasses implement these two overloads, and the uc
    ''' argument is dropped.
    ''' </summary>
    Public MustOverride Overloads Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double

    Public MustOverride Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double

    ''' <summary>Same units, so no conversion</summary>
    ''' <param name="dataFile"></param>
    ''' <param name="value">In same as out for any of this type of conversion</param>
    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToDisplayValue(dataFile, value)
    End Function

    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToInternalValue(dataFile, value)
    End Function
End Class

Friend Class PedestriansPerHourUnits
    Inherits PedestrianRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("Ped/hr"))
    End Function

#End Region ' Overrides
End Class

Friend Class PedestriansPerMinuteUnits
    Inherits PedestrianRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value * 60, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value / 60, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("Ped/min"))
    End Function

#End Region ' Overrides
End Class

Friend Class PedestriansPerSecondUnits
    Inherits PedestrianRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value * 3600, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value / 3600, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("Ped/s"))
    End Function

#End Region ' Overrides
End Class

Friend Class PedestriansPerTimeSegmentUnits
    Inherits PedestrianRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Dim minutesPerTsU As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        Return Math.Round(value * (60 / minutesPerTsU), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Dim minutesPerTsU As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        Return Math.Round(value / (60 / minutesPerTsU), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("Ped/TS"))
    End Function

#End Region ' Overrides
End Class

End Namespace

Namespace VehicleRateUnits
''' <summary>Units for input flows - always same units as any other input, so just a class to override the time aspect</summary>
Public MustInherit Class VehicleRateUnitsBase
    Inherits UnitsBase

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Same contract as PcuRateUnitsBase: subclasses implement these two overloads, and the uc
    ''' argument is dropped.
    ''' </summary>
    Public MustOverride Overloads Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double

    Public MustOverride Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double

    ''' <summary>Same units, so no conversion</summary>
    ''' <param name="dataFile"></param>
    ''' <param name="value">In same as out for any of this type of conversion</param>
    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToDisplayValue(dataFile, value)
    End Function

    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToInternalValue(dataFile, value)
    End Function
End Class

Friend Class VehiclesPerHourUnits
    Inherits VehicleRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("Veh/hr"))
    End Function

#End Region ' Overrides
End Class

Friend Class VehiclesPerMinuteUnits
    Inherits VehicleRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value * 60, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value / 60, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("Veh/min"))
    End Function

#End Region ' Overrides
End Class

Friend Class VehiclesPerSecondUnits
    Inherits VehicleRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value * 3600, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return Math.Round(value / 3600, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("Veh/s"))
    End Function

#End Region ' Overrides
End Class

Friend Class VehiclesPerTimeSegmentUnits
    Inherits VehicleRateUnitsBase

#Region " CONVERSIONS "

    Public Overrides Function ToDisplayValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Dim minutesPerTsU As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        Return Math.Round(value * (60 / minutesPerTsU), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal dataFile As DataFile, ByVal value As Double) As Double
        Dim minutesPerTsU As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        Return Math.Round(value / (60 / minutesPerTsU), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

#End Region ' CONVERSIONS

#Region " Overrides "

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("Veh/TS"))
    End Function

#End Region ' Overrides
End Class
End Namespace

Namespace MassUnits
''' <summary>Units for input flows - always same units as any other input, so just a class to override the time aspect</summary>
Public MustInherit Class MassUnitsBase
    Inherits UnitsBase
    ''' <summary>
    ''' These are Shared so that subclasses use them without an instance. For example, 1000 ×
    ''' LongTonPerKg gives 0.984206528.
    ''' </summary>
    Public Shared ReadOnly Property LongTonPerKg As Double
        Get
            Return 0.000984206528
        End Get
    End Property

    ''' <summary>
    ''' For example, 1000 × ShortTonPerKg gives 1.10231131.
    ''' </summary>
    Public Shared ReadOnly Property ShortTonPerKg As Double
        Get
            Return 0.00110231131
        End Get
    End Property

    ''' <summary>
    ''' For example, 10 × PoundsPerKg gives 22.0462262.
    ''' </summary>
    Public Shared ReadOnly Property PoundsPerKg As Double
        Get
            Return 2.20462262
        End Get
    End Property


    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Mass conversions take only the value. The data file and the converter never affect them.
    ''' </summary>
    Public MustOverride Overloads Function ToDisplayValue(ByVal value As Double) As Double

    Public MustOverride Function ToInternalValue(ByVal value As Double) As Double

    ''' <summary>Same units, so no conversion</summary>
    ''' <param name="dataFile"></param>
    ''' <param name="value">In same as out for any of this type of conversion</param>
    Public Overloads Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToDisplayValue(value)
    End Function

    Public Overloads Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToInternalValue(value)
    End Function
End Class

''' <summary>
''' This is the catalogue default. It applies no factor, only rounding.
''' </summary>
Friend Class KilogramUnits
    Inherits MassUnitsBase

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("kg")
    End Function
End Class

''' <summary>
''' ToDisplayValue divides by LongTonPerKg and ToInternalValue multiplies by it, so each reverses
''' the other. For example, 1 long ton converts to about 1016.05 kg and back to 1.
''' </summary>
Friend Class LongTonUnits
    Inherits MassUnitsBase

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value * MassUnitsBase.LongTonPerKg, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value / MassUnitsBase.LongTonPerKg, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("ton (long)")
    End Function
End Class

''' <summary>
''' For example, 2 tonnes convert to 2000 kg and back to 2.
''' </summary>
Friend Class MetricTonUnits
    Inherits MassUnitsBase

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value / 1000, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value * 1000, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("ton (metric)")
    End Function
End Class

''' <summary>
''' For example, 10 lb convert to about 4.536 kg and back to 10.
''' </summary>
Friend Class PoundUnits
    Inherits MassUnitsBase

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value * MassUnitsBase.PoundsPerKg, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value / MassUnitsBase.PoundsPerKg, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("lb")
    End Function
End Class

''' <summary>
''' For example, 1 short ton converts to about 907.18 kg and back to 1.
''' </summary>
Friend Class ShortTonUnits
    Inherits MassUnitsBase

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value * MassUnitsBase.ShortTonPerKg, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value / MassUnitsBase.ShortTonPerKg, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("ton (short)")
    End Function
End Class

End Namespace

Namespace SpeedUnits
''' <summary>Units for input flows - always same units as any other input, so just a class to override the time aspect</summary>
Public MustInherit Class SpeedUnitsBase
    Inherits UnitsBase

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>How to represent the flow in the storage units</summary>
    ''' <param name="value">Flow value</param>
    ''' <returns></returns>
    Public MustOverride Function ToInternalValue(ByVal value As Double) As Double

    ''' <summary>Conversion to display units</summary>
    ''' <param name="value">Flow value to convert</param>
    ''' <returns></returns>
    Public MustOverride Overloads Function ToDisplayValue(ByVal value As Double) As Double

    ''' <summary>Same units, so no conversion</summary>
    ''' <param name="value">In same as out for any of this type of conversion</param>
    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        ' Speed conversions drop both the data file and the converter.
        Return ToDisplayValue(value)
    End Function


    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToInternalValue(value)
    End Function

End Class

''' <summary>
''' ToDisplayValue divides by the factor and ToInternalValue multiplies by it. For example, 10
''' knots convert to about 18.52 kph and back to 10.
''' </summary>
Friend Class KnotsUnits
    Inherits SpeedUnitsBase

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value / 0.539956803, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value * 0.539956803, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("knots")
    End Function
End Class

''' <summary>
''' This is the catalogue default. It applies no factor, only rounding.
''' </summary>
Friend Class KilometresPerHourUnits
    Inherits SpeedUnitsBase

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("kph")
    End Function
End Class

''' <summary>
''' For example, 0.5 mach converts to 612.55 kph. ToInternalValue divides by the same factor.
''' </summary>
Friend Class MachUnits
    Inherits SpeedUnitsBase

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value * 1225.1, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value / 1225.1, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("mach")
    End Function
End Class

''' <summary>
''' For example, 10 mph convert to about 16.093 kph and back to 10.
''' </summary>
Friend Class MilesPerHourUnits
    Inherits SpeedUnitsBase

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value / 0.621371192, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value * 0.621371192, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("mph")
    End Function
End Class

''' <summary>
''' Dividing by 0.2777… is the same as multiplying by 3.6, so 10 m/s convert to 36 kph.
''' </summary>
Friend Class MetresPerSecondUnits
    Inherits SpeedUnitsBase

    Public Overrides Function ToDisplayValue(ByVal value As Double) As Double
        Return Math.Round(value / 0.2777777777777778, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function ToInternalValue(ByVal value As Double) As Double
        Return Math.Round(value * 0.2777777777777778, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("m/s")
    End Function
End Class

End Namespace

Namespace App.Traffic
''' <summary>Definition of the traffic input in link data file and movements</summary>
Public MustInherit Class TrafficInputUnitsBase
    Inherits UnitsBase

    ''' <summary>
    ''' This family supplies only a label and a FlowType. Its numeric conversions always throw.
    ''' </summary>
    Public MustOverride ReadOnly Property FlowType() As TransytResults.TrafficUnitsSetting.TrafficUnit

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        ' Any caller that uses these units as a general UnitsBase converter gets an exception. The
        ' scaling between PCU and vehicles is done by VehicleTrafficResultsUnits.
        Throw New Exception("DO NOT ATTEMPT TO CONVERT BETWEEN PCU AND VEH WITH THIS FUNCTION!")
    End Function

    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Throw New Exception("DO NOT ATTEMPT TO CONVERT BETWEEN PCU AND VEH WITH THIS FUNCTION!")
    End Function
End Class

''' <summary>Traffic input units is PCU</summary>
Friend Class PcuTrafficInputUnits
    Inherits TrafficInputUnitsBase

#Region " OVERRIDES "

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("PCU")
    End Function

    Public Overrides ReadOnly Property FlowType() As TransytResults.TrafficUnitsSetting.TrafficUnit
        Get
            Return TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
        End Get
    End Property

#End Region ' OVERRIDES
End Class

''' <summary>Traffic input units is Vehicles</summary>
Friend Class VehicleTrafficInputUnits
    Inherits TrafficInputUnitsBase

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("Veh")
    End Function

    Public Overrides ReadOnly Property FlowType() As TransytResults.TrafficUnitsSetting.TrafficUnit
        Get
            Return TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
        End Get
    End Property
End Class

''' <summary>Traffic input units is PCU</summary>
Public Class TrafficPcuUnits
    Inherits UnitsBase

    ''' <summary>
    ''' Returns the value unchanged with no rounding, unlike PcuTrafficResultsUnits, which rounds to
    ''' DecimalPlacesDataFileInternal.
    ''' </summary>
    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return value
    End Function

    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return value
    End Function

    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("PCU")
    End Function

End Class

    ''' <summary>Definition of the units expected from traffic model (for snapshots)</summary>
Public MustInherit Class TrafficResultsUnitsBase
    Inherits UnitsBase

    ''' <summary>How to represent the flow in the storage units</summary>
    ''' <param name="uc">Unit Converter</param>
    ''' <param name="value">Flow value</param>
    ''' <returns></returns>
    Public MustOverride Function ToInternalValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double

    ''' <summary>Conversion to display units</summary>
    ''' <param name="uc">Unit Converter</param>
    ''' <param name="value">Flow value to convert</param>
    ''' <returns></returns>
    Public MustOverride Overloads Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double

    ''' <summary>
    ''' Tells callers whether the result values are PCU or vehicles.
    ''' </summary>
    Public MustOverride ReadOnly Property FlowType() As TransytResults.TrafficUnitsSetting.TrafficUnit

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Convert to display units</summary>
    ''' <param name="dataFile">Conversions aren't (usually) dependent on the program data</param>
    ''' <param name="value">Flow value to convert</param>
    ''' <returns></returns>
    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        ' The data file is dropped, so the result depends only on uc and the value.
        Return ToInternalValue(uc, value)
    End Function

    ''' <summary>How to represent a flow in the storage units (PCU/hr)</summary>
    ''' <param name="dataFile">Conversions aren't (usually) dependent on the program data</param>
    ''' <param name="value">Flow value</param>
    ''' <returns></returns>
    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToDisplayValue(uc, value)
    End Function
End Class

''' <summary>The units to store flows inside the program</summary>
Friend Class PcuTrafficResultsUnits
    Inherits TrafficResultsUnitsBase

    ''' <summary>How to represent the flow in the storage units (PCU/hr)</summary>
    ''' <param name="uc">UnitConverter</param>
    ''' <param name="value">Flow value</param>
    ''' <returns></returns>
    Public Overrides Function ToInternalValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        ' Multiplying by 1 leaves the value as it is, so rounding is the only effect.
        Return Math.Round(value * 1, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    ''' <summary>Conversion to display units (PCU/hr)</summary>
    ''' <param name="value">Flow value to convert</param>
    ''' <returns></returns>
    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        Return Math.Round(value / 1, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("PCU")
    End Function

    Public Overrides ReadOnly Property FlowType() As TransytResults.TrafficUnitsSetting.TrafficUnit
        Get
            Return TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
        End Get
    End Property
End Class

''' <summary>The units to display flows</summary>
Friend Class VehicleTrafficResultsUnits
    Inherits TrafficResultsUnitsBase

    ''' <summary>How to represent the flow in the storage units (PCU/hr)</summary>
    ''' <param name="uc">Unit Converter</param>
    ''' <param name="value">Flow value</param>
    ''' <returns></returns>
    Public Overrides Function ToInternalValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        Dim converted As Double
        ' The quotient is NaN only when the value and the factor are both zero, or either is NaN;
        ' those cases are stored as 0. A zero factor with a non-zero value gives ±Infinity, which
        ' this check does not catch. The factor is fetched twice, so both calls must return the
        ' same number.
        If Double.IsNaN(value / GetPcuFactor(uc)) Then
            converted = 0
        Else
            converted = Math.Round(value / GetPcuFactor(uc), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
        End If
        Return converted
    End Function

    ''' <summary>Conversion to display units (Veh/hr)</summary>
    ''' <param name="value">Flow value to convert</param>
    ''' <returns></returns>
    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double
        ' There is no NaN guard here, so a NaN value stays NaN. For example, 60 vehicles with
        ' factor 2 convert to 120 PCU, and ToInternalValue turns 120 back into 60.
        Return Math.Round(value * GetPcuFactor(uc), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Private Function GetPcuFactor(ByVal uc As IXmlTextSerializable) As Double
        ' PcuFactor is called on every conversion and nothing is cached. Its result is the divisor
        ' when storing and the multiplier when displaying.
        Return App.Common.AppHost.ElvitroApplication.PcuFactor(uc)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("Veh")
    End Function

    Public Overrides ReadOnly Property FlowType() As TransytResults.TrafficUnitsSetting.TrafficUnit
        Get
            Return TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
        End Get
    End Property
End Class
End Namespace

Namespace FuelEconomyUnits
''' <summary>A base class for a volume with respect to distance units.</summary>
Public MustInherit Class VolumeDistanceUnitsBase
    Inherits UnitsBase

#Region " CONSTRUCTION "

    Protected Sub New()

    End Sub

#End Region ' CONSTRUCTION

#Region " CONVERSIONS "

    ''' <summary>
    ''' For example, 100 × MilesPerKilometre gives 62.1371192.
    ''' </summary>
    Public Shared ReadOnly Property MilesPerKilometre As Double
        Get
            Return 0.621371192
        End Get
    End Property

    Public MustOverride Function ToInternalValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double

    Public MustOverride Overloads Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal value As Double) As Double

    ''' <summary>Convert from display units to internal storage units</summary>
    ''' <param name="dataFile">Conversions aren't (usually) dependent on the program data</param>
    ''' <returns></returns>
    Public Overrides Function ToBaseValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        ' The data file is dropped; only uc and the value reach the subclass.
        Return ToDisplayValue(uc, value)
    End Function

    ''' <summary>Convert to display units</summary>
    ''' <param name="dataFile">Conversions aren't (usually) dependent on the program data</param>
    ''' <param name="value">Flow value to convert</param>
    ''' <returns></returns>
    Public Overrides Function ToDisplayValue(ByVal uc As IXmlTextSerializable, ByVal dataFile As DataFile, ByVal value As Double) As Double
        Return ToInternalValue(uc, value)
    End Function

#End Region ' CONVERSIONS

    ''' <summary>A conversion multiplier constant</summary>
    Public Shared ReadOnly Property GallonsPerLitre As Double
        Get
            ' For example, 10 × GallonsPerLitre gives 2.19969157.
            Return 0.219969157
        End Get
    End Property

End Class

End Namespace

Namespace DefaultBehaviour
''' <summary>Definition of the traffic input in link data file and movements</summary>
Public Class UnitsCatalogue

#Region " CONSTRUCTION "

    ''' <summary>
    ''' Holds one default converter per quantity. Field initialisers run in declaration order, so
    ''' _trafficInputUnits must stay above _flowInputUnits, _trafficResultsUnits above
    ''' _flowResultsUnits and _delayTotalUnits, and _delayTotalUnits above _delayRateUnits.
    ''' Reordering them would pass Nothing to those constructors. The wrappers capture the instance
    ''' at construction, so replacing _trafficResultsUnits later does not change FlowResults or
    ''' DelayTotalResults.
    ''' </summary>
    Private _blankUnits As PassThroughAdjuster = New PassThroughAdjuster()

    ''' <summary>Definition of the distance units expected</summary>
    Protected _distanceUnits As Units.Distance.DistanceUnitBase = New Units.Distance.MetreUnit()

    ''' <summary>Speed units expected</summary>
    Protected _speedUnits As SpeedUnits.SpeedUnitsBase = New SpeedUnits.KilometresPerHourUnits()

    ''' <summary>Definition of the flow units expected from GUI or drag and drop</summary>
    Protected _trafficInputUnits As App.Traffic.TrafficInputUnitsBase = New App.Traffic.PcuTrafficInputUnits()

    ''' <summary>The Traffic results units. Must match the engine.</summary>
    Protected _trafficResultsUnits As App.Traffic.TrafficResultsUnitsBase = New App.Traffic.PcuTrafficResultsUnits()

    ''' <summary>Definition of the PCU units expected</summary>
    Protected _trafficPcuUnits As App.Traffic.TrafficPcuUnits = New App.Traffic.TrafficPcuUnits()

    ''' <summary>The Flow input units</summary>
    Protected _flowInputUnits As Units.Flow.FlowUnitBase = New Units.Flow.PerMinuteFlowUnit(_trafficInputUnits)

    ''' <summary>Flow results units</summary>
    Protected _flowResultsUnits As Units.Flow.FlowResultsUnitsBase = New Units.Flow.FlowPerMinuteUnits(_trafficResultsUnits)

    ''' <summary>Flow results PCU units</summary>
    Protected _flowPcuUnits As PcuRateUnits.PcuRateUnitsBase = New PcuRateUnits.PcuPerMinuteUnits()

    ''' <summary>Flow results Vehicle units</summary>
    Protected _flowVehicleUnits As VehicleRateUnits.VehicleRateUnitsBase = New VehicleRateUnits.VehiclesPerMinuteUnits()

    ''' <summary>Flow results Pedestrian units</summary>
    Protected _flowPedestrianUnits As PedestrianRateUnits.PedestrianRateUnitsBase = New PedestrianRateUnits.PedestriansPerMinuteUnits()


    ''' <summary>Generic total delay units</summary>
    Protected _delayAverageUnits As Units.Time.TimeUnitBase = New Units.Time.SecondUnit()

    ''' <summary>Total Delay results units</summary>
    Protected _delayTotalUnits As Units.Time.TotalDelayUnitsBase = New Units.Time.SecondTotalDelayUnit(_trafficResultsUnits)

    ''' <summary>Delay Rate of results units</summary>
    Protected _delayRateUnits As Units.Time.DelayUnitsBase = New Units.Time.DelayPerSecondSecondBased(_delayTotalUnits)

    'Volume over distance traveled
    Protected _volumeDistanceUnits As FuelEconomyUnits.VolumeDistanceUnitsBase = New FuelEconomyUnits.LitresPerKmUnits()

    Protected _volumeTimeUnits As FlowRateUnits.ReversibleUnitConverter = New FlowRateUnits.LitresPerHourUnit()
    ''' <summary>
    ''' Kilograms are the default. The other mass units scale relative to the value they are given.
    ''' </summary>
    Protected _massUnits As MassUnits.MassUnitsBase = New MassUnits.KilogramUnits()

    ''' <summary>Is time relative to model start time, or of the day? Disabled (the default) shows
    ''' minutes from the model start; Enabled shows the time of day.</summary>
    Protected _relativeTimeMode As ToggleState = ToggleState.Disabled

#End Region ' CONSTRUCTION

#Region " PROPERTIES "

    ''' <summary>
    ''' Each property returns the same shared instance on every call, so callers never get a copy.
    ''' </summary>
    Public ReadOnly Property BlankUnits() As PassThroughAdjuster
        Get
            Return _blankUnits
        End Get
    End Property

    Public ReadOnly Property Distance() As Units.Distance.DistanceUnitBase
        Get
            Return _distanceUnits
        End Get
    End Property

    Public ReadOnly Property Speed() As SpeedUnits.SpeedUnitsBase
        Get
            Return _speedUnits
        End Get
    End Property

    Public ReadOnly Property TrafficInput() As App.Traffic.TrafficInputUnitsBase
        Get
            Return _trafficInputUnits
        End Get
    End Property

    ''' <summary>
    ''' FlowResults and DelayTotalResults wrap this same instance.
    ''' </summary>
    Public ReadOnly Property TrafficResults() As App.Traffic.TrafficResultsUnitsBase
        Get
            Return _trafficResultsUnits
        End Get
    End Property

    Public ReadOnly Property TrafficPcu() As App.Traffic.TrafficPcuUnits
        Get
            Return _trafficPcuUnits
        End Get
    End Property

    Public ReadOnly Property FlowInput() As Units.Flow.FlowUnitBase
        Get
            Return _flowInputUnits
        End Get
    End Property

    Public ReadOnly Property FlowResults() As Units.Flow.FlowResultsUnitsBase
        Get
            Return _flowResultsUnits
        End Get
    End Property

    Public ReadOnly Property FlowPcu() As PcuRateUnits.PcuRateUnitsBase
        Get
            Return _flowPcuUnits
        End Get
    End Property

    Public ReadOnly Property FlowVeh() As VehicleRateUnits.VehicleRateUnitsBase
        Get
            Return _flowVehicleUnits
        End Get
    End Property


    Public ReadOnly Property FlowPed() As PedestrianRateUnits.PedestrianRateUnitsBase
        Get
            Return _flowPedestrianUnits
        End Get
    End Property


    Public ReadOnly Property DelayAverage() As Units.Time.TimeUnitBase
        Get
            Return _delayAverageUnits
        End Get
    End Property

    Public ReadOnly Property DelayTotalResults() As Units.Time.TotalDelayUnitsBase
        Get
            Return _delayTotalUnits
        End Get
    End Property

    Public ReadOnly Property DelayRateOfResults() As Units.Time.DelayUnitsBase
        Get
            Return _delayRateUnits
        End Get
    End Property

    Public ReadOnly Property VolumeDistance() As FuelEconomyUnits.VolumeDistanceUnitsBase
        Get
            Return _volumeDistanceUnits
        End Get
    End Property

    Public ReadOnly Property VolumeTime() As FlowRateUnits.ReversibleUnitConverter
        Get
            Return _volumeTimeUnits
        End Get
    End Property

    Public ReadOnly Property Mass() As MassUnits.MassUnitsBase
        Get
            Return _massUnits
        End Get
    End Property

    Public ReadOnly Property RelativeTimeMode() As ToggleState
        Get
            Return _relativeTimeMode
        End Get
    End Property

#End Region ' PROPERTIES

#Region " METHODS "

    ''' <summary>
    ''' Does nothing here; defaults come only from the field initialisers. An override that restores
    ''' defaults must reassign the dependent fields in the order noted above.
    ''' </summary>
    Public Overridable Sub Reset()


    End Sub

#End Region ' METHODS

End Class

End Namespace
