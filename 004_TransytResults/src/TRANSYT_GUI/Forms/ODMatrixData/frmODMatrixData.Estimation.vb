' Runs OD matrix estimation for the matrix selected on the form and checks whether the result can
' reproduce the observed flows. The click handler first checks that a matrix is selected and has
' observed flows. It then runs a ConvergenceRunner's iterative allocation and compares each
' observed hourly flow with the simulated link flow for the same traffic stream key. The data file
' is refreshed only if every comparison matches. FindFlowMatrixResults turns a path's items into
' origin/destination pairs and looks up their flows in the loaded matrices. The two location
' helpers map a path's end points to wide-area locations.
Option Strict Off

Imports TransytFlowAllocation.AllocationNetwork
Imports FlowAllocation
Imports FlowAllocation.Paths
Imports TransytResults
Imports App.WideAreaAllocation
Imports App.Common
Imports AuditTrail
Imports ActiveDataNavigation

Namespace TRANSYT_GUI.Forms.ODMatrixData

Partial Public Class frmODMatrixData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

#Region "My methods"

    ''' <summary>
    ''' Pairs are built in path order. The first origin is kept until a destination is known, and
    ''' later origins before then are ignored. For example, items O1, O2, D1 give only (O1, D1).
    ''' </summary>
    Private Function FindFlowMatrixResults(path As IAssignmentPath, originName As String, destinationName As String) As List(Of OdFlow)
        If path Is Nothing Then
            Throw New ArgumentNullException("path")
        End If
        Dim list As New List(Of OdFlow)()
        Dim origin As Location = Nothing
        Dim destination As Location = Nothing
        Dim odPairs As New List(Of Tuple(Of Location, Location))()
        For Each current In path.PathItems.ValueCsv

            Dim pathItem As ODMatrixPathItem = Me._pathItemsByKey(current)
            If pathItem.Origin IsNot Nothing And origin Is Nothing Then
                origin = pathItem.Origin
            End If
            If pathItem.Destination IsNot Nothing Then
                destination = pathItem.Destination
            End If
            ' Both ends are cleared after each pair so that the next origin starts a new pair. A
            ' destination seen before any origin is held. So D0 followed by O1 gives (O1, D0).
            If origin IsNot Nothing AndAlso destination IsNot Nothing Then
                odPairs.Add(Tuple.Create(Of Location, Location)(origin, destination))
                origin = Nothing
                destination = Nothing
            End If
        Next
        Dim pair As Tuple(Of Location, Location)
        ' A pair whose flow no matrix holds adds nothing, so the result can hold fewer entries
        ' than there are pairs.
        For Each pair In odPairs
            Dim flowMatrixData As OdFlow = Nothing

            ' Matrices are tried in the order of _matricesByKey.Values, and the first non-null
            ' flow is taken.
            For Each eODMatrix In Me._matricesByKey.Values
                flowMatrixData = eODMatrix.FlowMatrix.FindFlow(pair.Item1, pair.Item2)

                If flowMatrixData IsNot Nothing Then
                    list.Add(flowMatrixData)
                    Exit For
                End If
                If flowMatrixData IsNot Nothing Then
                    Exit For
                End If
            Next
        Next
        Return list
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing when the path's from-location key is not in the
    ''' dictionary. The locations argument itself must not be Nothing.
    ''' </summary>
    Private Shared Function GetFromLocationEntry(path As IAssignmentPath, locations As Dictionary(Of String, WideAreaLocation)) As WideAreaLocation
        If path Is Nothing Then
            Throw New ArgumentNullException("path")
        End If
        Dim result As WideAreaLocation
        If locations.ContainsKey(path.FromLocation.Value) = False Then
            result = Nothing
        Else
            result = locations(path.FromLocation.Value)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Mirrors GetFromLocationEntry for the path's to-location.
    ''' </summary>
    Private Shared Function GetToLocationEntry(path As IAssignmentPath, locations As Dictionary(Of String, WideAreaLocation)) As WideAreaLocation
        If path Is Nothing Then
            Throw New ArgumentNullException("path")
        End If
        Dim result As WideAreaLocation
        If locations.ContainsKey(path.ToLocation.Value) = False Then
            result = Nothing
        Else
            result = locations(path.ToLocation.Value)
        End If
        Return result
    End Function

    Private Sub EstimateOdMatrixClick(sender As Object, e As EventArgs) Handles ODMUEstimate.Click
        If _originSet Is Nothing Then
            MessageBox.Show(Localisation.Translator.Translate("No Matrix Selected"), Localisation.Translator.Translate("OD Matrix Estimation"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim matrix As TRANSYTDataModel.TRANSYTData.ODMatrix = Nothing
        If Not (_originSet Is Nothing) Then
            matrix = CType(_originSet.DataNode, TRANSYTDataModel.TRANSYTData.ODMatrix)
        End If
        ' matrix is set here because the handler has already exited when _originSet is Nothing.
        Dim listODMatrixObservedFlows = matrix.ObservedFlows.ObservedFlowss
        'Checking the amount of observed Flows created
        If listODMatrixObservedFlows.Count = 0 Then
            MessageBox.Show(Localisation.Translator.Translate("No observed Flows available"), Localisation.Translator.Translate("OD Matrix Estimation"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Shows the warning at most once, however many flows lack a stream. The estimation still
        ' goes ahead, and the Where filter below drops those flows.
        For Each enumODMatrixObservedFlow In listODMatrixObservedFlows
            'Checking for stream in every observed flow
            'In case that the stream is no entered the user is noticed about this.
            If enumODMatrixObservedFlow.TrafficStream.Value = "" Then
                MessageBox.Show(Localisation.Translator.Translate("One or more observed flows doesn't have a corresponding stream. These flows won't be used in a calculation"), Localisation.Translator.Translate("OD Matrix Estimation"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit For
            End If
        Next

        Try
            'creating a new estimation process
            Dim estimateODMX As New ConvergenceRunner(dataFileTransyt, matrix)
            'update marker in event log
            EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Estimate OD Matrix"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            AppState.StatusManager.ShowStatus(Localisation.Translator.Translate("Running ODMU estimation ..."), True)

            ' Fills estimateODMX.LinkFlows, which the comparison below reads.
            estimateODMX.RunIterativeAllocation()

            'check if the observed Flows were created for the network
            Dim observedFlowsODMatrix As Dictionary(Of String, Integer) = matrix.ObservedFlows.ObservedFlowss.Where(Function(enumODMatrixObservedFlows) enumODMatrixObservedFlows.TrafficStream.Value <> "").ToDictionary(Function(enumODMatrixObservedFlows) enumODMatrixObservedFlows.TrafficStream.Value, Function(enumODMatrixObservedFlows) CInt(enumODMatrixObservedFlows.FlowValue.Value.hour))
            ' Simulated flows are keyed and rounded the same way, so each observed stream can be
            ' looked up directly.
            Dim simulatedFlowsODMatrix As Dictionary(Of String, Integer) = estimateODMX.LinkFlows.ToDictionary(Function(enumLinkFlow) enumLinkFlow.Key, Function(enumLinkFlow) CInt(enumLinkFlow.Value.hour))

            ' The first stream whose rounded values differ ends the handler without refreshing.
            ' For example, observed 300 against simulated 298.6 (rounded to 299) counts as
            ' impossible.
            For Each enumODMatrixObservedFlows As String In observedFlowsODMatrix.Keys
                If enumODMatrixObservedFlows <> "" Then
                    If (observedFlowsODMatrix(enumODMatrixObservedFlows) <> simulatedFlowsODMatrix(enumODMatrixObservedFlows)) Then
                        MessageBox.Show(Localisation.Translator.Translate("Observed Flows not possible for this network"), Localisation.Translator.Translate("OD Matrix Estimation"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(Localisation.Translator.Translate("Estimation failed: " + ex.Message), Localisation.Translator.Translate("OD Matrix Estimation"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        ' Reached only when the run succeeds and every observed stream matches its simulated flow.
        dataFile.RaiseRefresh(True, Nothing)
        MessageBox.Show(Localisation.Translator.Translate("OD Matrix has been estimated"), Localisation.Translator.Translate("OD Matrix Estimation"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
#End Region

End Class
End Namespace
