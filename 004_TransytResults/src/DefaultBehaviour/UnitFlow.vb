' Converts numbers between the unit a value is shown in and the form it is stored in, for times,
' total delays, delay rates and distances, all behind the UnitsBase contract of ToBaseValue,
' ToDisplayValue and a unit label. Each abstract family sends those two calls to its own pair of
' conversion methods. Each concrete class fills that pair with one fixed conversion, and most
' results are rounded to ElvitroApplication.DecimalPlacesDataFileInternal places. Delay units
' chain together: a delay-rate unit holds a total-delay unit, which holds a traffic-results unit.
' Both the conversions and the labels are built by walking down that chain, so every link must be
' supplied at construction.
Namespace DefaultBehaviour
''' <summary>
''' Common contract for every unit class here: ToBaseValue maps a number in this unit to the stored
''' form and ToDisplayValue maps it back. No class in this file reads dataFile, and only the delay
''' families pass item on.
''' </summary>
Public MustInherit Class UnitsBase

    Public MustOverride Function ToDisplayValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
    Public MustOverride Function ToBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
    ''' <summary>
    ''' Label for this unit alone, with no fallback; GetUnitsText treats Nothing and an empty string
    ''' alike as no label.
    ''' </summary>
    Protected MustOverride Function UnitLabel() As String
    Protected Sub New()
        ' DO NOTHING
    End Sub
    ''' <summary>
    ''' Picks the text shown beside a value: this class's own label first, then the Units text of
    ''' the schema element, then an empty string. When the label wins, UnitLabel runs twice, so the
    ''' translation is looked up twice.
    ''' </summary>
    Public Function GetUnitsText(unitProvider As SchemaModel.SchemaElement) As String
        ' VB compares a String with Nothing as if Nothing were an empty string, so an empty label
        ' also falls through to the schema element.
        If UnitLabel() <> Nothing Then
            Return UnitLabel()
        ElseIf unitProvider.Units <> Nothing Then
            Return unitProvider.Units
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Raw label without the schema fallback; the delay-rate labels below embed their total-delay
    ''' unit's label through this call.
    ''' </summary>
    Public Function GetUnitsLabel() As String
        Return UnitLabel()
    End Function
End Class

End Namespace

Namespace Units.Time
''' <summary>
''' Time units split each conversion into two components: ToBaseValue always uses SecondaryComponent
''' and ToDisplayValue always uses PrimaryComponent. In every subclass, SecondaryComponent builds a
''' DelayMetrics.AverageDelayPerVeh in the subclass's own kind and reads seconds, while
''' PrimaryComponent builds it in seconds and reads the subclass's own unit, so the stored form is
''' seconds.
''' </summary>
Public MustInherit Class TimeUnitBase
    Inherits DefaultBehaviour.UnitsBase
    ''' <summary>
    ''' BaseValueFromHours feeds Duration.hour through ToBaseValue, and HoursFromBaseValue wraps
    ''' ToDisplayValue's result in a Duration tagged Kind.Hours; all three subclasses implement both
    ''' the same way.
    ''' </summary>
    Public MustOverride Function BaseValueFromHours(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, timeSegment As Cpdm.Units.Duration) As Double
    Public MustOverride Function HoursFromBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, perHour As Double) As Cpdm.Units.Duration

    ''' <summary>
    ''' Both components take one Double and round to DecimalPlacesDataFileInternal places; neither
    ''' reads item or dataFile, so the overrides drop them.
    ''' </summary>
    Public MustOverride Function PrimaryComponent(perHour As Double) As Double
    Public MustOverride Function SecondaryComponent(perHour As Double) As Double

    Protected Sub New()
    End Sub

    Public Overrides Function ToBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.SecondaryComponent(value)
    End Function

    Public Overrides Function ToDisplayValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.PrimaryComponent(value)
    End Function

End Class

