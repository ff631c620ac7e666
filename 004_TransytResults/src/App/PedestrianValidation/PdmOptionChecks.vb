' Compares a traffic-model option stored in the data file with a user preference held in global
' settings, and adds a warning when the two differ.
Namespace App.PedestrianValidation

Friend Class PdmOptionChecks

    ''' <summary>
    ''' Warns when the file's UseChileanPDM option and the EnableChileanPdmOption user preference
    ''' disagree, in either direction. When they agree, nothing is added. Both warnings are attached
    ''' to TrafficOptions.
    ''' </summary>
    Public Shared Sub ValidatePdmOptions(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt)
        ' Not binds tighter than And in Visual Basic, so this reads UseChileanPDM And (Not
        ' preference); And evaluates both sides, which here only means both values are read.
        If dataFile.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.Value And Not AppGlobals.GlobalSettings.settings.EnableChileanPdmOption Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, String.Format(Localisation.Translator.Translate("Traffic Model"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Triangular PDM option is enabled for this file but Triangular PDM user preference is not set"), New Object(-1) {}), "", dataFile.TransytData.Network.NetworkOptions.TrafficOptions)
        End If

        ' This reads (Not UseChileanPDM) And preference; at most one of the two conditions can
        ' hold, so at most one warning is added.
        If Not dataFile.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.Value And AppGlobals.GlobalSettings.settings.EnableChileanPdmOption Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, String.Format(Localisation.Translator.Translate("Traffic Model"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Triangular PDM user preference is set but Triangular PDM option is not enabled for this file"), New Object(-1) {}), "", dataFile.TransytData.Network.NetworkOptions.TrafficOptions)
        End If
    End Sub

End Class

End Namespace
