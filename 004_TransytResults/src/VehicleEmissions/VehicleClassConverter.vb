' Maps vehicle-class names to Axis values and back, and computes fuel, emission and energy rates
' for a mixed fleet. EmissionsModel holds per-class polynomial coefficients, a CoefficientE and
' normalised class shares. It is built either from fuel-consumption options or, through ForYear,
' from built-in defaults compounded by yearly percentage changes. VehicleProportionsTable and
' ProjectionPercentageTable are lazily created single instances that supply those defaults.
' ComputeEmissions sums each class's terms weighted by its share, then divides by distance, flow
' and timestep to give economy figures. It needs a model with an entry for every Axis value in
' both dictionaries.
Imports App.Stopline.Timesteps
Imports Core
Imports Cpdm.Units
Imports DelayMetrics
Imports TransytResults
Imports Utilities

Namespace VehicleEmissions
Class VehicleClassConverter

    ''' <summary>
    ''' Converts a string name to the enum. The name has to be exact
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ParseVehicleClass(name As String) As Axis

        ' Matches one of seven fixed spellings, which capitalise LGV and OGV unlike the enum
        ' names. Any other string throws, so a data-model child with an unexpected schema name
        ' stops EmissionsModel construction.
        If name = "CarPetrol" Then
            Return Axis.CarPetrol
        ElseIf name = "CarDiesel" Then
            Return Axis.CarDiesel
        ElseIf name = "LGVPetrol" Then
            Return Axis.LgvPetrol
        ElseIf name = "LGVDiesel" Then
            Return Axis.LgvDiesel
        ElseIf name = "OGV1" Then
            Return Axis.Ogv1
        ElseIf name = "OGV2" Then
            Return Axis.Ogv2
        ElseIf name = "PSV" Then
            Return Axis.Psv
        Else
            Throw New Exception("Unknown Vehicle class")
        End If

    End Function

    ''' <summary>
    ''' Inverse of ParseVehicleClass, so formatting the parsed value of any of the seven accepted
    ''' names gives the same name back. Any other Axis value throws.
    ''' </summary>
    Public Shared Function FormatVehicleClass(vehicleClass As Axis) As String

        Select Case vehicleClass
            Case Axis.CarPetrol
                Return "CarPetrol"
            Case Axis.CarDiesel
                Return "CarDiesel"
            Case Axis.LgvPetrol
                Return "LGVPetrol"
            Case Axis.LgvDiesel
                Return "LGVDiesel"
            Case Axis.Ogv1
                Return "OGV1"
            Case Axis.Ogv2
                Return "OGV2"
            Case Axis.Psv
                Return "PSV"
            Case Else
                Throw New Exception("Unknown Vehicle Class")

        End Select

    End Function

    ''' <summary>
    ''' All vehicle classes in enumeration order
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AllVehicleClasses() As IEnumerable(Of Axis)
        ' Builds a new array on each call, in this fixed order whatever order Axis declares its
        ' members in.
        Return New Axis() {Axis.CarPetrol, Axis.CarDiesel, Axis.LgvPetrol, Axis.LgvDiesel, Axis.Ogv1, Axis.Ogv2, Axis.Psv}
    End Function


    Public Shared Function ScaleByPowerOfTen(value As Double, exponent As Integer) As Double
        ' Divides rather than multiplies: (250, 2) gives 2.5, and a negative exponent such as
        ' (2.5, -2) gives 250.
        Return value / (10 ^ exponent)
    End Function


    ''' <summary>
    ''' Fuel consumption and emission flows summed over all vehicle classes, weighted by the class proportions.
    ''' </summary>
    ''' <param name="vehicleClass"></param>
    ''' <param name="vehicleSpeed"></param>
    ''' <param name="intersectionScale"></param>
    ''' <param name="flowUnit"></param>
    ''' <param name="fuelConsumptionPerTimestep"></param>
    ''' <param name="emissionFlow"></param>
    ''' <param name="plannedSplit"></param>
    ''' <param name="timestepLength"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ComputeEmissions(vehicleClass As EmissionsModel, vehicleSpeed As Speed, intersectionScale As FrameworkModelUnits.UnitDistance, flowUnit As FrameworkModelUnits.Flow.UnitFlowPCU, fuelConsumptionPerTimestep As PcuDelayRate, emissionFlow As PcuDelayRate, plannedSplit As DelayResult, timestepLength As Duration) As App.Stopline.Timesteps.FuelResults

        Dim vehicleSpeedKph = vehicleSpeed.kph
        Dim intersectionScaleKm = intersectionScale.kilometre
        Dim totalFuelFlow As Double = 0
        Dim totalEmissionFlow As Double = 0
        Dim totalEnergyRate As Double = 0


        ' Loops over every declared Axis value, so each one needs an entry in both
        ' CoefficientsByClass and ProportionByClass or the lookup throws KeyNotFoundException.
        For Each vehicleClassName As Axis In System.Enum.GetValues(GetType(Axis))

            Dim matrix = vehicleClass.CoefficientsByClass(vehicleClassName)
            Dim classProportion = vehicleClass.ProportionByClass(vehicleClassName)

            ' The per-class fuel term is cubic in speed (km/h), multiplied by distance in km,
            ' hourly flow and class share, then divided by speed. A speed of zero yields an
            ' infinite or NaN Double rather than an exception.
            totalFuelFlow += (matrix.CoefficientA + (matrix.CoefficientB * vehicleSpeedKph) + (matrix.CoefficientC * (vehicleSpeedKph ^ 2)) + (matrix.CoefficientD * vehicleSpeedKph ^ 3)) * intersectionScaleKm * flowUnit.hour * classProportion / vehicleSpeedKph

            ' Only coefficient A scales the emission term, applied to the sum of the two supplied
            ' hourly rates.
            totalEmissionFlow += (matrix.CoefficientA * (fuelConsumptionPerTimestep.hour.hour + emissionFlow.hour.hour)) * classProportion

            ' The energy term grows with the square of speed. CoefficientE is the value set from
            ' custom input or mean weight when the model was built.
            totalEnergyRate += (vehicleClass.CoefficientsByClass(vehicleClassName).CoefficientE * (vehicleSpeedKph ^ 2) * (plannedSplit.hour)) * classProportion

        Next

        Dim totalFlow As Double = totalFuelFlow + totalEmissionFlow + totalEnergyRate
        Dim scale As Double = intersectionScaleKm * flowUnit.hour

        ' Each economy equals its total × timestepLength.hour / scale. Example: fuel 12, 2 km,
        ' flow 3 and timestep 0.5 h give 12 / (6 × 2) = 1.
        Dim fuelEconomy = (totalFuelFlow) / (scale * (1 / timestepLength.hour))
        Dim emissionEconomy = (totalEmissionFlow) / (scale * (1 / timestepLength.hour))
        Dim energyEconomy = (totalEnergyRate) / (scale * (1 / timestepLength.hour))
        Dim totalEconomy = (totalFlow) / (scale * (1 / timestepLength.hour))

        ' no distance or no flow, so no economy figures
        If scale = 0 Then
            fuelEconomy = 0
            emissionEconomy = 0
            energyEconomy = 0
            totalEconomy = 0
        End If

        ' Argument order is the four totals (fuel, emission, energy, combined), then the four
        ' economies in the same order.
        Return New App.Stopline.Timesteps.FuelResults((totalFuelFlow), totalEmissionFlow, totalEnergyRate, totalFlow, fuelEconomy, emissionEconomy, energyEconomy, totalEconomy)
    End Function

End Class

''' <summary>
''' All of these are only valid with km/h (kph) VehicleSpeed
''' </summary>
''' <remarks></remarks>
Public Class EmissionsModel

    ''' <summary>
    ''' Both dictionaries are keyed by vehicle class, and ComputeEmissions reads them for every Axis
    ''' value.
    ''' </summary>
    Public ReadOnly CoefficientsByClass As Dictionary(Of Axis, VehicleClassCoefficients)
    Public ReadOnly ProportionByClass As Dictionary(Of Axis, Double)
    ''' <summary>
    ''' The seven raw proportions and WeightedFuelFactor stay -1 when the model comes from the
    ''' parameterless constructor, which never assigns them.
    ''' </summary>
    Public ReadOnly ProportionCarPetrol As Double = -1
    Public ReadOnly ProportionCarDiesel As Double = -1
    Public ReadOnly ProportionLgvPetrol As Double = -1
    Public ReadOnly ProportionLgvDiesel As Double = -1
    Public ReadOnly ProportionOgv1 As Double = -1
    Public ReadOnly ProportionOgv2 As Double = -1
    Public ReadOnly ProportionPsv As Double = -1
    Public ReadOnly WeightedFuelFactor As Double = -1
    Public ReadOnly MeanWeightByClass As New Dictionary(Of Axis, Double)

    Public Sub New(fuelConsumption As FuelConsumptionOptions)
        Me.MeanWeightByClass.Add(Axis.CarPetrol, fuelConsumption.MeanWeightCarPetrol.Value)
        Me.MeanWeightByClass.Add(Axis.CarDiesel, fuelConsumption.MeanWeightCarDiesel.Value)
        Me.MeanWeightByClass.Add(Axis.LgvPetrol, fuelConsumption.MeanWeightLGVPetrol.Value)
        Me.MeanWeightByClass.Add(Axis.LgvDiesel, fuelConsumption.MeanWeightLGVDiesel.Value)
        Me.MeanWeightByClass.Add(Axis.Ogv1, fuelConsumption.MeanWeightOGV1.Value)
        Me.MeanWeightByClass.Add(Axis.Ogv2, fuelConsumption.MeanWeightOGV2.Value)
        Me.MeanWeightByClass.Add(Axis.Psv, fuelConsumption.MeanWeightPSV.Value)

        'We need to resolve the proportions into ratios for the mixture calculations later.
        Me.ProportionCarPetrol = fuelConsumption.ProportionCarPetrol.Value
        Me.ProportionCarDiesel = fuelConsumption.ProportionCarDiesel.Value
        Me.ProportionLgvPetrol = fuelConsumption.ProportionLGVPetrol.Value
        Me.ProportionLgvDiesel = fuelConsumption.ProportionLGVDiesel.Value
        Me.ProportionOgv1 = fuelConsumption.ProportionOGV1.Value
        Me.ProportionOgv2 = fuelConsumption.ProportionOGV2.Value
        Me.ProportionPsv = fuelConsumption.ProportionPSV.Value

        ' Dividing each raw proportion by their sum makes ProportionByClass total 1. For example,
        ' raw 60 and 40 with the rest 0 give 0.6 and 0.4. A sum of zero gives NaN shares.
        Dim totalPropWeightings = Me.ProportionCarPetrol + Me.ProportionCarDiesel + Me.ProportionLgvPetrol + Me.ProportionLgvDiesel + Me.ProportionOgv1 + Me.ProportionOgv2 + Me.ProportionPsv
        Me.ProportionByClass = New Dictionary(Of Axis, Double)
        Me.ProportionByClass.Add(Axis.CarPetrol, Me.ProportionCarPetrol / totalPropWeightings)
        Me.ProportionByClass.Add(Axis.CarDiesel, Me.ProportionCarDiesel / totalPropWeightings)
        Me.ProportionByClass.Add(Axis.LgvPetrol, Me.ProportionLgvPetrol / totalPropWeightings)
        Me.ProportionByClass.Add(Axis.LgvDiesel, Me.ProportionLgvDiesel / totalPropWeightings)
        Me.ProportionByClass.Add(Axis.Ogv1, Me.ProportionOgv1 / totalPropWeightings)
        Me.ProportionByClass.Add(Axis.Ogv2, Me.ProportionOgv2 / totalPropWeightings)
        Me.ProportionByClass.Add(Axis.Psv, Me.ProportionPsv / totalPropWeightings)

        ' Blends two per-class constants, one for the diesel and heavy classes and one for the
        ' petrol classes, weighted by the raw proportions and normalised by the same total.
        Me.WeightedFuelFactor = (0.0000036841335860943706 * (Me.ProportionCarDiesel + Me.ProportionLgvDiesel + Me.ProportionOgv1 + Me.ProportionOgv2 + Me.ProportionPsv) + 0.000004631482222518637 * (Me.ProportionCarPetrol + Me.ProportionLgvPetrol)) / totalPropWeightings


        'Fill matrixes
        Me.CoefficientsByClass = New Dictionary(Of Axis, VehicleClassCoefficients)
        ' Only the first parameter set is used; if it is Nothing the constructor throws
        ' ApplicationException.
        If fuelConsumption.FuelParameterss.First IsNot Nothing Then
            Dim uCet = 10412500.0
            Dim uCdt = 13090000.0
            Dim lkm = 3.6
            'fill the calibration matrixes.
            For Each defaultFuelConsumptionParameter As IModelObject In DataModelUtilities.UtilDataModelExploring.GetChildObjects(fuelConsumption.FuelParameterss.First)
                ' Children named ID, Extrapolated or Description are skipped. Every other child
                ' must carry a vehicle-class name and implement IEquationCoefficients, or parsing
                ' or the cast throws. A repeated class makes Add throw ArgumentException.
                If defaultFuelConsumptionParameter.Schema.Name <> "ID" And
                                    defaultFuelConsumptionParameter.Schema.Name <> "Extrapolated" And
                                    defaultFuelConsumptionParameter.Schema.Name <> "Description" Then
                    Dim className = VehicleClassConverter.ParseVehicleClass(defaultFuelConsumptionParameter.Schema.Name)
                    Dim vehClass = CType(defaultFuelConsumptionParameter, IEquationCoefficients)
                    Me.CoefficientsByClass.Add(className, New VehicleClassCoefficients(vehClass))
                    ' Custom mode scales the input by 1e-8. ByWeights derives E from mean weight,
                    ' e.g. CarPetrol 1250 gives 0.5 × 1250 / (3.6² × 10412500) ≈ 4.63e-6. Any
                    ' other mode leaves E at -1.
                    Select Case vehClass.ECoefficientMode.Value
                        Case ModeSetting.ModeType.Custom
                            Me.CoefficientsByClass(className).CoefficientE = vehClass.CoefficientE.Value * (10 ^ -8)
                        Case ModeSetting.ModeType.ByWeights
                            Select Case className
                                Case Axis.CarPetrol, Axis.LgvPetrol
                                    Me.CoefficientsByClass(className).CoefficientE = 0.5 * Me.MeanWeightByClass(className) / (lkm ^ 2 * uCet)
                                Case Axis.CarDiesel, Axis.LgvDiesel, Axis.Ogv1, Axis.Ogv2, Axis.Psv
                                    Me.CoefficientsByClass(className).CoefficientE = 0.5 * Me.MeanWeightByClass(className) / (lkm ^ 2 * uCdt)
                            End Select
                    End Select
                End If

            Next
        Else
            Throw New ApplicationException("There is no fuel parameters set available for the specified year")
        End If
    End Sub

    ''' <summary>
    ''' Builds the default model used by ForYear from fixed mean weights, default proportions and
    ''' default coefficients, with E derived from mean weight as in the other constructor.
    ''' </summary>
    Protected Sub New()
        Me.MeanWeightByClass.Add(Axis.CarPetrol, 1250.0)
        Me.MeanWeightByClass.Add(Axis.CarDiesel, 1250.0)
        Me.MeanWeightByClass.Add(Axis.LgvPetrol, 2000.0)
        Me.MeanWeightByClass.Add(Axis.LgvDiesel, 2000.0)
        Me.MeanWeightByClass.Add(Axis.Ogv1, 20000.0)
        Me.MeanWeightByClass.Add(Axis.Ogv2, 35000.0)
        Me.MeanWeightByClass.Add(Axis.Psv, 13000.0)

        ' Takes the singleton's own dictionary, so every default-built model shares it. Its values
        ' already sum to 1, so no normalisation is done.
        Me.ProportionByClass = VehicleProportionsTable.GetInstance().Proportions

        Dim uCet = 10412500.0
        Dim uCdt = 13090000.0
        Dim lkm = 3.6

        'Fill matrixes
        Me.CoefficientsByClass = New Dictionary(Of Axis, VehicleClassCoefficients)
        For Each vehicleClassName As Axis In System.Enum.GetValues(GetType(Axis))
            ' A class with no default coefficients throws NotImplementedException from
            ' DefaultVehicleCoefficients.
            Me.CoefficientsByClass.Add(vehicleClassName, New DefaultVehicleCoefficients(vehicleClassName))
            Select Case vehicleClassName
                Case Axis.CarPetrol, Axis.LgvPetrol
                    Me.CoefficientsByClass(vehicleClassName).CoefficientE = 0.5 * Me.MeanWeightByClass(vehicleClassName) / (lkm ^ 2 * uCet)
                Case Axis.CarDiesel, Axis.LgvDiesel, Axis.Ogv1, Axis.Ogv2, Axis.Psv
                    Me.CoefficientsByClass(vehicleClassName).CoefficientE = 0.5 * Me.MeanWeightByClass(vehicleClassName) / (lkm ^ 2 * uCdt)

            End Select
        Next

    End Sub

    Public Shared Function ForYear(year As Integer) As EmissionsModel
        Dim model As New EmissionsModel

        Dim dictionary = ProjectionPercentageTable.GetInstance(New Date(2010, 1, 1)).ProjectionPercentages
        ' Compounds A–D (not E) once for each year from 2010 up to the year before the one
        ' requested. Example: 2012 applies indices 0 and 1, so CarPetrol A becomes 0.964022581 ×
        ' 0.9791² ≈ 0.924. Years up to 2010 leave the defaults unchanged. Years after 2035 run
        ' past the 25-entry arrays and throw IndexOutOfRangeException.
        For y = 0 To year - 2010 - 1
            For Each coefficients In model.CoefficientsByClass.Values
                coefficients.CoefficientA *= (100 + dictionary(coefficients.ClassName)(y)) / 100
                coefficients.CoefficientB *= (100 + dictionary(coefficients.ClassName)(y)) / 100
                coefficients.CoefficientC *= (100 + dictionary(coefficients.ClassName)(y)) / 100
                coefficients.CoefficientD *= (100 + dictionary(coefficients.ClassName)(y)) / 100
            Next
        Next

        Return model
    End Function

End Class
Public Class VehicleClassCoefficients

    ''' <summary>
    ''' All five default to -1 until a constructor or EmissionsModel assigns them; only
    ''' EmissionsModel sets CoefficientE.
    ''' </summary>
    Public CoefficientA As Double = -1 'Constant part of the fuel consumption model in litres per hour
    Public CoefficientB As Double = -1
    Public CoefficientC As Double = -1
    Public CoefficientD As Double = -1
    Public CoefficientE As Double = -1

    Public ClassName As Axis

    ''' <summary>
    ''' litres per hour parabolic fuel consumption
    ''' </summary>
    ''' <param name="vehicleClass"></param>
    ''' <remarks></remarks>
    Public Sub New(vehicleClass As IEquationCoefficients)
        ' The class comes from the schema name, so it must be one of the seven accepted spellings.
        ' Raw A–D are scaled by 1e-2, 1e-4, 1e-7 and 1e-8 respectively.
        ClassName = VehicleClassConverter.ParseVehicleClass(vehicleClass.Schema.Name)
        CoefficientA = vehicleClass.CoefficientA.Value * Math.Pow(10, -2)
        CoefficientB = vehicleClass.CoefficientB.Value * Math.Pow(10, -4)
        CoefficientC = vehicleClass.CoefficientC.Value * Math.Pow(10, -7)
        CoefficientD = vehicleClass.CoefficientD.Value * Math.Pow(10, -8)
    End Sub
    ''' <summary>
    ''' Leaves every coefficient at -1 for a subclass or caller to fill.
    ''' </summary>
    Public Sub New(classNameIn As Axis)
        ClassName = classNameIn

    End Sub

End Class

''' <summary>
''' Supplies built-in A–D per class for the default model. E stays -1 here until EmissionsModel sets
''' it.
''' </summary>
Class DefaultVehicleCoefficients
    Inherits VehicleClassCoefficients

    Public Sub New(classNameIn As Axis)
        MyBase.New(classNameIn)
        Select Case ClassName
            Case Axis.CarPetrol
                CoefficientA = 0.964022581
                CoefficientB = 0.041448033
                CoefficientC = -0.0000454163
                CoefficientD = 0.00000201346
            Case Axis.CarDiesel
                CoefficientA = 0.437094041
                CoefficientB = 0.058616489
                CoefficientC = -0.00052488
                CoefficientD = 0.00000412709
            Case Axis.LgvPetrol
                CoefficientA = 1.556463336
                CoefficientB = 0.064253318
                CoefficientC = -0.000744481
                CoefficientD = 0.0000100552
            Case Axis.LgvDiesel
                CoefficientA = 1.045268333
                CoefficientB = 0.057901415
                CoefficientC = -0.000432895
                CoefficientD = 0.0000080252
            Case Axis.Ogv1
                CoefficientA = 1.477368474
                CoefficientB = 0.245615208
                CoefficientC = -0.003572413
                CoefficientD = 0.000030638
            Case Axis.Ogv2
                CoefficientA = 3.390702946
                CoefficientB = 0.394379054
                CoefficientC = -0.004642285
                CoefficientD = 0.0000359224
            Case Axis.Psv
                CoefficientA = 4.115603124
                CoefficientB = 0.306464813
                CoefficientC = -0.00420643
                CoefficientD = 0.0000365263
            Case Else
                Throw New NotImplementedException("unknown vehicle class name")
        End Select
    End Sub
End Class

''' <summary>
''' Default proportions of the different types of vehicles in the fleet.
''' </summary>
Class VehicleProportionsTable
    Private Shared _instance As VehicleProportionsTable

    Public ReadOnly Property Proportions As Dictionary(Of Axis, Double)
        Get
            Return _proportions
        End Get
    End Property

    ''' <summary>
    ''' Creates the instance on the first call and returns it on every later one; there is no
    ''' locking around creation.
    ''' </summary>
    Public Shared Function GetInstance() As VehicleProportionsTable
        If VehicleProportionsTable._instance Is Nothing Then
            VehicleProportionsTable._instance = New VehicleProportionsTable
        End If
        Return VehicleProportionsTable._instance
    End Function

    ''' <summary>
    ''' Field initialisers run before the constructor body, so these shares are set when it reads
    ''' them. The shares sum to 1 and each petrol/diesel pair sums to 1, so the seven proportions
    ''' also sum to 1. For example, car petrol is 0.816 × 0.5927 ≈ 0.484.
    ''' </summary>
    Private _proportions As New Dictionary(Of Axis, Double)
    Private _carShare As Double = 0.816
    Private _lgvShare As Double = 0.114
    Private _ogv1Share As Double = 0.028
    Private _ogv2Share As Double = 0.031
    Private _psvShare As Double = 0.011
    Private _carPetrolFraction As Double = 0.5927
    Private _carDieselFraction As Double = 0.4073
    Private _lgvPetrolFraction As Double = 0.0586
    Private _lgvDieselFraction As Double = 0.9414
    Protected Sub New()
        Me._proportions.Add(Axis.CarPetrol, Me._carShare * Me._carPetrolFraction)
        Me._proportions.Add(Axis.CarDiesel, Me._carShare * Me._carDieselFraction)
        Me._proportions.Add(Axis.LgvPetrol, Me._lgvShare * Me._lgvPetrolFraction)
        Me._proportions.Add(Axis.LgvDiesel, Me._lgvShare * Me._lgvDieselFraction)
        Me._proportions.Add(Axis.Ogv1, Me._ogv1Share)
        Me._proportions.Add(Axis.Ogv2, Me._ogv2Share)
        Me._proportions.Add(Axis.Psv, Me._psvShare)

    End Sub

End Class

''' <summary>
''' Vehicle class projection percentages per year
''' from year 2010 to 2035
''' </summary>
Class ProjectionPercentageTable

    Public ReadOnly Property ProjectionPercentages As Dictionary(Of Axis, Double())
        Get
            Return Me._projectionPercentages
        End Get
    End Property
    Private Shared _instance As ProjectionPercentageTable

    ''' <summary>
    ''' One array per class holds 25 yearly percentage changes, with index 0 for 2010, which ForYear
    ''' applies as factors (100 + p) / 100. The OGV and PSV arrays are all zeros, giving a factor of
    ''' 1.
    ''' </summary>
    Private _projectionPercentages As New Dictionary(Of Axis, Double())
    Protected Sub New()

        _projectionPercentages.Add(Axis.CarPetrol, New Double() {-2.09, -2.09, -2.09, -2.09, -2.09, -3.72, -3.72, -3.72, -3.72, -3.72, -3.63, -3.63, -3.63, -3.63, -3.63, -2.1, -2.1, -2.1, -2.1, -2.1, -0.74, -0.74, -0.74, -0.74, -0.74})

        _projectionPercentages.Add(Axis.CarDiesel, New Double() {-1.71, -1.71, -1.71, -1.71, -1.71, -2.22, -2.22, -2.22, -2.22, -2.22, -2.62, -2.62, -2.62, -2.62, -2.62, -2.1, -2.1, -2.1, -2.1, -2.1, -0.96, -0.96, -0.96, -0.96, -0.96})
        _projectionPercentages.Add(Axis.LgvPetrol, New Double() {-0.66, -0.66, -0.66, -0.66, -0.66, -1.38, -1.38, -1.38, -1.38, -1.38, -3.07, -3.07, -3.07, -3.07, -3.07, -2.95, -2.95, -2.95, -2.95, -2.95, -0.86, -0.86, -0.86, -0.86, -0.86})
        _projectionPercentages.Add(Axis.LgvDiesel, New Double() {-2.07, -2.07, -2.07, -2.07, -2.07, -2.34, -2.34, -2.34, -2.34, -2.34, -2.19, -2.19, -2.19, -2.19, -2.19, -1.3, -1.3, -1.3, -1.3, -1.3, -0.57, -0.57, -0.57, -0.57, -0.57})
        _projectionPercentages.Add(Axis.Ogv1, New Double(24) {})
        _projectionPercentages.Add(Axis.Ogv2, New Double(24) {})
        _projectionPercentages.Add(Axis.Psv, New Double(24) {})

    End Sub

    ''' <summary>
    ''' baseDate is not read; every call returns the same instance.
    ''' </summary>
    Public Shared Function GetInstance(baseDate As Date) As ProjectionPercentageTable
        If _instance Is Nothing Then
            _instance = New ProjectionPercentageTable
        End If
        Return _instance
    End Function


End Class
End Namespace
