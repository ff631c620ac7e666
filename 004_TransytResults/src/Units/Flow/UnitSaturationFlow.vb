' Converts traffic flows between the rate a user sees (per hour, per minute, per second or per
' time segment) and the stored per-hour figure. FlowUnitBase sends ToBaseValue to ToDisplayFlow
' and ToDisplayValue to ToBaseFlow. Every other conversion in a subclass is built on that same
' pair, so each subclass supplies only its factor and its label. Only the per-time-segment unit
' reads dataFile, taking its factor from the data file's time-segment length.
Namespace Units.Flow

''' <summary>
''' ToDisplayFlow turns a shown figure into the stored per-hour one, and ToBaseFlow does the
''' reverse. ToUnitFlow and ToFlowValue wrap ToDisplayFlow's result as an hourly UnitFlowPCU or
''' VehicleFlowRate. The two ToBaseFlowFrom methods read .hour from such an object and pass it to
''' ToBaseFlow.
''' </summary>
Public MustInherit Class FlowUnitBase
    Inherits DefaultBehaviour.UnitsBase

    ''' <summary>
    ''' Used only to build the label, whose {0} takes the input units' label; must not be Nothing
    ''' for UnitLabel to work.
    ''' </summary>
    Protected InputUnits As App.Traffic.TrafficInputUnitsBase

    Public MustOverride Function ToBaseFlowFromUnit(dataFile As Framework.DataFileNS.DataFile, ByVal flowUnit As FrameworkModelUnits.Flow.UnitFlowPCU) As Double
    Public MustOverride Function ToBaseFlowFromValue(dataFile As Framework.DataFileNS.DataFile, ByVal perHourTimeSegment As Cpdm.Units.VehicleFlowRate) As Double

    Public MustOverride Function ToUnitFlow(dataFile As Framework.DataFileNS.DataFile, unitvalue As Double) As FrameworkModelUnits.Flow.UnitFlowPCU
    Public MustOverride Function ToFlowValue(dataFile As Framework.DataFileNS.DataFile, internalvalue As Double) As Cpdm.Units.VehicleFlowRate

    Public MustOverride Function ToBaseFlow(dataFile As Framework.DataFileNS.DataFile, ByVal flowPerHour As Double) As Double
    Public MustOverride Function ToDisplayFlow(dataFile As Framework.DataFileNS.DataFile, ByVal flowPerSecond As Double) As Double

    Public Sub New(ByVal trafficInputUnitsIn As App.Traffic.TrafficInputUnitsBase)
        Me.InputUnits = trafficInputUnitsIn
    End Sub

    ''' <summary>
    ''' item is ignored and dataFile is passed on, which only the time-segment unit reads.
    ''' </summary>
    Public Overrides Function ToBaseValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.ToDisplayFlow(dataFile, value)
    End Function

    Public Overrides Function ToDisplayValue(item As Core.IXmlTextSerializable, dataFile As Framework.DataFileNS.DataFile, value As Double) As Double
        Return Me.ToBaseFlow(dataFile, value)
    End Function

End Class
Class PerHourFlowUnit
    Inherits FlowUnitBase
    Public Sub New(ByVal trafficInputUnitsIn As App.Traffic.TrafficInputUnitsBase)
        MyBase.New(trafficInputUnitsIn)
    End Sub

#Region "Get Values (BY UNIT, BY INTERNAL)"
    ''' <summary>
    ''' A per-hour flow is shown the same as it is stored, so both directions only round to
    ''' DecimalPlacesDataFileInternal places.
    ''' </summary>
    Public Overrides Function ToDisplayFlow(dataFile As Framework.DataFileNS.DataFile, ByVal perHour As Double) As Double
        Return Math.Round(perHour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToBaseFlow(dataFile As Framework.DataFileNS.DataFile, ByVal perHour As Double) As Double
        Return Math.Round(perHour, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/hr"), Me.InputUnits.GetUnitsLabel())
    End Function
#End Region

#Region "Conversion Functions"

    ''' <summary>
    ''' Reads the hour figure and converts it to the shown unit. All four subclasses implement these
    ''' four conversion methods identically, so they differ only through ToBaseFlow and
    ''' ToDisplayFlow.
    ''' </summary>
    Public Overrides Function ToBaseFlowFromUnit(dataFile As Framework.DataFileNS.DataFile, ByVal flowUnit As FrameworkModelUnits.Flow.UnitFlowPCU) As Double
        Return Me.ToBaseFlow(dataFile, flowUnit.hour)
    End Function
    Public Overrides Function ToBaseFlowFromValue(dataFile As Framework.DataFileNS.DataFile, ByVal perHourTimeSegment As Cpdm.Units.VehicleFlowRate) As Double
        Return Me.ToBaseFlow(dataFile, perHourTimeSegment.hour)
    End Function
    ''' <summary>
    ''' The shown figure is converted to per hour and tagged Kind.Hours to match.
    ''' </summary>
    Public Overrides Function ToUnitFlow(dataFile As Framework.DataFileNS.DataFile, unitvalue As Double) As FrameworkModelUnits.Flow.UnitFlowPCU
        Return New FrameworkModelUnits.Flow.UnitFlowPCU(Me.ToDisplayFlow(dataFile, unitvalue), Cpdm.Units.Kind.Hours)
    End Function
    Public Overrides Function ToFlowValue(dataFile As Framework.DataFileNS.DataFile, internalvalue As Double) As Cpdm.Units.VehicleFlowRate
        Return New Cpdm.Units.VehicleFlowRate(Me.ToDisplayFlow(dataFile, internalvalue), Cpdm.Units.Kind.Hours)
    End Function
#End Region

End Class
Class PerMinuteFlowUnit
    Inherits FlowUnitBase
    Public Sub New(ByVal trafficInputUnitsIn As App.Traffic.TrafficInputUnitsBase)
        MyBase.New(trafficInputUnitsIn)
    End Sub

#Region "Get Values (BY UNIT, BY INTERNAL)"
    ''' <summary>
    ''' A shown flow per minute times 60 is the stored flow per hour, and the stored flow divided by
    ''' 60 is shown. For example, a shown 0.5 is stored as 30 and a stored 30 shows as 0.5.
    ''' </summary>
    Public Overrides Function ToDisplayFlow(dataFile As Framework.DataFileNS.DataFile, ByVal perMin As Double) As Double
        Return Math.Round(perMin * 60, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToBaseFlow(dataFile As Framework.DataFileNS.DataFile, ByVal perMin As Double) As Double
        Return Math.Round(perMin / 60, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/min"), Me.InputUnits.GetUnitsLabel())
    End Function
#End Region

#Region "Conversion Functions"

    Public Overrides Function ToBaseFlowFromUnit(dataFile As Framework.DataFileNS.DataFile, ByVal flowUnit As FrameworkModelUnits.Flow.UnitFlowPCU) As Double
        Return Me.ToBaseFlow(dataFile, flowUnit.hour)
    End Function
    Public Overrides Function ToBaseFlowFromValue(dataFile As Framework.DataFileNS.DataFile, ByVal perHourTimeSegment As Cpdm.Units.VehicleFlowRate) As Double
        ' A VehicleFlowRate of 90 per hour, read through .hour, shows as 1.5 per minute.
        Return Me.ToBaseFlow(dataFile, perHourTimeSegment.hour)
    End Function
    Public Overrides Function ToUnitFlow(dataFile As Framework.DataFileNS.DataFile, unitvalue As Double) As FrameworkModelUnits.Flow.UnitFlowPCU
        Return New FrameworkModelUnits.Flow.UnitFlowPCU(Me.ToDisplayFlow(dataFile, unitvalue), Cpdm.Units.Kind.Hours)
    End Function
    Public Overrides Function ToFlowValue(dataFile As Framework.DataFileNS.DataFile, internalvalue As Double) As Cpdm.Units.VehicleFlowRate
        ' Returns the hourly VehicleFlowRate that a shown per-minute figure stands for: a shown 2
        ' gives 120 per hour.
        Return New Cpdm.Units.VehicleFlowRate(Me.ToDisplayFlow(dataFile, internalvalue), Cpdm.Units.Kind.Hours)
    End Function
#End Region

End Class
Class PerSecondFlowUnit
    Inherits FlowUnitBase
    Public Sub New(ByVal trafficInputUnitsIn As App.Traffic.TrafficInputUnitsBase)
        MyBase.New(trafficInputUnitsIn)
    End Sub

#Region "Get Values (BY UNIT, BY INTERNAL)"
    ''' <summary>
    ''' The factor is 3600, so a shown 0.25 is stored as 900 and a stored 900 shows as 0.25.
    ''' </summary>
    Public Overrides Function ToDisplayFlow(dataFile As Framework.DataFileNS.DataFile, ByVal perSecond As Double) As Double
        Return Math.Round(perSecond * 3600, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToBaseFlow(dataFile As Framework.DataFileNS.DataFile, ByVal perHour As Double) As Double
        ' Rounding happens once, after the division, so a small hourly flow can round to zero when
        ' DecimalPlacesDataFileInternal is low: 1 per hour is about 0.000278 per second.
        Return Math.Round(perHour / 3600, App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        Return String.Format(Localisation.Translator.Translate("{0}/s"), Me.InputUnits.GetUnitsLabel())
    End Function
#End Region

#Region "Conversion Functions"

    Public Overrides Function ToBaseFlowFromUnit(dataFile As Framework.DataFileNS.DataFile, ByVal flowUnit As FrameworkModelUnits.Flow.UnitFlowPCU) As Double
        Return Me.ToBaseFlow(dataFile, flowUnit.hour)
    End Function
    Public Overrides Function ToBaseFlowFromValue(dataFile As Framework.DataFileNS.DataFile, ByVal perHourTimeSegment As Cpdm.Units.VehicleFlowRate) As Double
        Return Me.ToBaseFlow(dataFile, perHourTimeSegment.hour)
    End Function
    Public Overrides Function ToUnitFlow(dataFile As Framework.DataFileNS.DataFile, unitvalue As Double) As FrameworkModelUnits.Flow.UnitFlowPCU
        Return New FrameworkModelUnits.Flow.UnitFlowPCU(Me.ToDisplayFlow(dataFile, unitvalue), Cpdm.Units.Kind.Hours)
    End Function
    Public Overrides Function ToFlowValue(dataFile As Framework.DataFileNS.DataFile, internalvalue As Double) As Cpdm.Units.VehicleFlowRate
        Return New Cpdm.Units.VehicleFlowRate(Me.ToDisplayFlow(dataFile, internalvalue), Cpdm.Units.Kind.Hours)
    End Function
#End Region

End Class
Class PerTimeSegmentFlowUnit
    Inherits FlowUnitBase
    Public Sub New(ByVal trafficInputUnitsIn As App.Traffic.TrafficInputUnitsBase)
        MyBase.New(trafficInputUnitsIn)
    End Sub

#Region "Get Values (BY UNIT, BY INTERNAL)"
    ''' <summary>
    ''' The factor comes from the data file's time-segment length, so dataFile must not be Nothing
    ''' here. With 15-minute segments the factor is 4: a shown 25 is stored as 100 and a stored 100 shows as 25.
    ''' </summary>
    Public Overrides Function ToDisplayFlow(dataFile As Framework.DataFileNS.DataFile, ByVal perSegBins As Double) As Double
        Dim timeSegLengthMins As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        Return Math.Round(perSegBins * (60.0 / timeSegLengthMins), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Public Overrides Function ToBaseFlow(dataFile As Framework.DataFileNS.DataFile, ByVal perHour As Double) As Double
        ' Inverse of ToDisplayFlow: the per-hour figure is divided by the segments-per-hour
        ' factor. With 20-minute segments the factor is 3, so 90 per hour shows as 30 per segment.
        Dim timeSegLengthMins As Double = dataFile.TimeSegmentManager.TimeSegmentLength.minute
        ' A zero segment length makes the factor positive infinity in Double arithmetic, so this
        ' returns 0 for any finite flow instead of raising an error, while ToDisplayFlow gives
        ' infinity or NaN.
        Return Math.Round(perHour / (60.0 / timeSegLengthMins), App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal)
    End Function
    Protected Overrides Function UnitLabel() As String
        ' The translated {0}/TS pattern takes the input units' label.
        Return String.Format(Localisation.Translator.Translate("{0}/TS"), Me.InputUnits.GetUnitsLabel())
    End Function
#End Region

#Region "Conversion Functions"

    ''' <summary>
    ''' The hour figure is scaled with the same segment factor as ToBaseFlow, so dataFile must not
    ''' be Nothing here either.
    ''' </summary>
    Public Overrides Function ToBaseFlowFromUnit(dataFile As Framework.DataFileNS.DataFile, ByVal flowUnit As FrameworkModelUnits.Flow.UnitFlowPCU) As Double
        Return Me.ToBaseFlow(dataFile, flowUnit.hour)
    End Function
    Public Overrides Function ToBaseFlowFromValue(dataFile As Framework.DataFileNS.DataFile, ByVal perHourTimeSegment As Cpdm.Units.VehicleFlowRate) As Double
        Return Me.ToBaseFlow(dataFile, perHourTimeSegment.hour)
    End Function
    Public Overrides Function ToUnitFlow(dataFile As Framework.DataFileNS.DataFile, unitvalue As Double) As FrameworkModelUnits.Flow.UnitFlowPCU
        ' The segment factor is applied by ToDisplayFlow, so the hourly flow returned depends on
        ' the data file's current segment length.
        Return New FrameworkModelUnits.Flow.UnitFlowPCU(Me.ToDisplayFlow(dataFile, unitvalue), Cpdm.Units.Kind.Hours)
    End Function
    Public Overrides Function ToFlowValue(dataFile As Framework.DataFileNS.DataFile, internalvalue As Double) As Cpdm.Units.VehicleFlowRate
        Return New Cpdm.Units.VehicleFlowRate(Me.ToDisplayFlow(dataFile, internalvalue), Cpdm.Units.Kind.Hours)
    End Function
#End Region

End Class

End Namespace
