' Shows validation errors in a message list form by overriding the hook ValidateDocument calls on
' failure; the form appears only while a debugger is attached, otherwise the errors go unshown.
Imports App.Serialization
Imports FrameworkGui.Forms

Namespace XmlValidationMessages
    Friend Class ValidationMessageReporter
        Inherits XmlDocumentNormalizer

        Public Sub New()

        End Sub

        Protected Overrides Sub OnValidationFailed(ByVal dataTable As DataTable)
            If Debugger.IsAttached Then
                Dim formMessageList As New frmMessageList(dataTable)
                formMessageList.SetTitleAndMessage("File Validation", String.Format("The file may have been saved using a different version of {0}, or the file may be corrupt.  An attempt will be made to load the file anyway but this may not succeed.", My.Application.Info.Title))
                formMessageList.ShowReport()
            End If
        End Sub

    End Class
End Namespace
