Imports App.Serialization

Namespace App.UpgradeMessages
Friend Class UpgradeMessageNotifier
	Inherits MessageHandlerBase

	''' <summary>
	''' Warning shows the exclamation icon, and Change or Information shows the information icon.
	''' Any other level shows no message.
	''' </summary>
	Public Overrides Sub ShowMessage(ByVal level As UpgradeMessages2.MessageLevel, ByVal source As String, ByVal message As String, ByVal changeLog As XmlDocumentNormalizer.ChangeLog)
		If level = UpgradeMessages2.MessageLevel.Warning Then
			FrameworkGui.Forms.frmUpgradeMsgBox.FileNewUseRes(message, My.Application.Info.Title, MsgBoxStyle.OkOnly, SystemIcons.Exclamation, changeLog, source)
		End If
		If level = UpgradeMessages2.MessageLevel.Change Or level = UpgradeMessages2.MessageLevel.Information Then
			FrameworkGui.Forms.frmUpgradeMsgBox.FileNewUseRes(message, My.Application.Info.Title, MsgBoxStyle.OkOnly, SystemIcons.Information, changeLog, source)
		End If
	End Sub
End Class
End Namespace
