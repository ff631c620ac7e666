' Reports an Error for each connection of a link or traffic stream that comes from the item
' itself. The items come from ValidatorChecks.ConnectableItems, and each upstream connector's
' Upstream is compared by reference with its owner.
Imports Core
Imports Localisation
Imports TRANSYT.DataFileNS
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks the connections between links and traffic streams: no item may feed itself.
''' </summary>
Public Class ConnectorValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each item As Framework.DataModel.IisConnectableObject In ValidatorChecks.ConnectableItems(dataFile)
            For Each connector As IConnectable In item.Upstreams
                If connector.Upstream Is item Then
                    ' The issue points at the connector, or at nothing when the connector is not a
                    ' model object.
                    errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Connections"),
                                    String.Format(Translator.Translate("{0} is connected to itself."), item.ID),
                                    "", TryCast(connector, IModelObject))
                End If
            Next
        Next
    End Sub

End Class
End Namespace
