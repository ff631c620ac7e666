Imports TRANSYT.DataFileNS
Imports TransytResults

' The tests share the program's settings and services, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Data > Units: the flow unit chosen in the file's options reaches the value a data editor shows
''' for a stored flow (stored as PCU per hour).
''' </summary>
Public Class UnitsTests

    Public Sub New()
        ProgramServices.Start()
    End Sub

    <Fact>
    Public Sub ChosenFlowUnitReachesTheShownSaturationFlow()
        Dim file As New DataFileTransyt(True)
        Dim saturationFlow As DataTypes.FlowPcuNode = file.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First().SaturationFlow

        file.TransytData.Options.Units.FlowUnits.Value = FlowUnitsSetting.FlowUnit.PerMinute
        file.RaiseRefresh(True, Nothing)
        saturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(1800, Cpdm.Units.Kind.Hours)
        Dim editor As ItemEditors.DataItemEditor = ItemEditors.DataItemEditorFactory.Create(file, saturationFlow)
        Assert.Equal(30.0, Double.Parse(editor.DisplayValue, Globalization.CultureInfo.InvariantCulture))
        Assert.Equal("PCU/min", saturationFlow.Schema(file).GetUnitsLabel())
        Assert.Equal(1800.0, saturationFlow.Schema(file).ToBaseValue(saturationFlow, file, 30))

        file.TransytData.Options.Units.FlowUnits.Value = FlowUnitsSetting.FlowUnit.PerHour
        file.RaiseRefresh(True, Nothing)
        saturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(1800, Cpdm.Units.Kind.Hours)
        Assert.Equal(1800.0, Double.Parse(ItemEditors.DataItemEditorFactory.Create(file, saturationFlow).DisplayValue, Globalization.CultureInfo.InvariantCulture))
    End Sub

    <Fact>
    Public Sub ChosenMilesPerGallonShowsTheStoredFuelEconomy()
        Dim file As New DataFileTransyt(True)
        file.TransytData.Options.Units.FuelEconomyUnits.Value = FuelEconomyUnitsSetting.FuelEconomyUnit.MilesPerGallon
        file.RaiseRefresh(True, Nothing)
        Dim milesPerGallon As FuelEconomyUnits.VolumeDistanceUnitsBase = file.UnitManager.VolumeDistance

        ' 40 miles per UK gallon is stored as about 0.0706 litres per kilometre.
        Dim stored As Double = milesPerGallon.ToInternalValue(Nothing, 40)
        Assert.Equal(0.0706, stored, 4)
        Assert.Equal(40.0, milesPerGallon.ToDisplayValue(Nothing, stored), 1)
    End Sub

End Class
