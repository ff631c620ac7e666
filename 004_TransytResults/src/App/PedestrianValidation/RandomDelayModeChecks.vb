' Checks the random delay mode against other network data. Only the Classic mode, shown to the
' user as Simplified (TRANSYT 12), has rules. It gives an error when more than one time segment is
' modelled, and a warning when any link or traffic stream has a non-zero initial queue. Improved
' mode needs no checks. Any other enumeration value throws an exception instead of adding an
' issue.
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults
Imports TransytResults
Imports MeasureModel

Namespace App.PedestrianValidation
    Friend Class RandomDelayModeChecks

#Region "Shared Functions"

        Public Shared Sub ReportRandomDelayMode(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt)

            ' MSG-ML-36 - RANDOM_DELAY_MODE

            Dim randomDelayModeValue As RandomDelayModeSetting.RandomDelayMode = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Value

            Select Case randomDelayModeValue
                Case RandomDelayModeSetting.RandomDelayMode.Classic
                    ' One time segment passes. For example, two segments add the error, which is
                    ' attached to the parent of the random delay mode setting.
                    If dataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value > 1 Then
                        listOfFailures.AddIssue(dataFileTransyt, ViewMode.Error2, Localisation.Translator.Translate("Traffic Options"), Localisation.Translator.Translate("Simplified (TRANSYT 12) Random Delay Mode is not supported with multiple time segments."), "Traffic Options", dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Parent)
                    End If

                    ' The links only set a flag instead of adding an issue each. This gives at
                    ' most one warning, however many links or streams hold queues. Each loop still
                    ' visits every item after the flag is set.
                    Dim hasNonZeroLinkInitialQueues As Boolean = False

                    For Each networkLink As Link In dataFileTransyt.TransytData.Network.Links.Links

                        'check for non-zero link initial queues
                        Dim initialQueue As Occupancy = networkLink.Modelling.Advanced.InitialQueue.Value
                        If initialQueue.value > 0.0 Then
                            hasNonZeroLinkInitialQueues = True
                        End If
                    Next

                    Dim hasNonZeroStreamSegmentInitialQueues As Boolean = False

                    ' Traffic streams are held under arms, so both levels are walked. The stream
                    ' flag is kept apart from the link flag, but the two are only ever combined.
                    For Each armItem In dataFileTransyt.TransytData.Network.Arms.Arms
                        For Each stream In armItem.TrafficStreams.TrafficStreams

                            'check for non-zero traffic stream initial queues
                            Dim initialQueue As Occupancy = stream.Modelling.Advanced.InitialQueue.Value
                            If initialQueue.value > 0.0 Then
                                hasNonZeroStreamSegmentInitialQueues = True
                            End If
                        Next
                    Next

                    ' Both operands are plain Booleans, so the non-short-circuit Or gives the same
                    ' result as OrElse. A queue of exactly 0.0 anywhere does not count.
                    If hasNonZeroLinkInitialQueues Or hasNonZeroStreamSegmentInitialQueues Then
                        listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, Localisation.Translator.Translate("Traffic Options"), Localisation.Translator.Translate("All initial queue lengths will be ignored because Random Delay Mode is set to Simplified (TRANSYT 12)."), "Traffic Options", dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Parent)
                    End If
                Case RandomDelayModeSetting.RandomDelayMode.Improved
                    'no checks to perform
                Case Else
                    ' An unknown mode throws instead of passing silently. Any new mode value needs
                    ' its own Case here, or validating a file that uses it will raise this
                    ' exception.
                    Throw New Exception(String.Format(Localisation.Translator.Translate("Unrecognised enumeration value: Random Delay Mode = {0}"), RandomDelayModeSetting.RandomDelayModeToText(dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Value)))
            End Select

        End Sub

#End Region


    End Class
End Namespace
