' Keeps the user's named sets of network-diagram text settings as Layout elements under one
' in-memory Layouts XML root, each holding a Name, a Default flag and the serialised texts of a
' model. The constructor fills the document from the string stored in the user options and falls
' back to three built-in sets when none were read. Each editing method finds a layout by its Name,
' changes the document, writes the whole document back through SaveSettings and raises
' LayoutsChanged so listeners can refresh. A shared registry holds one instance for the rest of
' the program to reach.
Imports Core
Imports Utilities
Imports ProjectResources
Imports Localisation
Imports TRANSYT.Utilities
Imports System.Xml

Namespace FlowOverlay
''' <summary>
''' Holds one shared instance, which stays Nothing until something assigns it, so it must be set
''' before it is read.
''' </summary>
Friend Class NetconTextsRegistry
    Private Shared _manager As NetconTextLayouts
    Public Shared Property NetconTextsManager() As NetconTextLayouts
        Get
            Return _manager
        End Get
        Set(ByVal value As NetconTextLayouts)
            _manager = value
        End Set
    End Property
End Class

Friend Class NetconTextLayouts
    Public Delegate Sub LayoutsChangedHandler()
    Public Event LayoutsChanged As LayoutsChangedHandler
    Private _layoutsDocument As New XmlDocument
    Private _userPreferences As App_Options_TRANSYT
    Public Sub New(ByVal userPreferencesIn As App_Options_TRANSYT)
        _userPreferences = userPreferencesIn
        LoadLayouts()

        ' An empty or unreadable stored string leaves no layouts, which triggers the built-in sets
        ' here. They are added only in memory and reach the options on the next SaveSettings.
        If Me.AllLayouts.Count = 0 Then
            For Each layoutXml As String In DefaultLayouts()
                AppendLayout(layoutXml)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Names pass through the translator, so the built-in names follow the current language. Only
    ''' Standard is flagged as the default.
    ''' </summary>
    Public Shared Function DefaultLayouts() As List(Of String)
        Return New List(Of String) From {(String.Format("<Layout><Name>{0}</Name><Default>false</Default>{1}</Layout>", Translator.Translate("None"), ResourceAssets.NetconTextSet_None)),
            (String.Format("<Layout><Name>{0}</Name><Default>true</Default>{1}</Layout>", Translator.Translate("Standard"), ResourceAssets.NetconTextSet_Standard)),
            (String.Format("<Layout><Name>{0}</Name><Default>false</Default>{1}</Layout>", Translator.Translate("Cruise speeds"), ResourceAssets.NetconTextSet_Lengths))}
    End Function
    ''' <summary>
    ''' Builds a new list of names in document order on every read, so changing the returned
    ''' collection does not alter the layouts.
    ''' </summary>
    Public ReadOnly Property AllLayouts() As ICollection(Of String)
        Get
            Dim names As New List(Of String)
            For Each layoutNode As XmlNode In _layoutsDocument.SelectNodes("Layouts/Layout")
                names.Add(layoutNode.SelectSingleNode("Name").InnerText)
            Next
            Return names
        End Get
    End Property

    Public Function IsDefaultLayout(ByVal layoutName As String) As Boolean
        Dim layoutNode As XmlNode = _layoutsDocument.SelectSingleNode("Layouts/Layout[Name='" & layoutName & "']")
        If layoutNode Is Nothing Then
            Throw New Exception(Translator.Translate("Missing netcon texts set"))
        End If
        ' Only the exact text true counts, so any other text, including True, gives False.
        Return layoutNode.SelectSingleNode("Default").InnerText = "true"
    End Function
    Public Sub AddLayout(ByVal layoutName As String, ByVal model As IModelObject)
        ' The length check runs on the sanitised name, so a name made only of special characters
        ' ends up empty and is rejected.
        layoutName = DataModelUtilities.UtilDataModelId.SanitiseId(layoutName, False)
        If layoutName.Length <= 0 Or layoutName.Length > 50 Then
            Throw New Exception(String.Format(Translator.Translate("Invalid Layout name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."), layoutName, 50))
        End If
        If _layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name='{0}']", layoutName)) IsNot Nothing Then
            ' A duplicate is reported to the user and ignored rather than thrown, unlike in
            ' RenameLayout.
            MessageBox.Show(Translator.Translate("Duplicate name - please try again."), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Dim outerXml As String = DataModelUtilities.UtilDataModelSerialisation.SerializeToString(model)
        Dim texts As XmlNode = _layoutsDocument.SelectSingleNode("Layouts")
        ' Appending through InnerXml re-parses the whole Layouts content, so the serialised model
        ' must be well-formed XML.
        texts.InnerXml &= (String.Format("<Layout><Name>{0}</Name><Default>false</Default>{1}</Layout>", layoutName, outerXml))
        Me.SaveSettings()
        RaiseEvent LayoutsChanged()
    End Sub

    Public Sub SaveLayoutTexts(ByVal layoutName As String, ByVal model As IModelObject)
        Dim layoutNode As XmlNode = _layoutsDocument.SelectSingleNode("Layouts/Layout[Name='" & layoutName & "']")
        If layoutNode Is Nothing Then
            Throw New Exception(Translator.Translate("Missing netcon texts Layout"))
        End If
        Dim outerXml As String = DataModelUtilities.UtilDataModelSerialisation.SerializeToString(model)
        Dim textsDocument As New XmlDocument
        textsDocument.LoadXml(outerXml)
        ' The model is expected to serialise with a Texts root. Only that element's children
        ' replace the stored ones, so the layout keeps its Name, its Default flag and its own
        ' Texts element.
        layoutNode.SelectSingleNode("Texts").InnerXml = textsDocument.SelectSingleNode("Texts").InnerXml

        Me.SaveSettings()
        RaiseEvent LayoutsChanged()
    End Sub
    Public Sub ReadLayoutTexts(ByVal layoutName As String, ByVal model As IModelObject)
        Dim layoutNode As XmlNode = _layoutsDocument.SelectSingleNode($"Layouts/Layout[Name='{layoutName}']")
        If layoutNode Is Nothing Then
            Throw New Exception(Translator.Translate("Missing netcon texts Layout"))
        End If
        ' The whole Texts element, tag included, is passed to the loader, matching the shape the
        ' model serialises to.
        Dim outerXml As String = layoutNode.SelectSingleNode("Texts").OuterXml

        DataModelUtilities.UtilDataModelSerialisation.LoadFromXml(outerXml, model)
    End Sub
    Public Sub RemoveLayout(ByVal layoutName As String)
        Dim layoutNode As XmlNode = _layoutsDocument.SelectSingleNode("Layouts/Layout[Name='" & layoutName & "']")
        If layoutNode Is Nothing Then
            Throw New Exception(Translator.Translate("Missing netcon texts Layout"))
        End If
        _layoutsDocument.SelectSingleNode("Layouts").RemoveChild(layoutNode)

        Me.SaveSettings()
        RaiseEvent LayoutsChanged()
    End Sub

    Public Sub RenameLayout(ByVal oldName As String, ByVal newName As String)
        newName = DataModelUtilities.UtilDataModelId.SanitiseId(newName, False)
        If newName.Length <= 0 Or newName.Length > 50 Then
            Throw New Exception(String.Format(Translator.Translate("Invalid Layout name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."), newName, 50))
        End If
        Dim layoutNode As XmlNode = _layoutsDocument.SelectSingleNode("Layouts/Layout[Name='" & oldName & "']")
        ' Both lookups run before either check, so renaming a layout to its current sanitised name
        ' finds the layout itself and throws as a duplicate.
        Dim existingNode As XmlNode = _layoutsDocument.SelectSingleNode("Layouts/Layout[Name='" & newName & "']")
        If layoutNode Is Nothing Then
            Throw New Exception(Translator.Translate("Missing Report Config Layout"))
        End If
        If existingNode IsNot Nothing Then
            Throw New Exception(Translator.Translate("Duplicate Layout Name"))
        End If
        layoutNode.SelectSingleNode("Name").InnerText = newName

        Me.SaveSettings()
        RaiseEvent LayoutsChanged()
    End Sub
    Public Sub SetDefaultLayout(ByVal layoutName As String)
        Dim layoutNode As XmlNode = _layoutsDocument.SelectSingleNode("Layouts/Layout[Name='" & layoutName & "']")
        If layoutNode Is Nothing Then
            Throw New Exception(Translator.Translate("Missing Report Config Layout"))
        End If
        ' Clearing every flag first leaves at most one default. For example, if Standard is the
        ' default, SetDefaultLayout("Cruise speeds") sets Standard to false and then Cruise speeds
        ' to true.
        For Each defaultNode As XmlNode In _layoutsDocument.SelectNodes("Layouts/Layout[Default='true']")
            defaultNode.SelectSingleNode("Default").InnerText = "false"
        Next
        layoutNode.SelectSingleNode("Default").InnerText = "true"
        Me.SaveSettings()
        RaiseEvent LayoutsChanged()
    End Sub


    Public Sub SaveSettings()
        ' Stores the entire document as one string, so every save rewrites all layouts.
        _userPreferences.Netcon_Text_Layouts = _layoutsDocument.InnerXml
    End Sub
    Public Sub LoadLayouts()
        _layoutsDocument.LoadXml("<Layouts></Layouts>")
        Dim layoutsNode As XmlNode = _layoutsDocument.SelectSingleNode("Layouts")
        Dim storedDocument As New XmlDocument
        ' A missing or malformed stored string is swallowed, which leaves storedDocument empty, so
        ' the loop below finds no layouts.
        Try
            storedDocument.LoadXml(_userPreferences.Netcon_Text_Layouts)
        Catch
        End Try
        For Each storedNode As XmlNode In storedDocument.SelectNodes("Layouts/Layout")
            ' Each node must be imported first, because a node from one XmlDocument cannot be
            ' appended to another.
            Dim importedNode As XmlNode = _layoutsDocument.ImportNode(storedNode, True)
            layoutsNode.AppendChild(importedNode)
        Next
        RaiseEvent LayoutsChanged()
    End Sub

    ''' <summary>
    ''' Assumes Name is the first child. On a clash with a sibling it appends one underscore, so
    ''' Standard becomes Standard_, and the new name is not checked again.
    ''' </summary>
    Private Sub EnsureUniqueName(ByVal parentNode As XmlNode, ByVal layoutNode As XmlNode)
        If parentNode.SelectSingleNode("Layout[Name='" & layoutNode.FirstChild.InnerText & "']") IsNot Nothing Then
            layoutNode.FirstChild.InnerXml &= "_"
        End If
    End Sub
    ''' <summary>
    ''' Only edits the in-memory document, and it neither saves nor raises LayoutsChanged.
    ''' </summary>
    Public Sub AppendLayout(ByVal layoutXml As String)
        Dim layoutsNode As XmlNode = _layoutsDocument.SelectSingleNode("Layouts")
        layoutsNode.InnerXml &= layoutXml
    End Sub

End Class
End Namespace
