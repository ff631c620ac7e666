' Shows a message from XML file upgrading in the upgrade message box, titled with the application
' title and carrying the change log and source. Warnings get the exclamation icon, Change and
' Information levels get the information icon, and any other level shows nothing.
Imports App.Serialization

Namespace App.UpgradeMessages
Friend Class UpgradeMessageNotifier
	Inherits MessageHandlerBase

	Public Overrides Sub ShowMessage(ByVal level As XmlUpgrader.MessageLevel, ByVal source As String, ByVal message As String, ByVal changeLog As XmlDocumentNormalizer.ChangeLog)
		If level = XmlUpgrader.MessageLevel.Warning Then
			FrameworkGui.Forms.frmUpgradeMsgBox.FileNewUseRes(message, My.Application.Info.Title, MsgBoxStyle.OkOnly, SystemIcons.Exclamation, changeLog, source)
		End If
		If level = XmlUpgrader.MessageLevel.Change Or level = XmlUpgrader.MessageLevel.Information Then
			FrameworkGui.Forms.frmUpgradeMsgBox.FileNewUseRes(message, My.Application.Info.Title, MsgBoxStyle.OkOnly, SystemIcons.Information, changeLog, source)
		End If
	End Sub
End Class
End Namespace
