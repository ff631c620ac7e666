Imports System.Xml
Imports TRANSYT.Utilities
Imports App.Presentation
Imports Utilities

Namespace TRANSYT_GUI.Forms
''' <summary>
''' Holds all report layouts in one XmlDocument with root Layouts. Each Layout has Name, Default and
''' Fields, and may have an External element. Every public change saves the whole document to
''' settings and raises LayoutsChanged.
''' </summary>
Friend Class ReportLayouts

    Public Event LayoutsChanged As LayoutsChangedHandler

    Public Delegate Sub LayoutsChangedHandler()

#Region "CONSTRUCTOR"

    ''' <param name="settingsIn">a TRANSYT Options setting object to be used for storing changes.</param>
    Public Sub New(settingsIn As App_Options_TRANSYT)

        _xmlDocument = New XmlDocument
        _settings = settingsIn

        ' LoadLayouts raises LayoutsChanged here, before any caller can have attached a handler.
        LoadLayouts()


        'if settings are empty - default to all fields being included
        If AllLayouts.Count = 0 Then
            ' The built-in catalogue is used only when nothing was loaded. AppendRawXml neither
            ' saves nor raises the event, so settings stay unchanged until a later edit saves.
            For Each layout As String In LayoutCatalog.BuildLayoutXml()
                AppendRawXml(layout)
            Next
        End If

    End Sub

#End Region ' CONSTRUCTOR

