' Seeds the network's fuel consumption options with a default parameter set when the file has
' none. A new FuelParameters node is created, attached and given a translated description. Each of
' its vehicle classes is then filled with coefficients from a base-year emissions model, each
' scaled by a fixed power of ten. When at least one parameter set already exists nothing is
' changed, so calling it again leaves existing data untouched.
Imports System.Runtime.InteropServices
Imports TRANSYT.DataFileNS
Imports TransytResults
Imports VehicleEmissions
Imports Utilities
Imports TRANSYTDataModel

Namespace Transyt.CycleTiming
Friend Class FuelConsumptionDefaults

#Region "Public Shared Methods"


    Public Shared Sub ApplyFuelDefaults(ByVal dataFile As DataFileTransyt)

        Dim fuelOptions As FuelConsumptionOptions = dataFile.TransytData.Network.NetworkOptions.FuelConsumption
        If fuelOptions.FuelParameterss.Count = 0 Then
            Dim newParameters As FuelParameters = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of FuelParameters)(dataFile, fuelOptions, True, False)
            newParameters.Description.Value = Localisation.Translator.Translate("Year 2010 base figures (WebTAG, October 2013)")

            'Fill in base values for this fuel consumption model
            Dim baseValueModels As EmissionsModel = EmissionsModel.ForYear(2010)

            For Each vehicleClass As IEquationCoefficients In newParameters.getVehicleTypes

                ' The class is found by parsing the coefficient node's schema name into an axis,
                ' which indexes the base model. Coefficients A to E are passed exponents of -2,
                ' -4, -7, -8 and -8 respectively.
                Dim vehicleAxis As Axis = VehicleClassConverter.ParseVehicleClass(vehicleClass.Schema.Name)
                Dim valueFromBaseModel As VehicleClassCoefficients = baseValueModels.CoefficientsByClass(vehicleAxis)
                vehicleClass.CoefficientA.Value = VehicleClassConverter.ScaleByPowerOfTen(valueFromBaseModel.CoefficientA, -2)
                vehicleClass.CoefficientB.Value = VehicleClassConverter.ScaleByPowerOfTen(valueFromBaseModel.CoefficientB, -4)
                vehicleClass.CoefficientC.Value = VehicleClassConverter.ScaleByPowerOfTen(valueFromBaseModel.CoefficientC, -7)
                vehicleClass.CoefficientD.Value = VehicleClassConverter.ScaleByPowerOfTen(valueFromBaseModel.CoefficientD, -8)
                vehicleClass.CoefficientE.Value = VehicleClassConverter.ScaleByPowerOfTen(valueFromBaseModel.CoefficientE, -8)

            Next
        End If


    End Sub

#End Region

End Class
End Namespace
