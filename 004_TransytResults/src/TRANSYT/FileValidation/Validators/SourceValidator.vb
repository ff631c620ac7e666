Imports Core
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks the sources of each link and traffic stream: each must come from an item that exists,
''' and its values must be within the schema ranges.
''' </summary>
Public Class SourceValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each item As Framework.DataModel.IisConnectableObject In ValidatorChecks.ConnectableItems(dataFile)
            For Each source As IConnectable In item.Upstreams
                Dim sourceNode As IModelObject = TryCast(source, IModelObject)
                If sourceNode Is Nothing Then Continue For

                ValidatorChecks.ReportValuesOutOfRange(errors, dataFile, sourceNode, Translator.Translate("Source"))

                If source.Upstream Is Nothing Then
                    errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Source"),
                                    String.Format(Translator.Translate("{0} has a source from '{1}', which does not exist."), item.ID, UpstreamName(source)),
                                    "", sourceNode)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The name of the upstream item a source refers to, as written in the source.
    ''' </summary>
    Private Shared Function UpstreamName(ByVal source As IConnectable) As String
        Dim linkSource As ILinkSource = TryCast(source, ILinkSource)
        If linkSource Is Nothing Then Return ""
        If linkSource.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.TrafficStream Then Return linkSource.SourceTrafficStream.Value
        Return linkSource.SourceLink.Value
    End Function

End Class
End Namespace
