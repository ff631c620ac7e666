Imports Core
Imports Localisation
Imports TRANSYT.DataFileNS
Imports Utilities
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks the road user (vehicle) classes of the fuel consumption model: while fuel consumption
''' is enabled, the class proportions must add up to the whole (1, or 100 when given in percent).
''' </summary>
Public Class UserClassValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        If Not dataFile.TransytData.Options.ModelAndResults.EnableFuelConsumption.Value Then Return

        Dim fuelConsumption As IModelObject = dataFile.TransytData.Network.NetworkOptions.FuelConsumption
        Dim total As Double = 0
        Dim whole As Double = 1
        Dim count As Integer = 0
        For Each value As IXmlTextSerializable In DataModelUtilities.UtilDataModelExploring.GetValueProperties(fuelConsumption)
            If value Is Nothing OrElse Not value.Schema.Name.Contains("Proportion") OrElse Not TypeOf value Is DataTypes.DoubleField Then Continue For
            total += DirectCast(value, DataTypes.DoubleField).Value
            If value.Schema.NumberMaxPresent AndAlso value.Schema.NumberMax > 1 Then whole = 100
            count += 1
        Next

        If count > 0 AndAlso Math.Abs(total - whole) > 0.001 * whole Then
            errors.AddIssue(dataFile, ViewMode.Warning, Translator.Translate("Fuel Consumption"),
                            String.Format(Translator.Translate("The vehicle class proportions add up to {0}, not {1}."), total, whole),
                            "", fuelConsumption)
        End If
    End Sub

End Class
End Namespace
