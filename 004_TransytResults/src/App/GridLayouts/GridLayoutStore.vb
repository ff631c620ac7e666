' Keeps saved grid layouts as Layout elements under one Layouts root in an in-memory XML document,
' and finds them by name or by data model XPath. Layouts come from two option strings: the user's
' stored layouts and an external set, which replaces any stored copy marked External on each load.
' Add, remove, rename and the two toggles each change the document, write its whole XML back
' through SaveToOptions and raise LayoutsChanged. Loading and construction drop layouts the
' application schema cannot resolve, and repeated names, so that lookups by name find a single
' node.
Imports App.Base
Imports App.Common
Imports App.Serialization
Imports DataGridLayouts
Imports Framework.Utilities
Imports Utilities

Namespace App.GridLayouts
Friend Class GridLayoutStore
    Public Delegate Sub LayoutsChangedHandler()
    ''' <summary>
    ''' Raised after each add, remove, rename or toggle and at the end of LoadLayouts; removals
    ''' during validation raise it once per removed layout.
    ''' </summary>
    Public Event LayoutsChanged As LayoutsChangedHandler
    ''' <summary>
    ''' After LoadLayouts the root is one Layouts element; the code reads Name, XPath, Default and
    ''' Fields/Field from each Layout child, and UseInReports and External where present.
    ''' </summary>
    Private layoutsDocument As New System.Xml.XmlDocument
    Dim options As App_Options
    Public Sub New(settingsIn As App_Options)
        options = settingsIn
        ' Options must be set before this call because LoadLayouts reads both option strings.
        ' Built-in layouts are seeded only when nothing loaded or survived validation. They are
        ' not saved here, because AppendLayoutXml changes only the document, so they reach the
        ' options on the next mutating call. Validation runs again because the seeded layouts have
        ' not been checked yet.
        LoadLayouts()

        If AllLayouts.Count = 0 Then
            For Each a In UtilityRegistry.UtilGrid.GetLayouts()
                AppendLayoutXml(a)
            Next
        End If
        ValidateLayouts()
    End Sub

    Public Function GetLayoutNamesForSchema(ByVal fieldLayout As FieldLayout) As System.Collections.Generic.ICollection(Of String)
        Dim _result As New List(Of String)
        If fieldLayout Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Data Grid Fields Missing"))

        ' Matches the XPath element text exactly against the schema lookup; the list is empty when
        ' no layout matches.
        For Each a As System.Xml.XmlNode In layoutsDocument.SelectNodes(String.Format("Layouts/Layout[XPath={0}]", XPathLiteral(fieldLayout.xschema.Lookup)))
            _result.Add(a.SelectSingleNode("Name").InnerText)
        Next
        Return _result
    End Function

    Public Function GetLayoutNamesForXPath(ByVal dataModelId As String) As System.Collections.Generic.ICollection(Of String)
        Dim _result As New List(Of String)
        For Each a As System.Xml.XmlNode In layoutsDocument.SelectNodes(String.Format("Layouts/Layout[XPath={0}]", XPathLiteral(dataModelId)))
            _result.Add(a.SelectSingleNode("Name").InnerText)
        Next
        Return _result
    End Function

    Public ReadOnly Property AllLayouts() As System.Collections.Generic.ICollection(Of String)
        Get
            Dim _result As New List(Of String)
            For Each a As System.Xml.XmlNode In layoutsDocument.SelectNodes("Layouts/Layout")
                _result.Add(a.SelectSingleNode("Name").InnerText)
            Next
            Return _result
        End Get
    End Property

    Public Function IsDefaultLayout(ByVal gridName As String) As Boolean
        ' The name lookup uses XPath string equality, so it is exact; when names repeat, the first
        ' node in document order wins.
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(gridName)))
        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))

        ' Only the exact text "true" counts; "True" or "1" reads as false.
        Return layoutNode.SelectSingleNode("Default").InnerText = "true"
    End Function

    Public Function IsUsedInReports(ByVal gridName As String) As Boolean
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(gridName)))
        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))

        ' A layout without a UseInReports element counts as not used in reports;
        ' ToggleUseInReports adds the element the first time it runs.
        If layoutNode.SelectSingleNode("UseInReports") Is Nothing Then
            Return False
        Else
            Return layoutNode.SelectSingleNode("UseInReports").InnerText = "true"
        End If

    End Function

    Public Function IsExternal(ByVal gridName As String) As Boolean
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(gridName)))
        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))

        ' Only the element's presence matters, so an External element containing "false" still
        ' marks the layout external.
        If layoutNode.SelectSingleNode("External") Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function GetXPath(ByVal gridName As String) As String
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(gridName)))
        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))

        Return layoutNode.SelectSingleNode("XPath").InnerText
    End Function

    Public Function GetLayoutFields(ByVal gridName As String) As System.Collections.Generic.ICollection(Of String)
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(gridName)))
        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))

        Dim _result As New List(Of String)
        ' Field texts are relative lookups; ValidateLayouts appends each one to the layout's XPath
        ' to check it.
        For Each field As System.Xml.XmlNode In layoutNode.SelectNodes("Fields/Field")
            _result.Add(field.InnerText)
        Next
        Return _result
    End Function

    Public Sub AddLayout(ByVal fieldLayout As FieldLayout, ByVal layoutName As String)
        ' The name is sanitised before the length check and the duplicate lookup, so the stored
        ' name can differ from the argument. For example, a name that is still 51 characters long
        ' after sanitising is rejected by the 50-character limit.
        layoutName = DataModelUtilities.UtilDataModelId.SanitiseId(layoutName, False)
        If (layoutName.Length <= 0 Or layoutName.Length > GridLayoutStore.nameLength) Then Throw New System.Exception(String.Format(Localisation.Translator.Translate("Invalid Layout name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."), layoutName, GridLayoutStore.nameLength))
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(layoutName)))
        If fieldLayout Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Data Grid Fields Missing"))
        If layoutNode IsNot Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Duplicate Grid Layout"))

        layoutNode = fieldLayout.CreateLayoutNode(layoutName)
        ' ImportNode gives a deep copy owned by layoutsDocument, which AppendChild requires.
        layoutNode = layoutsDocument.ImportNode(layoutNode, True)
        layoutsDocument.SelectSingleNode("Layouts").AppendChild(layoutNode)

        SaveToOptions()
        RaiseEvent LayoutsChanged()
    End Sub

    Public Sub ApplyLayout(ByVal fieldLayout As FieldLayout, ByVal layoutName As String)
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(layoutName)))
        If fieldLayout Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Data Grid Fields Missing"))
        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))

        ' Copies the layout into the field layout only; the store is not changed and no event is
        ' raised.
        fieldLayout.LoadFromXml(layoutNode)
    End Sub

    Public Sub ApplyDefaultLayout(ByVal fieldLayout As FieldLayout)
        ' Looks for the layout marked default for this schema; with none, the field layout falls
        ' back to its own default fields.
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[XPath={0} and Default='true']", XPathLiteral(fieldLayout.xschema.Lookup)))

        If layoutNode IsNot Nothing Then
            fieldLayout.LoadFromXml(layoutNode)
        Else
            fieldLayout.LoadDefaultFields()
        End If
    End Sub

    Public Sub RemoveLayout(ByVal layoutName As String)
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(layoutName)))
        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))

        ' Removes only the first node with this name; ValidateLayouts calls it repeatedly to thin
        ' out repeated names.
        layoutsDocument.SelectSingleNode("Layouts").RemoveChild(layoutNode)
        SaveToOptions()
        RaiseEvent LayoutsChanged()
    End Sub

    Public Sub RenameLayout(ByVal existingLayoutName As String, ByVal newLayoutName As String)
        newLayoutName = DataModelUtilities.UtilDataModelId.SanitiseId(newLayoutName, False)
        If (newLayoutName.Length <= 0 Or newLayoutName.Length > GridLayoutStore.nameLength) Then Throw New System.Exception(String.Format(Localisation.Translator.Translate("Invalid Layout name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."), newLayoutName, GridLayoutStore.nameLength))
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(existingLayoutName)))
        Dim duplicateNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(newLayoutName)))

        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))
        If duplicateNode IsNot Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Duplicate Layout Name"))

        ' Only the Name text changes, and XPath, Default and fields stay as they were. The
        ' duplicate check uses the sanitised name, so renaming a layout to its own current name
        ' finds itself and throws.
        layoutNode.SelectSingleNode("Name").InnerText = newLayoutName
        SaveToOptions()
        RaiseEvent LayoutsChanged()
    End Sub

    Public Sub ToggleDefaultLayout(ByVal layoutName As String)
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(layoutName)))
        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))
        Dim dataModelId As String = layoutNode.SelectSingleNode("XPath").InnerText

        ' Example: layouts A and B share XPath X and A is the default. Toggling B clears A's
        ' Default and then sets B's, so turning a default on leaves one per XPath. Toggling B
        ' again leaves X without a default, and ApplyDefaultLayout then loads the default fields.
        If layoutNode.SelectSingleNode("Default").InnerText = "true" Then
            layoutNode.SelectSingleNode("Default").InnerText = "false"
        Else
            For Each a As System.Xml.XmlNode In layoutsDocument.SelectNodes(String.Format("Layouts/Layout[XPath={0} and Default='true']", XPathLiteral(dataModelId)))
                a.SelectSingleNode("Default").InnerText = "false"
            Next
            layoutNode.SelectSingleNode("Default").InnerText = "true"
        End If
        SaveToOptions()
        RaiseEvent LayoutsChanged()
    End Sub

    Public Sub ToggleUseInReports(ByVal layoutName As String)
        Dim layoutNode As System.Xml.XmlNode = layoutsDocument.SelectSingleNode(String.Format("Layouts/Layout[Name={0}]", XPathLiteral(layoutName)))
        If layoutNode Is Nothing Then Throw New System.Exception(Localisation.Translator.Translate("Missing Grid Layout"))
        Dim dataModelId As String = layoutNode.SelectSingleNode("XPath").InnerText

        If layoutNode.SelectSingleNode("UseInReports") IsNot Nothing Then
            layoutNode.SelectSingleNode("UseInReports").InnerText = XmlHelpers.UtilXmlIO.WriteBoolean(Not XmlHelpers.UtilXmlIO.ReadBoolean(layoutNode.SelectSingleNode("UseInReports")))
        Else
            ' Appending to InnerXml re-parses the layout's children with the new element last; a
            ' first toggle therefore always turns the flag on.
            layoutNode.InnerXml += "<UseInReports>true</UseInReports>"
        End If

        SaveToOptions()
        RaiseEvent LayoutsChanged()
    End Sub

    Public Sub SaveToOptions()
        Dim snapshot As System.Xml.XmlNode = layoutsDocument.CloneNode(True)

        ' Writes the whole document, including any external layouts loaded at the time;
        ' LoadLayouts strips their stored copies on the next load.
        options.Grid_Layouts = layoutsDocument.InnerXml
    End Sub

    Public Sub LoadLayouts()
        ' Resetting the document makes a reload replace the current layouts instead of adding to
        ' them.
        layoutsDocument.LoadXml("<Layouts></Layouts>")

        Dim root = layoutsDocument.SelectSingleNode("Layouts")
        Dim storedDocument As New System.Xml.XmlDocument
        Try
            ' If the stored string does not parse, the error is swallowed and the loop below finds
            ' no Layout nodes, so no stored layouts load.
            storedDocument.LoadXml(options.Grid_Layouts)
        Catch : End Try

        For Each storedNode As System.Xml.XmlNode In storedDocument.SelectNodes("Layouts/Layout")
            Dim importedNode As System.Xml.XmlNode = layoutsDocument.ImportNode(storedNode, True)
            root.AppendChild(importedNode)
        Next

        ' Names are copied first because RemoveLayout changes the document during the walk. Stored
        ' copies of external layouts are dropped so the fresh external set below replaces them and
        ' does not double them. Each removal also saves and raises the event.
        For Each layoutName As String In New List(Of String)(Me.AllLayouts)
            If IsExternal(layoutName) Then
                RemoveLayout(layoutName)
            End If
        Next

        Dim doc As New System.Xml.XmlDocument
        Try
            ' A parse failure is swallowed here as well, leaving only the stored layouts.
            doc.LoadXml(options.Grid_Layouts_External)
        Catch
        End Try

        Dim toImport As System.Xml.XmlNode
        For Each layoutNode As System.Xml.XmlNode In doc.SelectNodes("Layouts/Layout")
            toImport = layoutsDocument.ImportNode(layoutNode, True)
            root.AppendChild(toImport)
        Next

        ' Validation runs after both sets are merged, so external layouts are checked too, and a
        ' name repeated across the two sets collapses to one node.
        ValidateLayouts()

        RaiseEvent LayoutsChanged()
    End Sub

    Private Sub ValidateLayouts()

        'look for invalid grid layouts
        Dim layoutNamesToDelete As New List(Of String)
        ' A layout is dropped if its XPath or any of its fields cannot be resolved in the schema.
        ' A FindSchemaNode exception counts as unresolved too. Names are collected first so the
        ' document is not changed while it is walked.
        For Each layoutName In New List(Of String)(AllLayouts)
            Dim xpath = GetXPath(layoutName)
            Try
                AppHost.ElvitroApplication.Schema.FindSchemaNode(xpath)
                For Each fieldLookup In GetLayoutFields(layoutName)
                    ' Example: with XPath "P" and field "F", the path checked is "P/F"; a Nothing
                    ' result throws into the Catch below, which queues the layout for removal.
                    If AppHost.ElvitroApplication.Schema.FindSchemaNode(xpath & "/" & fieldLookup) Is Nothing Then
                        Throw New Exception("bad layout")
                    End If
                Next
            Catch
                layoutNamesToDelete.Add(layoutName)
            End Try
        Next
        For Each layoutName In layoutNamesToDelete
            RemoveLayout(layoutName)
        Next


        'Remove layouts whose names are not unique
        Do
            ' Each pass removes one node for every name that appears more than once, and the loop
            ' repeats until a pass finds none, so one layout per name remains. Example: with three
            ' nodes named A, the first pass removes one, the second removes another, and the third
            ' finds A once and exits.
            Dim duplicatesByCaseInsesitiveComparison As New List(Of String)
            For Each layout As String In AllLayouts
                Dim caseInsensitiveMatch = layout
                If AllLayouts.Where(Function(s) s = caseInsensitiveMatch).Count > 1 AndAlso duplicatesByCaseInsesitiveComparison.Contains(caseInsensitiveMatch) = False Then
                    duplicatesByCaseInsesitiveComparison.Add(caseInsensitiveMatch)
                End If
            Next
            For Each duplicatename In duplicatesByCaseInsesitiveComparison
                RemoveLayout(duplicatename)
            Next
            If duplicatesByCaseInsesitiveComparison.Count = 0 Then Exit Do
        Loop
    End Sub

    Public Sub AppendLayoutXml(ByVal xmlData As String)
        Dim root As System.Xml.XmlNode = layoutsDocument.SelectSingleNode("Layouts")
        ' Appends a raw fragment to the root, so the string must be well-formed Layout XML. It
        ' does not save, raise the event or validate; the constructor validates afterwards.
        root.InnerXml += xmlData
    End Sub

    ''' <summary>
    ''' Builds an XPath 1.0 string literal, which has no escape character. a'b has no double quote,
    ''' so it becomes "a'b". a'b"c has both quote kinds, so each ' is split out and the result is
    ''' concat('a',"'",'b"c'). Nothing becomes ''.
    ''' </summary>
    Private Shared Function XPathLiteral(ByVal value As String) As String
        If value Is Nothing Then value = ""
        If Not value.Contains("'") Then Return "'" & value & "'"
        If Not value.Contains("""") Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

    ''' <summary>
    ''' Maximum length of a sanitised layout name, checked by AddLayout and RenameLayout.
    ''' </summary>
    Private Const nameLength As Integer = 50
End Class
End Namespace
