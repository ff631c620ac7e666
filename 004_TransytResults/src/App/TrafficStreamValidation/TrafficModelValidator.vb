' Decides how a data-editor field is shown according to the network's traffic model.
' ApplyTrafficModelRules reads the model from the data file's traffic options twice. Outside
' VISSIM and AIMSUN modes it locks fields that sit under link-source or Aimsun settings nodes.
' Inside those modes it locks the ID fields of controller streams and links, and it withdraws a
' long set of fields chosen by schema name, parent schema name or ancestor type; withdrawn fields
' are locked and labelled with the mode name instead of their value. The caller's display state is
' changed and returned, and no rule here makes anything editable, so an earlier read-only setting
' always survives.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports DataEditorFields
Imports Utilities
Imports TransytResults

Namespace App.TrafficStreamValidation
    Class TrafficModelValidator
        ''' <summary>
        ''' Every rule reads item.Parent and its Schema, so the item must have a parent. The
        ''' ancestor searches start from that parent rather than from the item itself.
        ''' </summary>
        Shared Function ApplyTrafficModelRules(ByVal dataFile As DataFileTransyt, ByVal item As IXmlTextSerializable, ByVal displayState As FieldDisplayState) As FieldDisplayState
            ' Every traffic model other than VISSIM and AIMSUN falls to Case Else. There, fields
            ' anywhere beneath a LinkSourceNode or an AimsunSettings node become read-only but
            ' keep showing their values.
            Select Case dataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value
                Case MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM, MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN

                Case Else
                    If DataModelUtilities.UtilDataModel.FindAncestorByType(Of LinkSourceNode)(item.Parent) IsNot Nothing Then
                        displayState.MakeReadOnly()
                    End If
                    If DataModelUtilities.UtilDataModel.FindAncestorByType(Of AimsunSettings)(item.Parent) IsNot Nothing Then
                        displayState.MakeReadOnly()
                    End If
            End Select

            Select Case dataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value
                Case MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM, MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN
                    ' isAvailable starts True, and each later check can only clear it. The checks
                    ' are independent, so a field matched by several of them is simply withdrawn
                    ' once.
                    Dim isAvailable As Boolean = True

                    ' Both operands of And are evaluated, so item.Parent is read even when the
                    ' name is not ID. ID fields under ControllerStream stay visible with their
                    ' value, only locked.
                    If item.Schema.Name = "ID" And item.Parent.Schema.Name = "ControllerStream" Then
                        displayState.MakeReadOnly()
                    End If

                    ' An ID under Link is locked here and then also fails the Link rule below,
                    ' because ID is not Name, so it ends up showing the mode label as well.
                    If item.Schema.Name = "ID" And item.Parent.Schema.Name = "Link" Then
                        displayState.MakeReadOnly()
                    End If

                    If item.Schema.Name = "DOSThreshold" Then isAvailable = False
                    If item.Schema.Name = "FlowScalingFactor" Then isAvailable = False
                    If item.Schema.Name = "CruiseScalingFactor" Then isAvailable = False
                    If item.Schema.Name = "CruiseTimesOrSpeeds" Then isAvailable = False
                    If item.Schema.Name = "UseLinkStopWeightings" Then isAvailable = False
                    If item.Schema.Name = "UseLinkDelayWeightings" Then isAvailable = False
                    If item.Schema.Name = "ExcludePedestrianLinks" Then isAvailable = False
                    If item.Schema.Name = "RandomDelayMode" Then isAvailable = False
                    ' Resolution is withdrawn only under NetworkTimings. Resolution fields under
                    ' any other parent stay available.
                    If item.Schema.Name = "Resolution" And item.Parent.Schema.Name = "NetworkTimings" Then isAvailable = False
                    If item.Schema.Name = "NumberOfSteps" Then isAvailable = False
                    If item.Schema.Name = "EqualLengthMultipleCycling" Then isAvailable = False
                    If item.Schema.Name = "StartDisplacement" Then isAvailable = False
                    If item.Schema.Name = "EndDisplacement" Then isAvailable = False
                    If item.Schema.Name = "PhaseMinimumBrokenPenalty" Then isAvailable = False
                    If item.Schema.Name = "PhaseMaximumBrokenPenalty" Then isAvailable = False
                    If item.Schema.Name = "IntergreenBrokenPenalty" Then isAvailable = False
                    If item.Schema.Name = "TypeOfVehicleInService" Then isAvailable = False
                    If item.Schema.Name = "TypeOfRandomParameter" Then isAvailable = False
                    ' Every child of BusParameters or TramParameters is withdrawn, whatever its
                    ' own name.
                    If item.Parent.Schema.Name = "BusParameters" Then isAvailable = False
                    If item.Parent.Schema.Name = "TramParameters" Then isAvailable = False

                    If item.Schema.Name = "RelativeStartDisplacement" Then isAvailable = False
                    If item.Schema.Name = "RelativeEndDisplacement" Then isAvailable = False
                    ' Fuel-consumption settings are withdrawn at any depth, because the ancestor
                    ' search walks upward instead of matching only the immediate parent.
                    If DataModelUtilities.UtilDataModel.FindAncestorByType(Of FuelConsumptionOptions)(item.Parent) IsNot Nothing Then isAvailable = False


                    ' Under Link or TrafficStream only the Name field stays available;
                    ' Description, like every other name, fails the first test and is withdrawn.
                    ' For example, in AIMSUN mode a Link's Name stays editable while its other
                    ' fields show the mode label.
                    If item.Parent.Schema.Name = "Link" Or item.Parent.Schema.Name = "TrafficStream" Then
                        If item.Schema.Name <> "Name" Or item.Schema.Name = "Description" Then isAvailable = False

                    ElseIf item.Parent.Schema.Name = "Lanes" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "PathSegments" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "PathSegmentsFeeder" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "ODData" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "Sources" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "Flares" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "Modelling" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "Flows" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "Flare" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "GiveWayData" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "Economics" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "Advanced" Then

                        ' Under Advanced only OptimisationType stays available, and all its
                        ' siblings are withdrawn.
                        If item.Schema.Name <> "OptimisationType" Then isAvailable = False
                    ElseIf item.Parent.Schema.Name = "Signals" Then
                        isAvailable = False
                    ElseIf item.Parent.Schema.Name = "Entry" Then
                        isAvailable = False
                    End If

                    If item.Parent.Schema.Name = "StopsAndDelays" Then isAvailable = False

                    If item.Parent.Schema.Name = "QueuesAndBlocking" Then isAvailable = False

                    If item.Parent.Schema.Name = "JourneyTimes" Then isAvailable = False

                    If item.Parent.Schema.Name = "VehicleSummary" Then isAvailable = False

                    If item.Parent.Schema.Name = "FlowsAndSignals" Then isAvailable = False

                    If item.Parent.Schema.Name = "Flare" Then isAvailable = False

                    ' Only these seven network result fields are withdrawn. Any other field under
                    ' NetworkResults keeps its value.
                    If item.Parent.Schema.Name = "NetworkResults" Then
                        If item.Schema.Name = "ModellingStartTime" Then isAvailable = False
                        If item.Schema.Name = "HighestDOS" Then isAvailable = False
                        If item.Schema.Name = "LinkWithHighestDOS" Then isAvailable = False
                        If item.Schema.Name = "TotalNetworkDelay" Then isAvailable = False
                        If item.Schema.Name = "NumberOfOversaturatedLinks" Then isAvailable = False
                        If item.Schema.Name = "PercentageOfOversaturatedLinks" Then isAvailable = False
                        If item.Schema.Name = "NetworkWithinCapacity" Then isAvailable = False
                    End If


                    If Not isAvailable Then
                        displayState.MakeReadOnly()
                        ' The label is the translated pattern filled with the traffic model
                        ' enumeration value. In VISSIM mode the untranslated pattern gives
                        ' "[VISSIM MODE]".
                        displayState.OverrideText = String.Format(Localisation.Translator.Translate("[{0} MODE]"), dataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value)
                    End If
            End Select

            Return displayState
        End Function


    End Class
End Namespace
