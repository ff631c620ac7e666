' Checks a link for conditions that CTM handles poorly or cannot handle. ValidateLink checks flare
' storage, whether the length fits a whole number of cells, pinch length, equal lengths across
' shared links, stationary buses and trams at sources, and cell saturation flow. Cell length is
' derived from the fastest source speed over one time step. Overloaded helpers find that speed for
' either a link or a traffic stream.
Imports TRANSYTDataModel.TRANSYTData
Imports FrameworkModelUnits
Imports Core
Imports Cpdm.Units
Imports ValidationResults
Imports DataEditorFields
Imports Utilities

Namespace TRANSYT.FileValidation.Validators
Public Class ValidatorModelCTM
#Region "Shared Helper Functions"
    ''' <summary>
    ''' Dispatches on the runtime type, so callers holding only an IModelObject reach the right
    ''' overload. Any type other than Link or TrafficStream throws NotImplementedException.
    ''' </summary>
    Private Shared Function getVehicularXnodeMaxSpeed(ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal section As IModelObject) As Speed
        If TypeOf (section) Is Link Then
            Return getVehicularXnodeMaxSpeed(dataFileTransyt, DirectCast(section, Link))
        ElseIf TypeOf (section) Is TrafficStream Then
            Return getVehicularXnodeMaxSpeed(dataFileTransyt, DirectCast(section, TrafficStream))
        Else
            Throw New NotImplementedException("Unknown Type")
        End If
    End Function

    ''' <summary>
    ''' Returns the highest speed among the link's sources. Trams and buses count by their
    ''' free-running speed; all other traffic types count by cruise speed. A Nothing Sources
    ''' collection throws ArgumentException instead of returning a speed.
    ''' </summary>
    Private Shared Function getVehicularXnodeMaxSpeed(ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal linkItem As Link) As Speed
        If (linkItem.Sources Is Nothing) Then
            Throw New System.ArgumentException("Xnode does not have a Sources collection")
        End If
        Dim maxSpeed As Speed
        ' With no sources, the entry alone decides the speed, using the same tram and bus rule.
        If linkItem.Sources.Sources.Count = 0 Then
            'Check entry source
            Dim sourceTrafficType As MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType
            sourceTrafficType = linkItem.Sources.Entry.SourceTrafficType.Value
            Select Case sourceTrafficType
                Case MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams, MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                    maxSpeed = linkItem.Sources.Entry.FreeRunningSpeed.Value
                Case Else
                    maxSpeed = linkItem.Sources.Entry.CruiseSpeed.Value
            End Select
        Else
            ' When sources exist, the maximum starts at zero, so the entry is ignored and the
            ' result comes from the sources alone. For example, sources at 30 and 48 kph give 48
            ' kph.
            maxSpeed = New Speed(0.0, SpeedUnit.KilometresPerHour)
        End If

        For Each Source As LinkSourcesSource In linkItem.Sources.Sources
            Dim sourceMaxSpeed As Speed
            sourceMaxSpeed = Source.CruiseSpeed.Value
            Dim sourceTrafficType As MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType
            sourceTrafficType = Source.SourceTrafficType.Value
            Select Case sourceTrafficType
                Case MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams, MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                    sourceMaxSpeed = Source.FreeRunningSpeed.Value
            End Select

            ' Replacement happens only on a strictly higher speed, so among equal speeds the first
            ' source's value stays.
            If sourceMaxSpeed > maxSpeed Then
                maxSpeed = sourceMaxSpeed
            End If
        Next

        Return maxSpeed
    End Function

    ''' <summary>
    ''' Works like the link version, but streams always use the normal cruise speed, with no tram or
    ''' bus case.
    ''' </summary>
    Private Shared Function getVehicularXnodeMaxSpeed(ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal stream As TrafficStream) As Speed
        If (stream.Sources Is Nothing) Then
            Throw New System.ArgumentException("Xnode does not have a Sources collection")
        End If
        Dim maxSpeed As Speed
        If stream.Sources.Sources.Count = 0 Then
            'Check entry source
            maxSpeed = stream.Sources.Entry.NormalCruiseSpeed.Value
        Else
            maxSpeed = New Speed(0.0, SpeedUnit.KilometresPerHour)
        End If

        For Each Source As TrafficStreamSourcesSource In stream.Sources.Sources
            Dim sourceMaxSpeed As Speed
            sourceMaxSpeed = Source.NormalCruiseSpeed.Value
            If sourceMaxSpeed > maxSpeed Then
                maxSpeed = sourceMaxSpeed
            End If
        Next

        Return maxSpeed
    End Function

    ''' <summary>
    ''' Warns when CTM's rounding to whole cells changes the modelled length by more than 20
    ''' percent. The length is compared with floor(L / cell) cells and with one more cell, and the
    ''' nearer of the two is taken. The signed percentage appears in the message, with the section
    ''' as the issue target.
    ''' </summary>
    Private Shared Sub checkForWholeNumberCells(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal section As IModelObject, ByVal dataModelName As String, ByVal length As UnitDistance, ByVal resolution As Double)

        ' Outline of function:
        ' If ratio of adjusted length to nearest whole number of cells is greater than 20%, constitutes a warning
        ' Adjusted length forms part of warning message

        Dim L As Double = length.metre
        ' resolution is the reciprocal of the network Resolution value (taken in ValidateLink),
        ' and 0.2777… converts kph to metres per second. VCTM is therefore the distance covered in
        ' one step, for example 0.5 × 48 kph × 0.2778 ≈ 6.67 m.
        Dim VCTM As Double = resolution * getVehicularXnodeMaxSpeed(dataFileTransyt, section).kph * 0.2777777777777778

        ' Clamping to 1 means a link shorter than one cell still counts as one cell. For example,
        ' L = 4 m with 6.67 m cells gives 1 cell, not 0.
        Dim cellCount As Double = Math.Floor(L / VCTM)
        ' Prevent cell counts less than 1
        cellCount = Math.Max(cellCount, 1)

        Dim errorL1 As Double, errorL2 As Double
        ' Because the count is floored, errorL1 is zero or negative unless the clamp raised the
        ' count above L / VCTM. errorL2 is always positive.
        errorL1 = cellCount * VCTM - L
        errorL2 = (cellCount + 1) * VCTM - L

        Dim errorSign As Double = 1
        Dim errorMag As Double

        ' The magnitude is the smaller gap, that is, the distance from L to the nearest whole-cell
        ' length.
        errorMag = {Math.Abs(errorL2), Math.Abs(errorL1)}.Min
        ' A positive sum means L is nearer the lower count. Multiplying by errorL1's usually
        ' negative sign then gives −1, meaning shortened; otherwise the result is +1, meaning
        ' lengthened. For example, with VCTM 6.67 and L 9: errorL1 = −2.33 and errorL2 = 4.33, so
        ' the sign is −1.
        errorSign = Math.Sign(errorL1 + errorL2) * Math.Sign(errorL1)

        Dim ratio As Double = errorMag / L

        ' Continuing the example, 2.33 / 9 ≈ 0.26 exceeds 0.2, so the warning reports the length
        ' adjusted by −26 %. A ratio of exactly 0.2 passes.
        If Math.Abs(ratio) > 0.2 Then
            ' MSG-22021 Model CTM - Invalid Whole cell number
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("{0} Data"), section.Schema.DisplayName), String.Format(Localisation.Translator.Translate("{0}: CTM uses a whole number of cells. CTM is using the length adjusted by {1:P0}."), dataModelName, ratio * errorSign), "", section)
        End If
    End Sub

    ''' <summary>
    ''' Runs the CTM checks on one link in a fixed order. A zero cell saturation flow returns at
    ''' once, but it comes last, so only the low-flow warning after it is skipped.
    ''' </summary>
    Public Shared Sub ValidateLink(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal linkItem As Link)

        Dim flares As TransytResults.LinkFlaresCollection = linkItem.Flares
        ' Each flare with effective storage above 2 adds its own error, attached to the flare; a
        ' storage of exactly 2 passes.
        For Each flare As LinkFlaresFlare In flares.Flares
            ' MSG-22020 Model CTM - Multiple lanes on link
            If flare.EffectiveStorage.Value.value > 2 Then
                listOfFailures.AddIssue(dataFileTransyt, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link Data")), String.Format(Localisation.Translator.Translate("Link {0} CTM Model only supports quick flares with a storage upto 2."), linkItem.UniqueID.Value), "", flare)
            End If
        Next

        ' Check for the whole number of cells for the link
        Dim resolution As Double = 1.0 / dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.Resolution.Value
        ' The message names the link by the heading that the presentation rules build for it.
        checkForWholeNumberCells(listOfFailures, dataFileTransyt, linkItem, PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFileTransyt, linkItem).Heading, linkItem.Length.Value, resolution)

        Dim vehicularXnodeMaxSpeed As Speed
        If linkItem.Sources.Sources.Count > 0 Then
            ' This speed uses cruise speeds only, with no free-running substitution for trams and
            ' buses, unlike getVehicularXnodeMaxSpeed.
            vehicularXnodeMaxSpeed = New Speed((From source In linkItem.Sources.Sources Select source.CruiseSpeed.Value.kph).Max, SpeedUnit.KilometresPerHour)
        Else
            vehicularXnodeMaxSpeed = linkItem.Sources.Entry.CruiseSpeed.Value
        End If

        Dim VCTM_ms As Double = vehicularXnodeMaxSpeed.mps
        ' DO NOT CHECK SPEED-TO-FLOW RATIO FOR PINCH
        Dim L As UnitDistance = linkItem.Length.Value
        ' A link longer than 200 m gets a warning recommending PDM.
        checkForPinchLink(listOfFailures, dataFileTransyt, L, linkItem)
        ' Only a link with no major link compares lengths against its minor links. The error names
        ' this link but is attached to each minor link whose length differs from its own.
        If linkItem.MajorLinkObj Is Nothing Then
            For Each minorLink As Link In linkItem.MinorLinkObj
                ' MSG-22014 Model CTM - Variable link length
                If minorLink.Length.Value <> L Then
                    listOfFailures.AddIssue(dataFileTransyt, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link Data")), String.Format(Localisation.Translator.Translate("Link {0} CTM Model requires all shared links to be the same length."), linkItem.UniqueID.Value), "", minorLink)
                End If
            Next
        End If

        ' Mirrors the speed rule: when sources exist the entry is not examined, otherwise only the
        ' entry is. Only buses and trams with a stationary time above zero warn; other traffic
        ' types pass.
        Dim vehicularSources As LinkSources = linkItem.Sources
        'if no sources defined, check the Entry
        If vehicularSources.Sources.Count = 0 Then
            Select Case vehicularSources.Entry.SourceTrafficType.Value
                Case MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                    ' Q7 ignore buses (at source)
                    If vehicularSources.Entry.StationaryTime.Value > 0 Then
                        ' MSG-22009 Model CTM - Stationary Time
                        listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("Entry Source")), String.Format(Localisation.Translator.Translate("CTM Model does not model slow buses. (Recommend PDM)")), "", vehicularSources.Entry)
                    End If
                Case MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                    If vehicularSources.Entry.StationaryTime.Value > 0 Then
                        ' MSG-22009 Model CTM - Stationary Time
                        listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("Entry Source")), String.Format(Localisation.Translator.Translate("CTM Model does not model slow trams. (Recommend PDM)")), "", vehicularSources.Entry)
                    End If
            End Select
        Else
            For Each Source As LinkSourcesSource In linkItem.Sources.Sources
                Select Case Source.SourceTrafficType.Value
                    Case MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                        ' Q7 ignore buses (at source)
                        If Source.StationaryTime.Value > 0 Then
                            ' MSG-22009 Model CTM - Stationary Time
                            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("Source")), String.Format(Localisation.Translator.Translate("CTM Model does not model slow buses. (Recommend PDM)")), "", Source)
                        End If
                    Case MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                        If Source.StationaryTime.Value > 0 Then
                            ' MSG-22009 Model CTM - Stationary Time
                            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("Source")), String.Format(Localisation.Translator.Translate("CTM Model does not model slow trams. (Recommend PDM)")), "", Source)
                        End If
                End Select
            Next
        End If

        ' A zero cell saturation flow is an error, and the method returns so the same link does
        ' not also get the low-flow warning.
        Dim saturationFlow As Flow.UnitFlowPCU = linkItem.CellSaturationFlow.Value
        If saturationFlow.hour = 0 Then
            'TR-9394: Prevent zero Cell Saturation Flow values - they cause CTM lockups
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link")), String.Format(Localisation.Translator.Translate("Link {0}  has a 0 Cell Saturation Flow so will cause a lockup."), linkItem.UniqueID.Value, saturationFlow.hour), "", linkItem)
            Exit Sub
        End If

        ' Flows above zero and below 100 pcu/hr warn; for example, 50 warns and 100 does not.
        If saturationFlow.hour < 100 Then
            ' MSG-22039 Model PDM - Very low cell saturation flow
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("Traffic Stream")), String.Format(Localisation.Translator.Translate("Link {0} has a very low cell saturation flow of only {1} pcu/hr."), linkItem.UniqueID.Value, saturationFlow.hour), "", linkItem)
        End If


    End Sub

    ''' <summary>
    ''' The threshold is strictly over 200 m. The message names the link by its ancestor display
    ''' path.
    ''' </summary>
    Private Shared Sub checkForPinchLink(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal length As UnitDistance, ByVal linkItem As Link)

        'pinch link
        If (length.metre > 200) Then
            ' MSG-22016 Model CTM - Pinch length
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("{0} Data"), linkItem.Schema.DisplayName), String.Format(Localisation.Translator.Translate("{0} is over {1}m. Recommend the use of PDM to model platooning effects."), DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFileTransyt, linkItem, True, True), 200.ToString), "", linkItem)
        End If

    End Sub

    ''' <summary>
    ''' Performs the same 200 m check as checkForPinchLink, applied to a traffic stream.
    ''' </summary>
    Private Shared Sub checkForPinchStream(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal length As UnitDistance, ByVal stream As TrafficStream)

        'pinch link
        If (length.metre > 200) Then
            ' MSG-22016 Model CTM - Pinch length
            listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("{0} Data"), stream.Schema.DisplayName), String.Format(Localisation.Translator.Translate("{0} is over {1}m. Recommend the use of PDM to model platooning effects."), DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFileTransyt, stream, True, True), 200.ToString), "", stream)
        End If

    End Sub

#End Region

End Class
End Namespace
