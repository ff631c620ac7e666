' Reports an error when the network's total modelled period is greater than the maximum its schema
' allows. The issue is attached to the parent of the period node, so it points at the section that
' holds the Network Timings data.
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults
Imports DataTypes

Namespace App.PedestrianValidation

    ''' <summary>
    ''' Validates TRANSYT Network Timings rules.
    ''' </summary>
    Friend Class NetworkTimingsChecks
#Region "Shared Functions"
        Public Shared Sub ReportNetworkTimings(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt)
            ' MSG-4001 Network Timings - Total Modelled Period
            Dim modelledTimePeriod As IntNode = dataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.ModelledTimePeriod
            ' The test is strictly greater, so a period equal to the schema maximum passes. The
            ' maximum is shown through CInt, so the message displays it as a whole number.
            If modelledTimePeriod.Value > modelledTimePeriod.Schema.NumberMax Then
                listOfFailures.AddIssue(dataFileTransyt, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Network Timings")), String.Format(Localisation.Translator.Translate("Total Modelled Period is too long, (Max: {0} Currently: {1})"), CInt(modelledTimePeriod.Schema.NumberMax), modelledTimePeriod.Value), "", modelledTimePeriod.Parent)
            End If
        End Sub
#End Region


    End Class
End Namespace