#Region "PUBLIC METHODS"


    ''' <summary>
    ''' Fetches a collection of all report configurator layouts by name.
    ''' </summary>
    Public ReadOnly Property AllLayouts As ICollection(Of String)
        Get
            Dim layouts As New List(Of String)

            For Each ly As XmlNode In _xmlDocument.SelectNodes("Layouts/Layout")
                layouts.Add(ly.SelectSingleNode("Name").InnerText)
            Next
            Return layouts
        End Get
    End Property


    ''' <summary>
    ''' Returns True if the layout name provided is set to default.
    ''' </summary>
    ''' <param name="layoutName">Name of the layout to check.</param>
    Public Function IsLayoutDefault(layoutName As String) As Boolean
        Dim nodeLay As XmlNode = _xmlDocument.SelectSingleNode("Layouts/Layout[Name='" & layoutName & "']")
        If nodeLay Is Nothing Then Throw New Exception(Localisation.Translator.Translate("Missing Report Config Layout"))
        ' Only the exact lowercase text "true" counts as default, matching what ConvertToXML and
        ' SetDefaultLayout write.
        If nodeLay.SelectSingleNode("Default").InnerText = "true" Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function ReadBooleanValue(layoutName As String, colTextWanted As String) As Boolean
        Try
            ' Any failure returns False: a missing layout, a missing column, or a Value that is
            ' not a boolean. The column is matched on any descendant element whose Name child
            ' equals colTextWanted.
            Return Convert.ToBoolean(_xmlDocument.SelectSingleNode("//Layout[Name='" & layoutName & "']//*[Name='" & colTextWanted & "']/Value").InnerXml)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True if the layout name provided is an External Layout.
    ''' </summary>
    ''' <param name="layoutName">Name of the layout to check.</param>
    Public Function IsExternalLayout(layoutName As String) As Boolean
        Dim nodeLay As XmlNode = _xmlDocument.SelectSingleNode("Layouts/Layout[Name='" & layoutName & "']")
        If nodeLay Is Nothing Then Throw New Exception(Localisation.Translator.Translate("Missing Report Configurator Layout"))
        ' The External element's presence alone marks a layout as external; its content is not
        ' read.
        If nodeLay.SelectSingleNode("External") Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Takes a StringBuilder of an XML String to be added to settings, a name for it. If the name provided 
    ''' is in-use then error messages are displayed and the settings saving aborted. If the name is 
    ''' available then saving is completed. 
    ''' </summary>
    ''' <param name="stringBuilder">String Builder containing the xml string to be saved.</param>
    ''' <param name="layout">Name to give the saved layout</param>
    Public Sub AddLayout(stringBuilder As System.Text.StringBuilder, layout As String)

        'Cleanse and Validate 
        layout = DataModelUtilities.UtilDataModelId.SanitiseId(layout, False)
        ' The length is checked after special characters are stripped, so the cleaned name must be
        ' 1 to 50 characters.
        If layout.Length <= 0 Or
            layout.Length > 50 Then
            Throw New Exception(String.Format(Localisation.Translator.Translate("Invalid Layout name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."), layout, 50))
        End If

        'Check existing does not exist, if so throw error.
        Dim nodelayout As XmlNode = _xmlDocument.SelectSingleNode($"Layouts/Layout[Name='{layout}']")


        If stringBuilder Is Nothing Or stringBuilder.Length = 0 Then
            Throw New Exception(Localisation.Translator.Translate("Report Configurator Fields Missing"))
        End If

        ' A duplicate name only shows a message and returns, with no save and no event.
        ' RenameLayout throws instead.
        If Not nodelayout Is Nothing Then
            MessageBox.Show(Localisation.Translator.Translate("Duplicate name - please try again."), Localisation.Translator.Translate("Report Configurator"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If


        'convert to xml node
        nodelayout = ConvertToXML(stringBuilder, layout)

        'Import node to the xml document
        nodelayout = _xmlDocument.ImportNode(nodelayout, True)

        'Append the xml node to the document root
        _xmlDocument.SelectSingleNode("Layouts").AppendChild(nodelayout)

        SaveSettings()

        RaiseEvent LayoutsChanged()

    End Sub

    ''' <summary>
    ''' Returns an XML object containing the Report Configurator Layout in the Report Config XML.
    ''' </summary>
    ''' <param name="layoutName">Name of the layout to return.</param>
    Public Function GetLayoutFields(layoutName As String) As XmlNode

        Dim NodeLay As XmlNode = _xmlDocument.SelectSingleNode($"Layouts/Layout[Name='{layoutName}']")
        If NodeLay Is Nothing Then Throw New Exception(Localisation.Translator.Translate("Missing Report Config Layout"))

        Return NodeLay.SelectSingleNode("Fields")
    End Function

#Region "Private Methods"

    ''' <summary>
    ''' Converts the string builder input to an XmlNode.
    ''' </summary>
    ''' <param name="stringBuilder">String to convert.</param>
    ''' <param name="layoutName">Name to be applied to the node.</param>
    Private Function ConvertToXML(stringBuilder As System.Text.StringBuilder, layoutName As String) As XmlNode
        Dim doc As New XmlDocument
        ' Name must stay the first child, because CheckExternalLayoutName reads FirstChild as the
        ' name. New layouts always start as non-default.
        doc.LoadXml("<Layout><Name></Name><Default>false</Default><Fields/></Layout>")
        Dim nodeLayout As XmlNode = doc.SelectSingleNode("Layout")

        'Set Name and Fields.
        nodeLayout.SelectSingleNode("Name").InnerText = layoutName
        nodeLayout.SelectSingleNode("Fields").InnerXml = stringBuilder.ToString

        Return nodeLayout
    End Function

    ''' <summary>
    ''' Deletes the layout by provided name. If no match is found then an exception is thrown.
    ''' </summary>
    ''' <param name="layoutName">Name of object to be deleted.</param>
    Public Sub RemoveLayout(layoutName As String)

        Dim nodLayout As XmlNode = _xmlDocument.SelectSingleNode("Layouts/Layout[Name='" & layoutName & "']")
        If nodLayout Is Nothing Then Throw New Exception(Localisation.Translator.Translate("Missing Report Config Layout"))

        _xmlDocument.SelectSingleNode("Layouts").RemoveChild(nodLayout)

        SaveSettings()

        RaiseEvent LayoutsChanged()

    End Sub

    Public Sub RenameLayout(existingName As String, newName As String)
        ' External layouts are skipped silently. A missing name still throws, from
        ' IsExternalLayout.
        If IsExternalLayout(existingName) = True Then Exit Sub

        'Cleanse and Validate 
        newName = DataModelUtilities.UtilDataModelId.SanitiseId(newName, False)
        If newName.Length <= 0 Or
            newName.Length > 50 Then
            Throw New Exception(String.Format(Localisation.Translator.Translate("Invalid Layout name ""{0}"", ensure it is not longer than {1} characters and is longer than 0 after special characters are removed."), newName, 50))
        End If

        Dim existingNameNode As XmlNode = _xmlDocument.SelectSingleNode("Layouts/Layout[Name='" & existingName & "']")
        Dim newNameNode As XmlNode = _xmlDocument.SelectSingleNode("Layouts/Layout[Name='" & newName & "']")

        If existingNameNode Is Nothing Then Throw New Exception(Localisation.Translator.Translate("Missing Report Config Layout"))
        If Not newNameNode Is Nothing Then Throw New Exception(Localisation.Translator.Translate("Duplicate Layout Name"))

        existingNameNode.SelectSingleNode("Name").InnerText = newName

        SaveSettings()

        RaiseEvent LayoutsChanged()

    End Sub

    Public Sub SetDefaultLayout(layoutName As String)
        Dim nodelayout As XmlNode = _xmlDocument.SelectSingleNode("Layouts/Layout[Name='" & layoutName & "']")
        If nodelayout Is Nothing Then Throw New Exception(Localisation.Translator.Translate("Missing Report Config Layout"))

        ' Clears every existing flag so at most one layout is default afterwards, external ones
        ' included.
        For Each lay As XmlNode In _xmlDocument.SelectNodes("Layouts/Layout[Default='true']")
            lay.SelectSingleNode("Default").InnerText = "false"
        Next

        nodelayout.SelectSingleNode("Default").InnerText = "true"

        SaveSettings()

        RaiseEvent LayoutsChanged()

    End Sub

    Public Sub UpdateLayout(stringBuilder As System.Text.StringBuilder, layoutName As String)

        If IsExternalLayout(layoutName) = True Then Exit Sub

        Dim oldLayout As XmlNode = _xmlDocument.SelectSingleNode($"Layouts/Layout[Name='{layoutName}']")
        If oldLayout Is Nothing Then Throw New Exception(Localisation.Translator.Translate("Missing Report Config Layout"))

        'Set default flag
        Dim useAsDefault As Boolean
        ' Read before the rewrite, because ConvertToXML resets Default to false.
        useAsDefault = IsLayoutDefault(layoutName)

        'Convert to xml node
        If stringBuilder Is Nothing Or stringBuilder.Length = 0 Then
            Throw New Exception(Localisation.Translator.Translate("Report Configurator Fields Missing"))
        End If
        ' Replacing InnerXml keeps the Layout node in place, so the layout order is unchanged.
        oldLayout.InnerXml = ConvertToXML(stringBuilder, layoutName).InnerXml

        'set default flag
        If useAsDefault = True Then
            ' SetDefaultLayout also saves and raises the event, so the else branch does both only
            ' when it is not called.
            SetDefaultLayout(layoutName)
        Else
            SaveSettings()

            RaiseEvent LayoutsChanged()
        End If

    End Sub

    Public Sub SaveSettings()
        _xmlDocument.CloneNode(True)

        ' External layouts are written here too. LoadLayouts drops them on the next load and
        ' merges them again from the external settings.
        _settings.ReportConfigurator_Layouts = _xmlDocument.InnerXml
    End Sub

    Public Sub LoadLayouts()
        'empties xml doc.
        _xmlDocument.LoadXml("<Layouts></Layouts>")

        Dim root As XmlNode = _xmlDocument.SelectSingleNode("Layouts")

        'Import the settings into our xmlDocument
        Dim userXML As New XmlDocument

        ' Empty or invalid settings leave userXML empty, so no layouts are imported.
        Try
            userXML.LoadXml(_settings.ReportConfigurator_Layouts)
        Catch
            'this happens when settings for this haven't been set to anything.
        End Try

        For Each mochaNode As XmlNode In userXML.SelectNodes("Layouts/Layout")
            ' The node belongs to userXML and must be imported before it can be appended here.
            Dim TrackingNode As XmlNode = _xmlDocument.ImportNode(mochaNode, True)
            root.AppendChild(TrackingNode)
        Next

        'ON LOAD OF APP 
        ' Delete any user created layouts that duplicate the name of external layouts.

        For Each layoutName As String In New List(Of String)(AllLayouts)
            ' Layouts saved with an External element are removed so external layouts come only
            ' from the external settings. Each removal also saves and raises the event.
            If IsExternalLayout(layoutName) Then
                RemoveLayout(layoutName)
            End If
        Next

        ' Load in External Settings
        Dim xmlExternal As New XmlDocument
        Try
            xmlExternal.LoadXml(_settings.ReportConfigurator_Layouts_External)
        Catch

        End Try

        For Each mochaNode As XmlNode In xmlExternal.SelectNodes("Layouts/Layout")
            Dim externalNode As XmlNode = _xmlDocument.ImportNode(mochaNode, True)
            ' if a layout name already exists prior to the external layout being added then increment name
            CheckExternalLayoutName(root, externalNode)
            root.AppendChild(externalNode)
        Next

        'check if any of the layouts are default in the user settings
        For Each layoutName As String In New List(Of String)(AllLayouts)
            ' The first user layout flagged default is reapplied. This clears the flags on
            ' external layouts, so a user default wins over external ones.
            If IsLayoutDefault(layoutName) = True _
                And IsExternalLayout(layoutName) = False Then
                SetDefaultLayout(layoutName)
                Exit For
            End If
        Next

        RaiseEvent LayoutsChanged()
    End Sub

    Private Sub CheckExternalLayoutName(defaultNode As XmlNode, externalNode As XmlNode)
        If Not defaultNode.SelectSingleNode("Layout[Name='" & externalNode.FirstChild.InnerText & "']") Is Nothing Then
            externalNode.FirstChild.InnerXml += "_"
        End If
    End Sub

#End Region

#End Region

#Region "PRIVATE METHODS"

    Public Sub AppendRawXml(layout As String)

        Dim fieldNode As XmlNode = _xmlDocument.SelectSingleNode("Layouts")
        ' Appending to InnerXml reparses all children, so layout must be a well-formed Layout
        ' fragment. Node references taken earlier no longer belong to the document.
        fieldNode.InnerXml += layout

    End Sub

#End Region '"PRIVATE METHODS"

#Region "ATTRIBUTES"

    Private _xmlDocument As XmlDocument
    Private _settings As App_Options_TRANSYT

#End Region ' ATTRIBUTES

End Class
End Namespace
