' Keeps named window layouts in one XML document, with a Layouts root and Layout children that
' each hold Name and Default, persisted as a string in the Window_Layouts setting. The constructor
' loads the document. Every method that alters it saves the whole document back and raises
' LayoutsChanged, so listeners can rebuild their lists. Building and applying a layout is handed
' to the window manager registered for the data file. SetDefaultLayout and ImportLayouts keep at
' most one layout flagged as default.
Imports System.Xml
Imports Framework.DataFileNS.Data
Imports Framework.Utilities
Imports FrameworkGui.DataFileNS
Imports Localisation
Imports App.Managers
Imports App.Serialization
Imports Utilities

Namespace App.WindowLayouts
Friend Class WindowLayoutStore
	Public Delegate Sub LayoutsChangedHandler()

	Public Event LayoutsChanged As LayoutsChangedHandler

	''' <summary>
	''' Builds a new list on each read, so changing the returned collection does not change the
	''' store.
	''' </summary>
	Public ReadOnly Property Layouts() As ICollection(Of WindowLayout)
		Get
			Dim result As New List(Of WindowLayout)
			For Each layoutNode As XmlNode In layoutsDocument.SelectNodes("Layouts/Layout")
				Dim innerText As String = layoutNode.SelectSingleNode("Name").InnerText
				Dim node As XmlNode = layoutNode.SelectSingleNode("Default")
				Dim flag As Boolean = XmlHelpers.UtilXmlIO.ReadBoolean(node)
				result.Add(New WindowLayout(innerText, flag))
			Next
			Return result
		End Get
	End Property

	Public Sub AddLayout(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal layoutName As String)
		' The name is sanitised before its length is checked, so it must be 1 to 50 characters
		' afterwards; for example, a name made only of special characters sanitises to empty and
		' is rejected.
		layoutName = DataModelUtilities.UtilDataModelId.SanitiseId(layoutName, False)
		If (layoutName.Length <= 0) Or (layoutName.Length > 50) Then

			Throw New Exception(String.Format(Translator.Translate("Invalid Layout name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."), layoutName, 50))
		End If
		' Layout names are placed inside a single-quoted XPath literal for every lookup in this
		' class.
		Dim xmlNode As XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name='{0}']", layoutName))
		If (dataFile Is Nothing) Then
			Throw New Exception(Translator.Translate("Data File Missing"))
		End If
		If (Not xmlNode Is Nothing) Then

			Throw New Exception(Translator.Translate("Duplicate Window Layout"))
		End If
		' BuildLayout returns a node owned by another document, so it must be imported before it
		' can be appended here.
		xmlNode = AppManagers.WindowManagerManager.GetWindowManager(dataFile).BuildLayout(layoutName)
		xmlNode = layoutsDocument.ImportNode(xmlNode, True)
		layoutsDocument.SelectSingleNode("Layouts").AppendChild(xmlNode)
		SaveToSettings()
		RaiseEvent LayoutsChanged()
	End Sub
	Public Sub SetDefaultLayout(ByVal layoutName As String)
		Dim xmlNode As XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name='{0}']", layoutName))
		If (xmlNode Is Nothing) Then
			Throw New Exception("Layout not found")
		End If
		' This acts as a toggle: calling it on the current default clears the flag and leaves no
		' default, while otherwise every other default is cleared first so only one remains.
		If xmlNode.SelectSingleNode("Default").InnerText = "true" Then
			xmlNode.SelectSingleNode("Default").InnerText = "false"
		Else
			For Each defaultLayoutNode As XmlNode In layoutsDocument.SelectNodes("Layouts/Layout[Default='true']")
				defaultLayoutNode.SelectSingleNode("Default").InnerText = "false"
			Next
			xmlNode.SelectSingleNode("Default").InnerText = "true"
		End If
		SaveToSettings()
		RaiseEvent LayoutsChanged()
	End Sub
	Public Function ApplyDefaultLayout(ByVal dataFile As Framework.DataFileNS.DataFile) As Boolean
		' The active data node is set to the file's root data before loading, even when no default
		' layout exists.
		dataFile.SelectedItems.SetActiveDataNode(Me, dataFile.Data)
		Dim windowManager As WindowManager = AppManagers.WindowManagerManager.GetWindowManager(dataFile)
		' Only the first default layout is loaded; the method returns True after loading it and
		' False when none is flagged.
		For Each xmlNode As XmlNode In layoutsDocument.SelectNodes("Layouts/Layout[Default='true']")
			windowManager.LoadLayout(dataFile, xmlNode)
			Return True
		Next
		Return False
	End Function

	Public Function IsDefaultLayout(ByVal layoutName As String) As Boolean
		Dim xmlNode As XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name='{0}' and Default='true']", layoutName))
		If xmlNode Is Nothing Then
			Return False
		Else
			Return True
		End If
	End Function
	''' <summary>
	''' Throws when either the data file or the layout is missing; nothing is saved because the
	''' store itself is not changed.
	''' </summary>
	Public Sub ApplyLayout(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal layoutName As String)
		Dim xmlNode As XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name='{0}']", layoutName))
		If (dataFile Is Nothing) Then
			Throw New Exception(Translator.Translate("Data File Missing"))
		End If
		If (xmlNode Is Nothing) Then
			Throw New Exception(Translator.Translate("Missing Window Layout"))
		End If
		AppManagers.WindowManagerManager.GetWindowManager(dataFile).LoadLayout(dataFile, xmlNode)
	End Sub
	Public Sub RemoveLayout(ByVal layoutName As String)
		Dim xmlNode As XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name='{0}']", layoutName))
		If (xmlNode Is Nothing) Then

			Throw New Exception(Translator.Translate("Missing Window Layout"))
		End If
		layoutsDocument.SelectSingleNode("Layouts").RemoveChild(xmlNode)
		SaveToSettings()
		RaiseEvent LayoutsChanged()
	End Sub
	Public Sub RenameLayout(ByVal oldName As String, ByVal newName As String)
		' Only the new name is sanitised, so the old name must match the stored text exactly.
		newName = DataModelUtilities.UtilDataModelId.SanitiseId(newName, False)
		If (newName.Length <= 0) Or (newName.Length > 50) Then

			Throw New Exception(String.Format(Translator.Translate("Invalid Layout name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."), newName, 50))
		End If
		Dim xmlNode As XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name='{0}']", oldName))
		Dim existingNode As XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name='{0}']", newName))
		If xmlNode Is Nothing Then
			Throw New Exception(Translator.Translate("Missing Window Layout"))
		End If
		If Not existingNode Is Nothing Then
			Throw New Exception(Translator.Translate("Duplicate Layout Name"))
		End If
		xmlNode.SelectSingleNode("Name").InnerText = newName
		SaveToSettings()
		RaiseEvent LayoutsChanged()
	End Sub
	Private Sub SaveToSettings()
		settings.Window_Layouts = layoutsDocument.InnerXml
	End Sub
	Private Sub LoadFromSettings()
		' A setting that cannot be parsed is ignored, and the check below then falls back to an
		' empty Layouts root.
		Try
			layoutsDocument.InnerXml = settings.Window_Layouts
		Catch
		End Try
		If layoutsDocument.SelectSingleNode("Layouts") Is Nothing Then
			layoutsDocument.LoadXml("<Layouts></Layouts>")
		End If
		For Each xmlNode As XmlNode In layoutsDocument.SelectNodes("Layouts/Layout")
			' Entries stored without Default get false, so the later Default lookups always find a
			' node to read or write.
			If xmlNode.SelectSingleNode("Default") Is Nothing Then
				xmlNode.InnerXml &= "<Default>false</Default>"
			End If
		Next
		' Raises the event without saving, because loading does not change what is stored.
		RaiseEvent LayoutsChanged()
	End Sub

	Public Sub RemoveAllLayouts()
		' The names are copied first because RemoveLayout edits the document being enumerated;
		' each removal saves and raises LayoutsChanged on its own.
		Dim layoutsList As List(Of WindowLayout) = Layouts.ToList()
		For Each layout As WindowLayout In layoutsList
			RemoveLayout(layout.Name)
		Next
	End Sub

	Public Sub ResetLayouts(ByVal removeCurrentLayouts As Boolean)
		If removeCurrentLayouts Then
			RemoveAllLayouts()
		End If
		' When current layouts are kept, default layouts whose names are already present come in
		' under numbered names.
		ImportLayouts(defaultLayoutsXml)
	End Sub

	Public Function HasDefaultLayouts() As Boolean
		Return defaultLayoutsXml <> String.Empty
	End Function

	Public Sub ImportLayouts(ByVal layoutsXml As String)
		Dim newLayouts As XmlDocument = New XmlDocument
		newLayouts.LoadXml(layoutsXml)
		' The pattern accepts Layout children under a root element of any name.
		Dim newLayoutsListOfLayout As XmlNodeList = newLayouts.SelectNodes("*/Layout")

		Dim currentLayoutsNode As XmlNode = layoutsDocument.SelectNodes("Layouts").Item(0)

		For Each newLayout As XmlNode In newLayoutsListOfLayout
			' Apostrophes are removed so the name fits the single-quoted XPath literal. For
			' example, Peak 'AM' becomes Peak AM; if that name exists it becomes Peak AM (1), then
			' Peak AM (2), and so on.
			Dim newLayoutName As String = newLayout.SelectSingleNode("Name").InnerText.Replace("'", String.Empty)
			Dim nameAttempt = newLayoutName
			Dim unique As Integer = 0
			While currentLayoutsNode.SelectSingleNode(String.Format("Layout[Name='{0}']", nameAttempt)) IsNot Nothing
				unique += 1
				nameAttempt = String.Format("{0} ({1})", newLayoutName, unique)
			End While
			newLayout.SelectSingleNode("Name").InnerText = nameAttempt ' should be unique now
			Dim newDefault As XmlNode = newLayout.SelectSingleNode("Default")
			' An imported default flag is turned off whenever the store already has a default,
			' keeping a single default.
			If newDefault IsNot Nothing AndAlso currentLayoutsNode.SelectSingleNode("Layout[Default='true']") IsNot Nothing Then
				newDefault.InnerText = "false"
			End If
			' Appending through InnerXml reparses the children, so later iterations see the names
			' just added when checking for duplicates.
			currentLayoutsNode.InnerXml &= newLayout.OuterXml
		Next

		SaveToSettings()
		RaiseEvent LayoutsChanged()
	End Sub

	Public Function ExportLayoutXml(ByVal layoutName As String) As String
		Dim layoutNode As XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name='{0}']", layoutName))

		If layoutNode Is Nothing Then
			Return ""
		End If

		' Works on a clone so the stored flag is untouched; an exported layout never carries the
		' default flag. The method returns an empty string when the layout is missing.
		Dim layoutClone As XmlNode = layoutNode.Clone()
		layoutClone.SelectSingleNode("Default").InnerText = "false"
		Return layoutClone.OuterXml
	End Function


	Private ReadOnly settings As App_Options


	Private layoutsDocument As XmlDocument = New XmlDocument

	''' <summary>
	''' Kept for ResetLayouts, which imports it again on request.
	''' </summary>
	Private ReadOnly defaultLayoutsXml As String

	Public Sub New(ByVal settingsIn As App_Options, ByVal defaultLayoutsXmlIn As String)
		settings = settingsIn
		defaultLayoutsXml = defaultLayoutsXmlIn
		LoadFromSettings()
	End Sub

End Class
End Namespace
