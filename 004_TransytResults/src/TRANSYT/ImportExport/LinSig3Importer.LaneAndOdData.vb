Imports System.Text.RegularExpressions
Imports TRANSYTDataModel.TRANSYTData
Imports Utilities
Imports TransytImport

Namespace TRANSYT.ImportExport
    Partial Public Class LinSig3Importer

        ''' <summary>
        ''' Builds the arms and traffic streams the lanes name. Cell 0 of each data row holds the
        ''' lane as arm/lane (e.g. "1/2:"), which becomes arm 1 and its traffic stream 2; rows that
        ''' name no lane, and lanes already built by an earlier table, add nothing. The later lane
        ''' passes (processLaneInputData, the connector and give-way tables) find the streams here.
        ''' </summary>
        Private Sub setLaneInputData(ByVal sourceTable As ElementList(Of RtfElement))
            For rowIndex As Integer = 1 To sourceTable.Count - 1
                Dim laneMatch As Match = Regex.Match(getTableRowContent(sourceTable, rowIndex)(0).Replace(":", ""), strToIgnoreMovement)
                If Not laneMatch.Success Then Continue For

                Dim armID As String = laneMatch.Value.Split("/"c).First
                Dim streamID As String = laneMatch.Value.Split("/"c).Last

                Dim arm As Arm = transytFile.TransytData.Network.Arms.Arms(armID)
                If arm Is Nothing Then
                    arm = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of Arm)(transytFile, transytFile.TransytData.Network.Arms, True, False)
                    DirectCast(arm, Core.IUniquelyIdentified).UniqueID.Value = armID
                    ' A new arm comes with a default stream; the report's lanes replace it.
                    arm.TrafficStreams.TrafficStreams.Clear()
                End If

                If arm.GetTrafficStream(streamID) Is Nothing Then
                    Dim stream As TrafficStream = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TrafficStream)(transytFile, arm.TrafficStreams, True, False)
                    DirectCast(stream, Core.IUniquelyIdentified).UniqueID.Value = streamID
                End If
            Next
            transytFile.TransytData.RefreshCache()
        End Sub

        ''' <summary>
        ''' Builds the first OD matrix from the first desired flows table: a location for each
        ''' origin (cell 1 of each data row) and each destination (the header cells between the two
        ''' row labels and the closing total), and a flow element for every origin and destination
        ''' pair, origin by origin, which is the order processTrafficFlows fills them in.
        ''' </summary>
        Private Sub setODValues(ByVal sourceTable As ElementList(Of RtfElement))
            Dim matrices = transytFile.TransytData.Network.ODMatrices.ODMatrixs
            If matrices.Count > 0 AndAlso matrices.First().FlowMatrix.Flowelements.Count > 0 Then Return
            If sourceTable.Count < 2 Then Return

            Dim matrix As ODMatrix
            If matrices.Count = 0 Then
                matrix = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of ODMatrix)(transytFile, transytFile.TransytData.Network.ODMatrices, True, False)
            Else
                matrix = matrices.First()
            End If
            matrix.Locations.Locations.Clear()

            Dim header As List(Of String) = getTableRowContent(sourceTable, 0)
            Dim destinations As List(Of String) = header.GetRange(2, header.Count - 3).Select(Function(cell) cell.Trim()).ToList()
            Dim origins As New List(Of String)
            For rowIndex As Integer = 1 To sourceTable.Count - 1
                origins.Add(getTableRowContent(sourceTable, rowIndex)(1).Trim())
            Next

            For Each locationName As String In origins.Union(destinations)
                If String.IsNullOrEmpty(locationName) OrElse matrix.Locations.Locations(locationName) IsNot Nothing Then Continue For
                Dim location As ODMatrixLocationsLocation = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of ODMatrixLocationsLocation)(transytFile, matrix.Locations, True, False)
                location.UniqueID.Value = locationName
            Next

            For Each origin As String In origins
                For Each destination As String In destinations
                    Dim element As ODMatrixFlowMatrixFlowelement = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of ODMatrixFlowMatrixFlowelement)(transytFile, matrix.FlowMatrix, True, False)
                    element.FromLocation.Value = origin
                    element.ToLocation.Value = destination
                Next
            Next
            transytFile.TransytData.RefreshCache()
        End Sub

    End Class
End Namespace
