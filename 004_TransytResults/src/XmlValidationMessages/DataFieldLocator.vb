' Gives the path of the selected data field relative to the link or traffic stream that contains
' it. Each pair of functions differs only in whether a failure is shown to the user: the plain
' form always warns, and the WithOptions form stays quiet when silent is True. Either way, a
' missing field or a missing container gives Nothing.
Imports Framework.DataFileNS
Imports Localisation
Imports App.FileLoading
Imports App.Serialization

Namespace XmlValidationMessages

    Friend Class DataFieldLocator
        Inherits Transyt.Defaults.NetworkDefaultsProvider

        Public Shared Function GetLinkFieldName(dataFile As DataFile) As String
            Return GetLinkFieldNameWithOptions(dataFile, False)
        End Function

        Public Shared Function GetLinkFieldNameWithOptions(dataFile As DataFile, silent As Boolean) As String
            Dim activeField = dataFile.SelectedItems.ActiveDataField
            If activeField Is Nothing Then
                If Not silent Then ShowWarning(Translator.Translate("No data field selected! (Please select a data item using the using the Data Editor or Data Grid)"))
                Return Nothing
            End If
            ' The search starts from the item that holds the field; a field that is not inside a
            ' link gives Nothing and the second warning.
            Dim linkItem = DataFileUtilities.UtilItemFinding.FindItemByKey(activeField.Parent, DataItemKind.Link, False, False)
            If linkItem Is Nothing Then
                If Not silent Then ShowWarning(Translator.Translate("Selected data field is not on a link! (Please select a data field which is a property of a Link)"))
                Return Nothing
            End If
            ' The path is relative to the link rather than to the file root.
            Return XmlHelpers.UtilXml.GetRelativePath(activeField, linkItem)
        End Function

        Public Shared Function GetStreamFieldName(dataFile As DataFile) As String
            Return GetStreamFieldNameWithOptions(dataFile, False)
        End Function

        Public Shared Function GetStreamFieldNameWithOptions(dataFile As DataFile, silent As Boolean) As String
            Dim activeField = dataFile.SelectedItems.ActiveDataField
            If activeField Is Nothing Then
                If Not silent Then ShowWarning(Translator.Translate("No data field selected! (Please select a data item using the using the Data Editor or Data Grid)"))
                Return Nothing
            End If
            ' Same check as for links, but the field must sit inside a traffic stream.
            Dim streamItem = DataFileUtilities.UtilItemFinding.FindItemByKey(activeField.Parent, DataItemKind.TrafficStream, False, False)
            If streamItem Is Nothing Then
                If Not silent Then ShowWarning(Translator.Translate("Selected data field is not on a traffic stream! (Please select a data field which is a property of a Traffic Stream)"))
                Return Nothing
            End If
            Return XmlHelpers.UtilXml.GetRelativePath(activeField, streamItem)
        End Function

        Protected Shared Sub ShowWarning(message As String)
            ' Warnings appear as exclamation message boxes titled with the application title from
            ' the assembly information.
            MsgBox(message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        End Sub

    End Class

End Namespace