Class HourUnit
    Inherits TimeUnitBase

    Public Sub New()
        ' DO NOTHING
    End Sub

    Public Overrides Function SecondaryComponent(perHour As Double) As Double
        ' Reads the value as hours and returns it in seconds, which is the stored figure.
        Return Math.Round(New DelayMetrics.AverageDelayPerVeh(perHour, Cpdm.Units.Kind.Hours).second, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function PrimaryComponent(perHour As Double) As Double
        ' Reads the value as seconds and returns it in hours, the same two kinds as
        ' SecondaryComponent in the opposite order.
        Return Math.Round(New DelayMetrics.AverageDelayPerVeh(perHour, Cpdm.Units.Kind.Seconds).hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        ' String.Format gets no arguments here, so the translated text is itself the format
        ' pattern and must hold no {n} placeholder.
        Return String.Format(Localisation.Translator.Translate("hr"))
    End Function

    ''' <summary>
    ''' The Duration is read in hours, and that hour figure goes through ToBaseValue's
    ''' hours-to-seconds path.
    ''' </summary>
    Public Overrides Function BaseValueFromHours(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, timeSegment As Cpdm.Units.Duration) As Double
        Return Me.ToBaseValue(item, dataFile, timeSegment.hour)
    End Function

    ''' <summary>
    ''' Stored seconds become hours through ToDisplayValue and are wrapped as an hours Duration.
    ''' </summary>
    Public Overrides Function HoursFromBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, perHour As Double) As Cpdm.Units.Duration
        Return New Cpdm.Units.Duration(Me.ToDisplayValue(item, dataFile, perHour), Cpdm.Units.Kind.Hours)
    End Function
End Class
Class MinuteUnit
    Inherits TimeUnitBase


    Public Sub New()
        ' DO NOTHING
    End Sub

#Region "Get Values (BY UNIT, BY INTERNAL)"

    Public Overrides Function SecondaryComponent(perHour As Double) As Double
        ' Reads the value as minutes and returns it in seconds.
        Return Math.Round(New DelayMetrics.AverageDelayPerVeh(perHour, Cpdm.Units.Kind.Minutes).second, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function PrimaryComponent(perHour As Double) As Double
        ' Reads the value as seconds and returns it in minutes.
        Return Math.Round(New DelayMetrics.AverageDelayPerVeh(perHour, Cpdm.Units.Kind.Seconds).minute, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("min"))
    End Function
#End Region

    Public Overrides Function BaseValueFromHours(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, timeSegment As Cpdm.Units.Duration) As Double
        ' As in HourUnit, the Duration is read in hours, and that figure goes through the
        ' minutes-to-seconds path of ToBaseValue.
        Return Me.ToBaseValue(item, dataFile, timeSegment.hour)
    End Function

    Public Overrides Function HoursFromBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, perHour As Double) As Cpdm.Units.Duration
        ' ToDisplayValue returns minutes here, and the Duration built from them is tagged
        ' Kind.Hours, the same as in the other two time units.
        Return New Cpdm.Units.Duration(Me.ToDisplayValue(item, dataFile, perHour), Cpdm.Units.Kind.Hours)
    End Function
End Class
Class SecondUnit
    Inherits TimeUnitBase


    Public Sub New()
        ' DO NOTHING
    End Sub

    Public Overrides Function SecondaryComponent(perHour As Double) As Double
        ' Both components build and read in seconds, so for this unit ToBaseValue and
        ' ToDisplayValue differ only in which component they call.
        Return Math.Round(New DelayMetrics.AverageDelayPerVeh(perHour, Cpdm.Units.Kind.Seconds).second, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Public Overrides Function PrimaryComponent(perHour As Double) As Double
        Return Math.Round(New DelayMetrics.AverageDelayPerVeh(perHour, Cpdm.Units.Kind.Seconds).second, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function

    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("s"))
    End Function

    Public Overrides Function BaseValueFromHours(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, timeSegment As Cpdm.Units.Duration) As Double
        Return Me.ToBaseValue(item, dataFile, timeSegment.hour)
    End Function

    Public Overrides Function HoursFromBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, perHour As Double) As Cpdm.Units.Duration
        Return New Cpdm.Units.Duration(Me.ToDisplayValue(item, dataFile, perHour), Cpdm.Units.Kind.Hours)
    End Function

End Class

''' <summary>
''' Delay-rate units. The class name gives the rate's time unit (per hour, minute or second) and the
''' total-delay time unit (hours by default, minutes or seconds for the MinuteBased and SecondBased
''' names). ConvertTotalDelayToRate builds a PcuTotalDelay in the total kind inside a PcuDelayRate
''' in the rate kind, then always reads hour.hour. ConvertRateToTotalDelay always builds from hours
''' per hour, then reads the rate property followed by the total property. Checked class by class,
''' all nine differ only in those kinds, those two property names and the label.
''' </summary>
Public MustInherit Class DelayUnitsBase
    Inherits DefaultBehaviour.UnitsBase

    ''' <summary>
    ''' Set only by the constructor and must not be Nothing, because every conversion and the label
    ''' dereference it.
    ''' </summary>
    Protected TotalDelayUnits As TotalDelayUnitsBase
    Public MustOverride Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
    Public MustOverride Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double

    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        Me.TotalDelayUnits = totalDelayUnitsIn
    End Sub

    ''' <summary>
    ''' A shown rate goes through ConvertTotalDelayToRate to the stored hours-per-hour form;
    ''' dataFile is not used.
    ''' </summary>
    Public Overrides Function ToBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.ConvertTotalDelayToRate(item, value)
    End Function

    ''' <summary>
    ''' The stored hours-per-hour figure goes through ConvertRateToTotalDelay back into this class's
    ''' rate and total units.
    ''' </summary>
    Public Overrides Function ToDisplayValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.ConvertRateToTotalDelay(item, value)
    End Function

End Class


Class DelayPerHour
    Inherits DelayUnitsBase
    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        MyBase.New(totalDelayUnitsIn)
    End Sub
    ''' <summary>
    ''' First the traffic-results units convert the number with their two-argument ToDisplayValue.
    ''' The result is then wrapped as an hours total in an hours rate, read back as hours per hour,
    ''' and rounded. Only the results units of the total-delay unit are used here, not its own time
    ''' conversion.
    ''' </summary>
    Public Overrides Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim internalValue As Double = Me.TotalDelayUnits.TrafficResultsUnits.ToDisplayValue(item, perSecond)
        Dim thisSecond As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(internalValue, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        Return Math.Round(thisSecond.hour.hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        ' Reverse path: the stored number is built as hours per hour and read as hour.hour, the
        ' same kinds it was built with for this class. It then goes through the results units'
        ' ToInternalValue before rounding.
        Dim thisSecond As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        Return Math.Round(Me.TotalDelayUnits.TrafficResultsUnits.ToInternalValue(item, thisSecond.hour.hour), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        ' The translated pattern's {0} takes the total-delay unit's label, which itself already
        ' joins the results label to a time unit.
        Return String.Format(Localisation.Translator.Translate("{0}/hr"), Me.TotalDelayUnits.GetUnitsLabel())
    End Function

End Class
Class DelayPerMinute
    Inherits DelayUnitsBase
    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        MyBase.New(totalDelayUnitsIn)
    End Sub
    Public Overrides Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim internalValue As Double = Me.TotalDelayUnits.TrafficResultsUnits.ToDisplayValue(item, perSecond)
        ' Same path as DelayPerHour, except the rate kind is Minutes.
        Dim thisHour As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(internalValue, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Minutes)
        Return Math.Round(thisHour.hour.hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim thisHour As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        ' min.hour reads the rate per minute and the total in hours.
        Return Math.Round(Me.TotalDelayUnits.TrafficResultsUnits.ToInternalValue(item, thisHour.min.hour), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/min"), Me.TotalDelayUnits.GetUnitsLabel())
    End Function
End Class

Class DelayPerSecond
    Inherits DelayUnitsBase
    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        MyBase.New(totalDelayUnitsIn)
    End Sub
    Public Overrides Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim internalValue As Double = Me.TotalDelayUnits.TrafficResultsUnits.ToDisplayValue(item, perSecond)
        ' Seconds rate over an hours total; the result is still read as hours per hour.
        Dim thisHour As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(internalValue, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Seconds)
        Return Math.Round(thisHour.hour.hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim thisHour As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        ' second.hour reads a per-second rate with the total in hours.
        Return Math.Round(Me.TotalDelayUnits.TrafficResultsUnits.ToInternalValue(item, thisHour.second.hour), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/s"), Me.TotalDelayUnits.GetUnitsLabel())
    End Function
End Class

Class DelayPerHourMinuteBased
    Inherits DelayUnitsBase
    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        MyBase.New(totalDelayUnitsIn)
    End Sub
    Public Overrides Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim internalValue As Double = Me.TotalDelayUnits.TrafficResultsUnits.ToDisplayValue(item, perSecond)
        ' The total kind becomes Minutes while the rate kind stays Hours.
        Dim thisMinute As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(internalValue, Cpdm.Units.Kind.Minutes), Cpdm.Units.Kind.Hours)
        Return Math.Round(thisMinute.hour.hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim thisMinute As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        ' hour.minute reads a per-hour rate with the total in minutes.
        Return Math.Round(Me.TotalDelayUnits.TrafficResultsUnits.ToInternalValue(item, thisMinute.hour.minute), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        ' Same pattern as DelayPerHour, so the minute or hour base shows only through the
        ' total-delay unit's label.
        Return String.Format(Localisation.Translator.Translate("{0}/hr"), Me.TotalDelayUnits.GetUnitsLabel())
    End Function
End Class

Class DelayPerMinuteMinuteBased
    Inherits DelayUnitsBase
    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        MyBase.New(totalDelayUnitsIn)
    End Sub
    Public Overrides Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim internalValue As Double = Me.TotalDelayUnits.TrafficResultsUnits.ToDisplayValue(item, perSecond)
        ' Minutes for both the total and the rate.
        Dim thisMinute As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(internalValue, Cpdm.Units.Kind.Minutes), Cpdm.Units.Kind.Minutes)
        Return Math.Round(thisMinute.hour.hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim thisMinute As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        ' min.minute reads a per-minute rate with the total in minutes.
        Return Math.Round(Me.TotalDelayUnits.TrafficResultsUnits.ToInternalValue(item, thisMinute.min.minute), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/min"), Me.TotalDelayUnits.GetUnitsLabel())
    End Function
End Class

Class DelayPerSecondMinuteBased
    Inherits DelayUnitsBase
    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        MyBase.New(totalDelayUnitsIn)
    End Sub
    Public Overrides Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim internalValue As Double = Me.TotalDelayUnits.TrafficResultsUnits.ToDisplayValue(item, perSecond)
        ' A minutes total over a seconds rate.
        Dim thisMinute As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(internalValue, Cpdm.Units.Kind.Minutes), Cpdm.Units.Kind.Seconds)
        Return Math.Round(thisMinute.hour.hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim thisMinute As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        ' second.minute reads a per-second rate with the total in minutes.
        Return Math.Round(Me.TotalDelayUnits.TrafficResultsUnits.ToInternalValue(item, thisMinute.second.minute), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/s"), Me.TotalDelayUnits.GetUnitsLabel())
    End Function
End Class

Class DelayPerHourSecondBased
    Inherits DelayUnitsBase
    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        MyBase.New(totalDelayUnitsIn)
    End Sub
    Public Overrides Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim internalValue As Double = Me.TotalDelayUnits.TrafficResultsUnits.ToDisplayValue(item, perSecond)
        ' A seconds total over an hours rate.
        Dim thisSecond As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(internalValue, Cpdm.Units.Kind.Seconds), Cpdm.Units.Kind.Hours)
        Return Math.Round(thisSecond.hour.hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim thisSecond As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        ' hour.second reads a per-hour rate with the total in seconds.
        Return Math.Round(Me.TotalDelayUnits.TrafficResultsUnits.ToInternalValue(item, thisSecond.hour.second), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/hr"), Me.TotalDelayUnits.GetUnitsLabel())
    End Function
End Class

Class DelayPerMinuteSecondBased
    Inherits DelayUnitsBase
    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        MyBase.New(totalDelayUnitsIn)
    End Sub
    Public Overrides Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim internalValue As Double = Me.TotalDelayUnits.TrafficResultsUnits.ToDisplayValue(item, perSecond)
        ' A seconds total over a minutes rate.
        Dim thisSecond As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(internalValue, Cpdm.Units.Kind.Seconds), Cpdm.Units.Kind.Minutes)
        Return Math.Round(thisSecond.hour.hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim thisSecond As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        ' min.second reads a per-minute rate with the total in seconds.
        Return Math.Round(Me.TotalDelayUnits.TrafficResultsUnits.ToInternalValue(item, thisSecond.min.second), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/min"), Me.TotalDelayUnits.GetUnitsLabel())
    End Function
End Class

Class DelayPerSecondSecondBased
    Inherits DelayUnitsBase
    Public Sub New(ByVal totalDelayUnitsIn As TotalDelayUnitsBase)
        MyBase.New(totalDelayUnitsIn)
    End Sub
    Public Overrides Function ConvertTotalDelayToRate(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim internalValue As Double = Me.TotalDelayUnits.TrafficResultsUnits.ToDisplayValue(item, perSecond)
        ' Seconds for both the total and the rate.
        Dim thisSecond As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(internalValue, Cpdm.Units.Kind.Seconds), Cpdm.Units.Kind.Seconds)
        Return Math.Round(thisSecond.hour.hour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ConvertRateToTotalDelay(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim thisSecond As New DelayMetrics.PcuDelayRate(New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Hours), Cpdm.Units.Kind.Hours)
        ' second.second reads a per-second rate with the total in seconds.
        Return Math.Round(Me.TotalDelayUnits.TrafficResultsUnits.ToInternalValue(item, thisSecond.second.second), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/s"), Me.TotalDelayUnits.GetUnitsLabel())
    End Function
End Class

''' <summary>
''' Total-delay units wrap a traffic-results unit. ToBaseValue passes the shown number through the
''' results units' ToDisplayValue and then converts it from this class's time kind to seconds.
''' ToDisplayValue converts from seconds to this class's kind and then applies the results units'
''' ToInternalValue. The results step comes first on the way in and last on the way out.
''' </summary>
Public MustInherit Class TotalDelayUnitsBase
    Inherits DefaultBehaviour.UnitsBase

    ''' <summary>
    ''' Exposed read-only through TrafficResultsUnits for the delay-rate classes; must not be
    ''' Nothing, since every conversion and label here dereferences it.
    ''' </summary>
    Protected ResultsUnits As App.Traffic.TrafficResultsUnitsBase

    Public MustOverride Function ToTrafficResultsBase(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
    Public MustOverride Function FromTrafficResults(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double

    Public ReadOnly Property TrafficResultsUnits() As App.Traffic.TrafficResultsUnitsBase
        Get
            Return Me.ResultsUnits
        End Get
    End Property

    Public Sub New(ByVal trafficResultsUnitsIn As App.Traffic.TrafficResultsUnitsBase)
        Me.ResultsUnits = trafficResultsUnitsIn
    End Sub

    Public Overrides Function ToBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.FromTrafficResults(item, value)
    End Function

    Public Overrides Function ToDisplayValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.ToTrafficResultsBase(item, value)
    End Function
End Class
Class HourTotalDelayUnit
    Inherits TotalDelayUnitsBase

    Public Sub New(ByVal trafficResultsUnitsIn As App.Traffic.TrafficResultsUnitsBase)
        MyBase.New(trafficResultsUnitsIn)
    End Sub

    Public Overrides Function FromTrafficResults(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        ' The results units convert first; the figure is then read as hours, returned in seconds,
        ' and rounded once at the end.
        Return Math.Round(New DelayMetrics.PcuTotalDelay(Me.ResultsUnits.ToDisplayValue(item, perSecond), Cpdm.Units.Kind.Hours).second, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToTrafficResultsBase(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        ' Stored seconds are read back in hours before the results units' ToInternalValue, the
        ' mirror of FromTrafficResults.
        Dim thisHour As Double = New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Seconds).hour
        Return Math.Round(Me.ResultsUnits.ToInternalValue(item, thisHour), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        ' The results unit's label is joined to the time unit by the translated {0}-hr pattern,
        ' and the delay-rate labels wrap this whole text again.
        Return String.Format(Localisation.Translator.Translate("{0}-hr"), Me.ResultsUnits.GetUnitsLabel())
    End Function
End Class
Class MinuteTotalDelayUnit
    Inherits TotalDelayUnitsBase

    Public Sub New(ByVal trafficResultsUnitsIn As App.Traffic.TrafficResultsUnitsBase)
        MyBase.New(trafficResultsUnitsIn)
    End Sub
    Public Overrides Function FromTrafficResults(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        ' Same as HourTotalDelayUnit, with the value read as minutes.
        Return Math.Round(New DelayMetrics.PcuTotalDelay(Me.ResultsUnits.ToDisplayValue(item, perSecond), Cpdm.Units.Kind.Minutes).second, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToTrafficResultsBase(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        ' Stored seconds are read back in minutes before ToInternalValue.
        Dim thisHour As Double = New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Seconds).minute
        Return Math.Round(Me.ResultsUnits.ToInternalValue(item, thisHour), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}-min"), Me.ResultsUnits.GetUnitsLabel())
    End Function
End Class


Class SecondTotalDelayUnit
    Inherits TotalDelayUnitsBase

    Public Sub New(ByVal trafficResultsUnitsIn As App.Traffic.TrafficResultsUnitsBase)
        MyBase.New(trafficResultsUnitsIn)
    End Sub
    Public Overrides Function FromTrafficResults(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        ' Both the built kind and the read kind are Seconds, here and in ToTrafficResultsBase.
        Return Math.Round(New DelayMetrics.PcuTotalDelay(Me.ResultsUnits.ToDisplayValue(item, perSecond), Cpdm.Units.Kind.Seconds).second, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToTrafficResultsBase(ByVal item As Core.IXmlTextSerializable, ByVal perSecond As Double) As Double
        Dim thissecond As Double = New DelayMetrics.PcuTotalDelay(perSecond, Cpdm.Units.Kind.Seconds).second
        Return Math.Round(Me.ResultsUnits.ToInternalValue(item, thissecond), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}-s"), Me.ResultsUnits.GetUnitsLabel())
    End Function
End Class

End Namespace

Namespace Units.Distance
''' <summary>
''' Distance units convert by a fixed factor. ToBaseValue runs ToDisplayUnit and ToDisplayValue runs
''' ToBaseUnit, so in each subclass ToDisplayUnit goes from the shown figure to the stored one and
''' ToBaseUnit goes back. The stored figure is the one that ValueFromUnitDistance reads from
''' UnitDistance.metre.
''' </summary>
Public MustInherit Class DistanceUnitBase
    Inherits DefaultBehaviour.UnitsBase


    Public MustOverride Function ToBaseUnit(ByVal metres As Double) As Double
    Public MustOverride Function ToDisplayUnit(ByVal metres As Double) As Double

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Reads the distance in metres and turns it into this unit's shown figure with ToBaseUnit;
    ''' with FeetUnit, 3.048 gives about 10.0 before rounding.
    ''' </summary>
    Public Function ValueFromUnitDistance(ByVal metres As FrameworkModelUnits.UnitDistance) As Double
        Return Me.ToBaseUnit(metres.metre)
    End Function

    Public Overrides Function ToBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.ToDisplayUnit(value)
    End Function

    Public Overrides Function ToDisplayValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.ToBaseUnit(value)
    End Function
End Class
Class BusLengthUnit
    Inherits DistanceUnitBase

#Region "Get Values (BY UNIT, BY INTERNAL)"
    ''' <summary>
    ''' The shown value times 8.4 gives the stored figure. Among the distance units this is the only
    ''' conversion that is not rounded, so ToBaseValue(2) returns 2 × 8.4 = 16.8 as computed.
    ''' </summary>
    Public Overrides Function ToDisplayUnit(ByVal cars As Double) As Double
        Return cars * 8.4
    End Function
    Public Overrides Function ToBaseUnit(ByVal buses As Double) As Double
        ' The stored figure is divided by 8.4 and rounded, so 16.8 shows as 2.
        Return Math.Round(buses / 8.4, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("buses")
    End Function
#End Region

End Class
Class FeetUnit
    Inherits DistanceUnitBase

#Region "Get Values (BY UNIT, BY INTERNAL)"
    Public Overrides Function ToDisplayUnit(ByVal metres As Double) As Double
        ' The shown value is divided by 3.2808399, so 10 becomes about 3.048 before rounding.
        Return Math.Round(metres / 3.2808399, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToBaseUnit(ByVal feet As Double) As Double
        ' Multiplies by the same factor, so 3.048 shows as about 10.0.
        Return Math.Round(feet * 3.2808399, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("ft")
    End Function
#End Region

End Class


Class InchUnit
    Inherits DistanceUnitBase

#Region "Get Values (BY UNIT, BY INTERNAL)"
    Public Overrides Function ToDisplayUnit(ByVal metres As Double) As Double
        ' Divides by 3.2808399 and then by 12, so 120 becomes 10 / 3.2808399, about 3.048.
        Return Math.Round(metres / 3.2808399 / 12, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToBaseUnit(ByVal unitvalue As Double) As Double
        ' Multiplies by both factors, so 3.048 shows as about 120.
        Return Math.Round(unitvalue * 3.2808399 * 12, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("in")
    End Function
#End Region

End Class
Class MetreUnit
    Inherits DistanceUnitBase

#Region "Get Values (BY UNIT, BY INTERNAL)"
    Public Overrides Function ToDisplayUnit(ByVal metres As Double) As Double
        ' Shown and stored figures are the same here; both directions only round.
        Return Math.Round(metres, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToBaseUnit(ByVal unitvalue As Double) As Double
        Return Math.Round(unitvalue, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("m")
    End Function
#End Region

End Class
Class MillimetreUnit
    Inherits DistanceUnitBase

#Region "Get Values (BY UNIT, BY INTERNAL)"
    Public Overrides Function ToDisplayUnit(ByVal metres As Double) As Double
        ' Divides by 1000, so a shown 1500 is stored as 1.5; ToBaseUnit multiplies back, so 1.5
        ' shows as 1500.
        Return Math.Round(metres / 1000, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToBaseUnit(ByVal kilometres As Double) As Double
        Return Math.Round(kilometres * 1000, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return Localisation.Translator.Translate("mm")
    End Function
#End Region

End Class
End Namespace
