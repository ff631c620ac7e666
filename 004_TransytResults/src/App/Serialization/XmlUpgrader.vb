Imports System.Xml
Imports SchemaModel

Namespace App.Serialization
    ''' <summary>
    ''' Brings a document saved by another version of the program up to date before it is loaded:
    ''' the version-specific fixes of a subclass first, then the schema's missing items and
    ''' out-of-range values. The changes made are shown through XmlHelpers.UtilXmlFixerPrompt.
    ''' </summary>
    Friend Class XmlUpgrader

        ''' <summary>
        ''' How a saved version stands against another, and how strongly a change is reported.
        ''' </summary>
        Public Enum MessageLevel
            ''' <summary>The same version; nothing to report.</summary>
            None = 0
            ''' <summary>A newer version; reported for information only.</summary>
            Information = 1
            ''' <summary>An older version of the same major release; its data is upgraded.</summary>
            Change = 2
            ''' <summary>An older major release, or an unreadable version; its data is upgraded.</summary>
            Warning = 3
        End Enum

        ''' <summary>
        ''' Compares the version a file was saved from with another version. An older file gives
        ''' Change (same major) or Warning (older major); text that is not a version also gives
        ''' Warning.
        ''' </summary>
        Public Shared Function CompareVersions(ByVal versionSavedFrom As String, ByVal version As String) As MessageLevel
            Dim saved As System.Version = Nothing
            Dim other As System.Version = Nothing
            If Not System.Version.TryParse(versionSavedFrom, saved) Then Return MessageLevel.Warning
            If Not System.Version.TryParse(version, other) Then Return MessageLevel.Warning
            If saved = other Then Return MessageLevel.None
            If saved > other Then Return MessageLevel.Information
            If saved.Major < other.Major Then Return MessageLevel.Warning
            Return MessageLevel.Change
        End Function

        ''' <summary>
        ''' Upgrades xmlDocument when it was saved by a version other than this one; the items a
        ''' document of any version lacks are added from the schema. When silent, or when the
        ''' version is this one, nothing is shown.
        ''' </summary>
        Public Sub FixIfRequired(ByVal silent As Boolean, ByVal xmlDocument As XmlDocument)
            Dim savedNode As XmlNode = xmlDocument.DocumentElement.Attributes("VersionLastSavedFrom")
            Dim versionSavedFrom As String = If(savedNode Is Nothing, "", savedNode.Value)
            Dim level As MessageLevel = CompareVersions(versionSavedFrom, App.Common.AppHost.ElvitroApplication.Version.VersionText())
            If level <> MessageLevel.None Then UpgradeXml(xmlDocument)

            Dim changeLog As New XmlDocumentNormalizer.ChangeLog
            Dim root As SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.Root
            XmlHelpers.UtilXmlValidation.SyncNodeWithSchema(xmlDocument, xmlDocument.DocumentElement, root, changeLog)
            XmlHelpers.UtilXmlValidation.NormalizeNodeValues(xmlDocument.DocumentElement, changeLog)

            If Not silent AndAlso level <> MessageLevel.None Then ShowChanges(versionSavedFrom, False, changeLog)
        End Sub

        ''' <summary>
        ''' The fixes for documents of older versions; the base has none.
        ''' </summary>
        Protected Overridable Sub UpgradeXml(ByVal node As XmlNode)
        End Sub

        ''' <summary>
        ''' Shows the changes logged, if any. With reportOnly the values were only checked, not
        ''' changed, and the message is a warning.
        ''' </summary>
        Public Shared Sub ShowChanges(ByVal versionSavedFrom As String, ByVal reportOnly As Boolean, ByVal changeLog As XmlDocumentNormalizer.ChangeLog)
            If changeLog.GetChangeCount() = 0 Then Exit Sub
            If reportOnly Then
                XmlHelpers.UtilXmlFixerPrompt.ShowMessage(MessageLevel.Warning, versionSavedFrom, Localisation.Translator.Translate("Some values in the file are outside the ranges allowed."), changeLog)
            Else
                XmlHelpers.UtilXmlFixerPrompt.ShowMessage(MessageLevel.Change, versionSavedFrom, Localisation.Translator.Translate("The file was saved by another version and has been updated to this one."), changeLog)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Shows the user the messages of an upgrade. The base shows nothing.
    ''' </summary>
    Friend Class MessageHandlerBase

        Public Overridable Sub ShowMessage(ByVal level As XmlUpgrader.MessageLevel, ByVal source As String, ByVal message As String, ByVal changeLog As XmlDocumentNormalizer.ChangeLog)
        End Sub

    End Class
End Namespace
