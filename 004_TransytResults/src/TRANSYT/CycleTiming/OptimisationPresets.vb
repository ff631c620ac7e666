' Prepares the network's optimisation settings before a run. First it derives, for each controller
' stream, an optimisation level (none, offsets only or full) and an auto-redistribute flag from
' the network switches and the optimisation order list. Then it fills the hill-climb increment and
' profile accuracy lists from a fixed preset, chosen by the network optimisation level and, for
' the offsets-only and full levels, by the optimisation type. Both steps overwrite stored values
' in the data file in place. The Custom level keeps the user's lists as they are.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults

Namespace Transyt.CycleTiming
Friend Class OptimisationPresets

    Public Shared Sub ApplyOptimisationPresets(ByVal dataFileTransyt As DataFileTransyt)

        ' The per-stream step reads the network optimisation level but does not change it, so the
        ' stream levels come out the same whether it runs before or after the presets.
        TransitionControllerStreamsX64(dataFileTransyt)

        Dim networkOptions As NetworkOptionsSection = dataFileTransyt.TransytData.Network.NetworkOptions
        ' In every preset below, the accuracy list gets the same number of entries as the
        ' increments list in force for that case: 5 and 5 for the quicker type at offsets-only
        ' level, 7 and 7 for the other offsets-only types, 6 and 6 or 8 and 8 at full level, and
        ' 13 and 13 at enhanced level.
        Select Case networkOptions.OptimisationOptions.OptimisationLevel.Value
            Case OptimisationLevelSetting.OptimisationLevel.OffsetsOnly
                ' This general list is kept for every type except the quicker hill climb, which
                ' replaces it below. If the type matches none of the cases, only this list changes
                ' and the stored accuracy list stays as it was.
                networkOptions.OptimisationOptions.Advanced.HillClimbIncrements.ValueCsv = New List(Of String) From {"15", "40", "15", "40", "15", "1", "1"}
                Select Case networkOptions.OptimisationOptions.Advanced.OptimisationType.Value
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.QuickerHillClimb
                        networkOptions.OptimisationOptions.Advanced.HillClimbIncrements.ValueCsv = New List(Of String) From {"15", "40", "15", "1", "1"}
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"5", "5", "0.5", "0.05", "0.05"}
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"50", "50", "5", "5", "0.5", "0.05", "0.05"}
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.MoreAccurateHillClimb
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"10", "10", "1", "1", "0.1", "0.01", "0.01"}
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.ShotgunHillClimb
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"10", "10", "1", "1", "0.1", "0.01", "0.01"}
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.SimulatedAnnealing
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"10", "10", "1", "1", "0.1", "0.01", "0.01"}
                End Select
            Case OptimisationLevelSetting.OptimisationLevel.Full
                networkOptions.OptimisationOptions.Advanced.HillClimbIncrements.ValueCsv = New List(Of String) From {"15", "40", "-1", "15", "40", "1", "-1", "1"}
                Select Case networkOptions.OptimisationOptions.Advanced.OptimisationType.Value
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.QuickerHillClimb
                        networkOptions.OptimisationOptions.Advanced.HillClimbIncrements.ValueCsv = New List(Of String) From {"-1", "15", "40", "1", "-1", "1"}
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"5", "5", "0.5", "0.5", "0.05", "0.05"}
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"50", "50", "5", "5", "0.5", "0.5", "0.05", "0.05"}
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.MoreAccurateHillClimb
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"10", "10", "1", "1", "0.1", "0.1", "0.01", "0.01"}
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.ShotgunHillClimb
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"10", "10", "1", "1", "0.1", "0.1", "0.01", "0.01"}
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.SimulatedAnnealing
                        networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"10", "10", "1", "1", "0.1", "0.1", "0.01", "0.01"}
                End Select
            Case OptimisationLevelSetting.OptimisationLevel.Enhanced
                networkOptions.OptimisationOptions.Advanced.HillClimbIncrements.ValueCsv = New List(Of String) From {"15", "40", "-1", "15", "40", "1", "-1", "1", "-15", "-5", "-1", "15", "1"}
                ' Enhanced overrides the user's optimisation type with the more accurate hill
                ' climb, so its single preset is paired with that type.
                networkOptions.OptimisationOptions.Advanced.OptimisationType.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.MoreAccurateHillClimb
                networkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String) From {"10", "10", "1", "1", "0.1", "0.1", "0.01", "0.01", "0.01", "0.01", "0.01", "0.01", "0.01"}
            Case OptimisationLevelSetting.OptimisationLevel.Custom
                'Nothing to do here
            Case Else
                ' Any level outside the four handled ones stops the step with an exception instead
                ' of leaving the lists unchanged.
                Throw New NotImplementedException("Unknown Optimisation Level")
        End Select

    End Sub

    ''' <summary>
    ''' Derives each controller stream's optimisation level and auto-redistribute flag. A stream
    ''' whose ID appears in the order list with a '-' prefix, or directly after such an entry, can
    ''' still have its offsets optimised but is held to offsets only.
    ''' </summary>
    Private Shared Sub TransitionControllerStreamsX64(ByVal dataFileTransyt As DataFileTransyt)
        Dim networkOptions As NetworkOptionsSection = dataFileTransyt.TransytData.Network.NetworkOptions
        Dim optimisationOrder As List(Of String)
        ' With automatic ordering, the stored order is rebuilt from every stream that allows
        ' offset optimisation, in collection order and with no '-' entries, and written back.
        ' Otherwise the user's stored list, which may hold '-' prefixes, is used as it is.
        If networkOptions.OptimisationOptions.Advanced.AutoOptimisationOrder.Value = True Then
            optimisationOrder = New List(Of String)
            For Each cs As ControllerStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
                If cs.Optimisation.AllowOffsetOptimisation.Value = True Then
                    optimisationOrder.Add(cs.UniqueID.Value)
                End If
            Next
            networkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv = optimisationOrder
        Else
            optimisationOrder = networkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv
        End If
        Dim networkLevelEnableOptimisation = networkOptions.OptimisationOptions.EnableOptimisation.Value
        Dim networkOptimisationLevel = networkOptions.OptimisationOptions.OptimisationLevel.Value
        Dim networkLevelAutoRedistribute = networkOptions.OptimisationOptions.AutoRedistribute.Value
        Dim networkLevelIsFullOptimisation As Boolean = True
        If networkOptions.OptimisationOptions.OptimisationLevel.Value = OptimisationLevelSetting.OptimisationLevel.OffsetsOnly Then
            networkLevelIsFullOptimisation = False
        End If
        For Each ctrlStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
            Dim stageUniqueID As String = ctrlStream.UniqueID.Value
            ' A stream gets offset optimisation only if network optimisation is enabled, its ID
            ' appears in the order list plainly or with a '-' prefix, and its own offset flag is
            ' set; that last check is on the next line.
            Dim allowOffsetOptimisation As Boolean = networkLevelEnableOptimisation And (optimisationOrder.Contains($"{stageUniqueID}") Or optimisationOrder.Contains($"-{stageUniqueID}"))
            If Not ctrlStream.Optimisation.AllowOffsetOptimisation.Value Then allowOffsetOptimisation = False
            ' Holds True when the stream does not allow green split optimisation. A True value
            ' rules out full optimisation below.
            Dim allowGreenSplitOptimisation As Boolean = Not ctrlStream.Optimisation.AllowGreenSplitOptimisation.Value
            Dim stageIsNegative As Boolean = optimisationOrder.Contains($"-{stageUniqueID}")
            Dim stagePlusOne As Boolean = False
            ' stagePlusOne turns True once an entry equal to the plain ID has a '-' entry directly
            ' before it, and it then stays True. A stream listed with '-' itself never gets it.
            ' Example: for the order {"A", "-B", "C"}, C gets True because index 2 follows "-B",
            ' while A and B get False.
            For idx = 0 To optimisationOrder.Count - 1
                stagePlusOne = Not stageIsNegative And (stagePlusOne Or (idx > 0 AndAlso (optimisationOrder(idx) = stageUniqueID And optimisationOrder(idx - 1).StartsWith("-"))))
            Next
            ' Full needs offset optimisation, green split allowed, no '-' entry, no position
            ' directly after a '-' entry, and any network level except offsets only, so Enhanced
            ' and Custom also permit it. Example: with {"A", "-B", "C"}, all flags set and network
            ' level Full, A becomes Full while B and C become OffsetsOnly.
            Dim allowFullOptimisation = allowOffsetOptimisation And Not (allowGreenSplitOptimisation Or stageIsNegative Or stagePlusOne) And networkLevelIsFullOptimisation
            Dim allowAutoRedistribute = allowFullOptimisation And networkLevelAutoRedistribute
            ' The flag is written for every stream, so a stream that is not fully optimised always
            ' ends up with auto redistribute cleared, even if it was set before.
            ctrlStream.Optimisation.AutoRedistribute.Value = allowAutoRedistribute
            If allowOffsetOptimisation Then
                If allowFullOptimisation Then
                    ctrlStream.Optimisation.OptimisationLevel.Value = Framework.FrameworkData.MetaEnumerationControllerOptimisationLevel.MetaEnumControllerOptimisationLevel.Full
                Else
                    ctrlStream.Optimisation.OptimisationLevel.Value = Framework.FrameworkData.MetaEnumerationControllerOptimisationLevel.MetaEnumControllerOptimisationLevel.OffsetsOnly
                End If
            Else
                ' Streams excluded from offset optimisation get None whatever the
                ' full-optimisation checks gave.
                ctrlStream.Optimisation.OptimisationLevel.Value = Framework.FrameworkData.MetaEnumerationControllerOptimisationLevel.MetaEnumControllerOptimisationLevel.None
            End If
        Next
    End Sub
End Class
End Namespace
