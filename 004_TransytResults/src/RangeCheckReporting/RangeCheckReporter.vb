' Range checker whose report step shows the change log's table in a message-list form, with
' translated text saying that out-of-range values were reset to their limits.
Namespace RangeCheckReporting
Friend Class RangeCheckReporter
    Inherits Utilities.RangeChecker

    Protected Overrides Sub ShowReport(ByVal oAlerts As App.Serialization.XmlDocumentNormalizer.ChangeLog)
        Dim messageList As New FrameworkGui.Forms.frmMessageList(oAlerts.GetChangeTable())
        messageList.SetTitleAndMessage(Localisation.Translator.Translate("Range check warnings"), Localisation.Translator.Translate("The items in the list were outside the allowed range and have been reset to the minimum or maximum allowed."))
        messageList.ShowReport()
    End Sub

End Class
End Namespace
