' Keeps the columns a data grid shows for one schema element, each a DataGridXmlField keyed by its
' XPath relative to that element. Fields added one by one are checked against the schema tree;
' invalid paths are dropped and duplicates throw. Fields read from a saved layout node skip that
' check. A layout is written out as an XML Layout node and read back only when its stored XPath
' equals the element's lookup. Relative paths between elements are built by removing their shared
' lookup prefix and climbing with "..".
Imports Framework.DataFileNS
Imports FrameworkGui.Controls.DataGridFileBound
Imports Core
Imports Utilities
Imports SchemaModel
Imports App.Base
Imports Localisation

Namespace DataGridLayouts
Public Class FieldLayout
    Dim _dataFile As DataFile
    Dim _xschema As SchemaElement = Nothing
    ''' <summary>
    ''' Keyed by XPath, so each path appears at most once; Fields returns the dictionary's live
    ''' value collection.
    ''' </summary>
    Dim _fields As New Dictionary(Of String, DataGridXmlField)
    Dim _forceShow As Boolean = False

    Public Property Fields() As ICollection(Of DataGridXmlField)
        Get
            Return _fields.Values
        End Get
        Set(value As ICollection(Of DataGridXmlField))
            ' Each incoming field goes through AddField: invalid ones are skipped silently, and a
            ' duplicate throws partway, leaving the fields added before it.
            _fields.Clear()
            For Each n In value
                AddField(n)
            Next
        End Set
    End Property

    Public ReadOnly Property xschema() As SchemaElement
        Get
            Return _xschema
        End Get
    End Property

    Public ReadOnly Property ForceShow As Boolean
        Get
            Return _forceShow
        End Get
    End Property

    Public Function MatchesName(ByVal elementName As String) As Boolean
        ' True when the name is the element's own or appears as a whole segment inside its lookup;
        ' for lookup "/A/B/C", "B" matches via "/B/".
        Return _xschema.Name = elementName Or _xschema.Lookup.Contains(String.Format("/{0}/", elementName))
    End Function
    Public Sub AddSchemaElement(ByVal targetSchema As SchemaElement)
        ' Turns the target's absolute lookup into a path relative to this layout's element before
        ' adding it.
        Dim relativeTo = FieldLayout.GetRelativeXPath(xschema, targetSchema)
        AddXpath(relativeTo)
    End Sub
    Public Sub AddXpath(ByVal xpath As String)
        AddField(New DataGridXmlField(xpath))
    End Sub
    Public Sub AddField(ByVal dataGridField As DataGridXmlField)
        ' Paths that do not resolve from this element are ignored without error, although
        ' validation itself can throw for an unindexed repeating child.
        If FieldLayout.ValidateXPath(dataGridField.XPath, xschema) Then
            If _fields.ContainsKey(dataGridField.XPath) Then
                Throw New Exception(String.Format(Translator.Translate("This field is already in the data grid.{0}{0} If you cannot see it this may be because the field is not applicable to the current item or file, or it may be turned off elsewhere."), vbNewLine))
            Else
                _fields.Add(dataGridField.XPath, dataGridField)
            End If
        End If
    End Sub

    Public Sub RemoveField(ByVal xpath As String)
        If Not _fields.ContainsKey(xpath) Then Throw New Exception("Cannot remove field, it does not exist!")
        _fields.Remove(xpath)
    End Sub

    Public Sub New(ByVal dataFileIn As DataFile, ByVal xschemaIn As SchemaElement)
        Me.New(dataFileIn, xschemaIn, False)
    End Sub
    Public Sub New(ByVal dataFileIn As DataFile, ByVal xschemaIn As SchemaElement, forceShowIn As Boolean)
        Me._dataFile = dataFileIn
        Me._xschema = xschemaIn
        _forceShow = forceShowIn
    End Sub

    Public Sub LoadFromXml(ByVal layoutNode As System.Xml.XmlNode)
        ' Refuses a layout that was saved for a different element.
        If layoutNode.SelectSingleNode("XPath").InnerText <> Me._xschema.Lookup Then Throw New Exception("Error, Layout not valid for this node")

        _fields.Clear()
        For Each fieldNode As System.Xml.XmlNode In layoutNode.SelectNodes("Fields/Field")
            Dim s As String = fieldNode.InnerText
            ' Saved fields are stored without validation, and a repeated Field entry makes
            ' Dictionary.Add throw.
            _fields.Add(s, New DataGridXmlField(s))
        Next

    End Sub
    Public Function CreateLayoutNode(ByVal layoutName As String) As Xml.XmlNode
        Dim layoutDoc As New Xml.XmlDocument
        ' Every layout written here has Default set to false and UseInReports set to true; only
        ' Name, XPath and Fields vary.
        layoutDoc.LoadXml("<Layout><Name></Name><Default>false</Default><XPath/><Fields/><UseInReports>true</UseInReports></Layout>")
        Dim layoutNode As Xml.XmlNode = layoutDoc.SelectSingleNode("Layout")
        layoutNode.SelectSingleNode("Name").InnerText = layoutName
        layoutNode.SelectSingleNode("XPath").InnerText = _xschema.Lookup
        Dim fieldsNode As Xml.XmlNode = layoutNode.SelectSingleNode("Fields")
        For Each field As DataGridXmlField In _fields.Values
            ' Each field becomes one Field element, in the dictionary's enumeration order.
            fieldsNode.InnerXml &= "<Field>" & field.XPath & "</Field>"
        Next

        Return layoutNode
    End Function
    Public Sub ClearFields()
        _fields.Clear()
    End Sub

    Public Sub LoadDefaultFields()
        ' Replaces every current field with the utility's defaults for this element, each one
        ' validated by AddField.
        ClearFields()
        For Each field As DataGridXmlField In UtilityRegistry.UtilDataGrid.GetDataGridFields(_dataFile, xschema)
            AddField(field)
        Next
    End Sub


    Private Shared Function ValidateXPath(ByVal xpath As String, ByVal schema As SchemaElement) As Boolean
        ' Splits the path into steps; for example "../B/C" becomes "..", "B", "C".
        Return FieldLayout.ValidateXPath(New List(Of String)(Split(xpath, "/")), schema)
    End Function

    Private Shared Function ValidateXPath(ByVal pathParts As List(Of String), ByVal schema As SchemaElement) As Boolean
        ' Each recursive call consumes one step, so a ".." that climbs past an element whose
        ' Parent is Nothing ends here with an exception.
        If schema Is Nothing Then Throw New ArgumentException("Missing Schema Element")

        ' All steps resolved means the path is valid.
        If pathParts.Count = 0 Then
            Return True
        ElseIf pathParts(0) = ".." Then
            pathParts.RemoveAt(0)
            Return FieldLayout.ValidateXPath(pathParts, schema.Parent)
        Else
            Dim fromStartOK As Boolean = False
            ' An indexed step such as "B[2]" is reduced to "B" and marked as explicitly indexed.
            If pathParts(0).Contains("[") Then
                pathParts(0) = pathParts(0).Substring(0, pathParts(0).IndexOf("["))
                fromStartOK = True
            End If

            If Not schema.Children.ContainsKey(pathParts(0)) Then
                Return False
            Else
                Dim child As SchemaElement = schema.Children(pathParts(0))
                ' A child that can repeat must be indexed unless the utility allows an unindexed
                ' repeat; this case throws rather than returning False.
                If child.MinMaxPresent AndAlso Not UtilityRegistry.UtilDataGrid.AllowsUnindexedRepeat(pathParts, schema) And Not fromStartOK Then Throw New Exception("Invalid Field Item, Multiple can occur")
                pathParts.RemoveAt(0)
                Return FieldLayout.ValidateXPath(pathParts, child)
            End If
        End If

    End Function

    Private Shared Function GetRelativeXPath(ByVal baseSchema As SchemaElement, ByVal targetSchema As SchemaElement) As String
        ' The target is the path walked to, and the layout's base element is the starting point.
        Dim fromLookup As String = targetSchema.Lookup
        Dim toLookup As String = baseSchema.Lookup
        Dim returnList As New List(Of String)(Split(fromLookup, "/"))
        Dim toList As New List(Of String)(Split(toLookup, "/"))
        Return FieldLayout.GetRelativeXPath(returnList, toList)
    End Function

    Private Shared Function GetRelativeXPath(ByVal listFrom As List(Of String), ByVal listTo As List(Of String)) As String
        ' Shared leading segments are dropped, then one ".." is emitted per remaining base
        ' segment, followed by the target's remaining segments; base "/A/B/C" and target
        ' "/A/B/D/E" leave ["C"] and ["D","E"], giving "/../D/E", trimmed to "../D/E".
        If listFrom.Count > 0 And listTo.Count > 0 AndAlso listFrom(0) = listTo(0) Then
            listFrom.RemoveAt(0)
            listTo.RemoveAt(0)
            Return FieldLayout.GetRelativeXPath(listFrom, listTo)
        Else
            Dim returnString As String = ""
            For Each s In listTo
                returnString &= "/.."
            Next
            For Each s In listFrom
                returnString &= "/" & s
            Next
            returnString = returnString.Trim("/")
            Return returnString
        End If
    End Function

End Class
End Namespace
