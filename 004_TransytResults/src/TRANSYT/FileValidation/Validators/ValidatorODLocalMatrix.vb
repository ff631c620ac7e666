' Checks the paths stored on local OD matrices. Validate skips matrices that are not local or that
' give no resultant flows. It then walks each path's comma-separated items in order and looks each
' one up as a traffic stream or a link, reporting it if missing. Each item found is also checked
' to lie directly downstream of the item before it. All problems are warnings attached to the
' path.
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports ValidationResults
Imports App.Utilities
Imports App.TransytHelpers

Namespace TRANSYT.FileValidation.Validators
Public Class ValidatorODLocalMatrix

    ''' <summary>
    ''' Builds a new helper for each call and tells it whether the matrix is local. The answer is
    ''' the helper's AMatrixHasResultantFlows after detection.
    ''' </summary>
    Private Shared Function doesAMatrixHaveResultantFlows(ByVal od As ODMatrix, ByVal dataFileTransyt As DataFileNS.DataFileTransyt) As Boolean
        Dim matrixResultantFlowDetector As TRANSYT.Utilities.MatrixResultantFlowsHelper
        matrixResultantFlowDetector = New TRANSYT.Utilities.MatrixResultantFlowsHelper(dataFileTransyt)
        matrixResultantFlowDetector.DetectNonInternalMatrices(od, FlowAllocation.MatrixHeadings.IsLocal(od))
        Return matrixResultantFlowDetector.AMatrixHasResultantFlows
    End Function

    ''' <summary>
    ''' Formats each pair as " Item1-Item2" and adds it to a comma-separated list. For example, (3,
    ''' 7) becomes the item " 3-7".
    ''' </summary>
    Private Shared Function formatListOfIds(Of T, U)(ByVal list As List(Of Tuple(Of T, U))) As String
        Dim builder As New CommaSeparatedList(False)
        For Each pair As Tuple(Of T, U) In list
            builder.Add(String.Format(" {0}-{1}", pair.Item1, pair.Item2))
        Next
        Return builder.ToString
    End Function

    ''' <summary>
    ''' Confirms that successor, the previous path item, is the upstream end of one of startObj's
    ''' upstream connections. The check is skipped when either object is Nothing. So the first item
    ''' of a path is never checked, and a missing item, already reported by the existence checks,
    ''' gets no second warning.
    ''' </summary>
    Private Shared Sub CheckAdjacentDownstreams(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal startObj As Framework.DataModel.IisConnectableObject, ByVal successor As Framework.DataModel.IisConnectableObject, ByVal matrixName As String, ByVal pathId As String, ByVal pathElement As ODMatrixPathsPath)
        Dim foundConnnection As Boolean
        If (successor IsNot Nothing) AndAlso (startObj IsNot Nothing) Then
            'start by finding the predecessor
            foundConnnection = False

            For Each connectedDn As IConnectable In startObj.Upstreams
                ' Because the Or does not short-circuit, scanning continues after a match, but the
                ' flag stays True once any connection matches.
                foundConnnection = foundConnnection Or successor.Equals(connectedDn.Upstream)
            Next

            If Not foundConnnection Then
                ' MSG-24008 Local Matrix - Path
                listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("Local Matrix - Path")), String.Format(Localisation.Translator.Translate("Local Matrix: {0}, Path: {1}, Path not continuous, element {2} is not directly downstream of element {3}."), matrixName, pathId, startObj.ID, successor.ID), "", pathElement)
            End If
        End If
    End Sub

    Private Shared Sub checkLinkExists(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal matrixName As String, ByVal pathId As String, ByVal linkId As String, ByVal pathElement As ODMatrixPathsPath)

        ' Returns early when the link is found, so a warning is added only for missing ids.
        If dataFileTransyt.TransytData.Network.FindLink(linkId) IsNot Nothing Then
            Return
        End If

        ' MSG-24008 Local Matrix - Path
        listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("Local Matrix - Path")), String.Format(Localisation.Translator.Translate("Local Matrix: {0}, Path: {1}, missing Link: {2} - Path ignored"), matrixName, pathId, linkId), "", pathElement)

    End Sub

    Private Shared Sub checkStreamExists(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal matrixName As String, ByVal pathId As String, ByVal streamId As String, ByVal pathElement As ODMatrixPathsPath)

        ' The string is parsed into an arm and stream id before the lookup.
        Dim id As New ArmTrafficStreamId(streamId)
        If dataFileTransyt.TransytData.Network.FindTrafficStream(id) IsNot Nothing Then
            Return
        End If

        ' MSG-24008 Local Matrix - Path
        listOfFailures.AddIssue(dataFileTransyt, ViewMode.Warning, String.Format(Localisation.Translator.Translate("Local Matrix - Path")), String.Format(Localisation.Translator.Translate("Local Matrix: {0}, Path: {1}, missing Traffic Stream: {2} - Path ignored"), matrixName, pathId, streamId), "", pathElement)

    End Sub

    ''' <summary>
    ''' Checks the paths of every local matrix that gives flows: each link and traffic stream on a
    ''' path must exist, and each must lie directly downstream of the one before it.
    ''' </summary>
    Public Shared Sub Validate(ByVal listOfFailures As ValidationIssueCollector, ByVal dataFileTransyt As DataFileNS.DataFileTransyt)
        For Each od As ODMatrix In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
            If Not FlowAllocation.MatrixHeadings.IsLocal(od) Then Continue For
            If Not doesAMatrixHaveResultantFlows(od, dataFileTransyt) Then Continue For
            Dim matrixName As String = CType(od, IUniquelyIdentified).UniqueID.Value
            For Each path As ODMatrixPathsPath In od.Paths.Paths
                Dim pathId As String = path.UniqueID.Value
                Dim previous As Framework.DataModel.IisConnectableObject = Nothing
                ' previous is updated even when current is Nothing, so the item after a missing
                ' one is not checked for adjacency either.
                For Each itemId As String In path.PathItems.ValueCsv
                    Dim current As Framework.DataModel.IisConnectableObject
                    ' Ids that contain the arm/stream separator are treated as traffic streams;
                    ' any other id is treated as a link.
                    If ArmTrafficStreamId.HasSeparator(itemId) Then
                        checkStreamExists(listOfFailures, dataFileTransyt, matrixName, pathId, itemId, path)
                        current = dataFileTransyt.TransytData.Network.FindTrafficStream(New ArmTrafficStreamId(itemId))
                    Else
                        checkLinkExists(listOfFailures, dataFileTransyt, matrixName, pathId, itemId, path)
                        current = dataFileTransyt.TransytData.Network.FindLink(itemId)
                    End If
                    ' Argument order matters: current is the start object, and previous is passed
                    ' as the neighbour that must be directly upstream of it.
                    CheckAdjacentDownstreams(listOfFailures, dataFileTransyt, current, previous, matrixName, pathId, path)
                    previous = current
                Next
            Next
        Next
    End Sub

End Class
End Namespace
