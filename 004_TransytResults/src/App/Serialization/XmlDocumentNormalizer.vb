' Repairs an XML document against the application schema and reports what it changed.
' SyncNodeWithSchema fixes structure recursively: it adds missing attributes and required child
' elements, trims surplus ones, drops unknown elements and rebuilds the children in schema-item
' order. NormalizeNodeValues walks the tree coercing element text to its schema type and range,
' and both methods record each correction as a row in a ChangeLog. ValidateDocument checks a
' document against the compiled XSD, gathering errors through the shared Handler into a shared
' table that is handed to the overridable OnValidationFailed hook.
Imports System.Xml
Imports System.Xml.Schema
Imports SchemaModel
Imports App.Common
Imports Localisation
Imports XmlUtilities


Namespace App.Serialization
    Friend Class XmlDocumentNormalizer

#Region "Constructor"

        Protected Friend Sub New()
        End Sub

#End Region

#Region "Fields"

        ''' <summary>
        ''' Shared across all instances because the shared Handler writes into it; ValidateDocument
        ''' replaces it with a fresh one-column table before each check, so it holds only the latest
        ''' run's errors.
        ''' </summary>
        Private Shared pDataTable As New DataTable

#End Region

#Region "Update XmlDocument to have all Children"

        ''' <summary>
        ''' Add all missing Attributes and Data Items
        ''' </summary>
        Public Sub SyncNodeWithSchema(ByVal xmlDocument As XmlDocument, ByVal xmlNode As XmlNode, ByVal xmlSchemaSpec As SchemaElement,
                                      ByVal validationCheck As ChangeLog)

            ' Add missing attributes
            If Not xmlSchemaSpec.ComplexSchemaNode Is Nothing Then
                ' Only attributes declared by the complex schema node are considered; existing
                ' attributes are never overwritten, and the cast below requires xmlNode to be an
                ' element.
                For Each xmlSchemaNode As XmlNode In xmlSchemaSpec.ComplexSchemaNode.SelectNodes("xs:attribute", AppHost.ElvitroApplication.Schema.DocNameSpaceManager)
                    Dim attributeName As String = xmlSchemaNode.Attributes("name").Value
                    If xmlNode.Attributes(attributeName) Is Nothing Then
                        DirectCast(xmlNode, XmlElement).SetAttribute(attributeName, UtilXml.GetAttributeDefaultValue(xmlSchemaNode))
                        validationCheck.AddChange(xmlSchemaSpec.DisplayName, attributeName, "-", "-", Translator.Translate("Missing"), Translator.Translate("New Attribute Added"))
                    End If
                Next
            End If

            ' Make a dictionary of XmlNodes that Match
            Dim dictXmlNode As New Dictionary(Of String, List(Of XmlNode))
            ' Groups existing children by local name, keeping duplicates in document order; text
            ' nodes are skipped so they stay attached, and prefixes play no part in matching.
            For Each xmlNodeChild As XmlNode In xmlNode
                If xmlNodeChild.Name <> "#text" Then
                    If dictXmlNode.ContainsKey(xmlNodeChild.LocalName) Then
                        dictXmlNode(xmlNodeChild.LocalName).Add(xmlNodeChild)
                    Else
                        Dim listXmlNode As New List(Of XmlNode)
                        listXmlNode.Add(xmlNodeChild)
                        dictXmlNode.Add(xmlNodeChild.LocalName, listXmlNode)
                    End If
                End If
            Next

            ' Delete existing child nodes
            Dim listChildren As New List(Of XmlNode)
            ' Detaching goes through a separate list because removing from the live ChildNodes
            ' while enumerating it would skip nodes; only text nodes remain attached after this.
            For Each xmlNodeChild As XmlNode In xmlNode.ChildNodes
                If xmlNodeChild.Name <> "#text" Then
                    listChildren.Add(xmlNodeChild)
                End If
            Next
            For Each xmlNodeChild As XmlNode In listChildren
                xmlNode.RemoveChild(xmlNodeChild)
            Next

            ' Write in all the correct children
            For Each xmlSchemaSpecItem As SchemaElement In xmlSchemaSpec.Children.Values
                ' Children are appended in the order Children.Values yields, which fixes the
                ' rebuilt element's child order; attribute entries are skipped because they were
                ' handled above.
                If xmlSchemaSpecItem.SchemaNode.Name <> "xs:attribute" Then
                    Dim listXmlNodes As List(Of XmlNode) = Nothing
                    If dictXmlNode.ContainsKey(xmlSchemaSpecItem.Name) Then
                        listXmlNodes = dictXmlNode(xmlSchemaSpecItem.Name)
                        ' Removing a matched name leaves only unknown names in the dictionary for
                        ' the log at the end.
                        dictXmlNode.Remove(xmlSchemaSpecItem.Name)
                    End If
                    If listXmlNodes Is Nothing Then
                        listXmlNodes = New List(Of XmlNode)
                    End If
                    Dim minOccurs As Integer = xmlSchemaSpecItem.MinOccurs
                    ' A negative MinOccurs is treated as 1: with MinOccurs -1 and no existing
                    ' node, one new tree is built.
                    If minOccurs < 0 Then minOccurs = 1
                    While listXmlNodes.Count < minOccurs

                        ' The addition is logged only when the parent is visible in the data
                        ' editor or outline, but the node is added either way.
                        If xmlSchemaSpec.VisibleInDataEditor Or xmlSchemaSpec.VisibleInDataOutline Then
                            validationCheck.AddChange(xmlSchemaSpec.DisplayName, xmlSchemaSpecItem.DisplayName, "-", "-", Translator.Translate("Missing"), Translator.Translate("New Data Item Added"))
                        End If

                        listXmlNodes.Add(UtilXmlModification.AddXmlNodeTreeToDocument(xmlDocument, xmlSchemaSpecItem))
                    End While
                    ' A MaxOccurs of zero or less means no upper limit; surplus nodes are dropped
                    ' from the end, so with MaxOccurs 2 and four matches the last two are
                    ' discarded and two changes logged.
                    While xmlSchemaSpecItem.MaxOccurs > 0 AndAlso listXmlNodes.Count > xmlSchemaSpecItem.MaxOccurs
                        validationCheck.AddChange(xmlSchemaSpec.DisplayName, xmlSchemaSpecItem.DisplayName, "-", "-", Translator.Translate("Too Many"), Translator.Translate("Data Item Removed"))
                        listXmlNodes.RemoveAt(listXmlNodes.Count - 1)
                    End While
                    For Each xmlNodeChild As XmlNode In listXmlNodes
                        xmlNode.AppendChild(xmlNodeChild)
                    Next
                    ' Recurses into every child now carrying the item's name, newly built ones
                    ' included, so that subtree is synced before the next schema item.
                    For Each xmlNodeChild As XmlNode In xmlNode.SelectNodes(xmlSchemaSpecItem.Name)
                        SyncNodeWithSchema(xmlDocument, xmlNodeChild, xmlSchemaSpecItem, validationCheck)
                    Next
                End If
            Next

            ' Log any other XmlNodes not needed in schema
            For Each id As String In dictXmlNode.Keys
                ' Unknown nodes were detached above and are never re-appended, so this only
                ' records that they were dropped.
                validationCheck.AddChange(xmlSchemaSpec.DisplayName, id, "-", "-", Translator.Translate("Unknown Item"), Translator.Translate("Data Item Removed"))
            Next

            ' If a node has children, it shouldn't have any text;
            If xmlSchemaSpec.Children.Count > 0 Then
                ' Runs after the rebuild, so text nodes that stayed attached during detaching are
                ' logged and removed when the schema expects child elements.
                Dim listTextNodes As New List(Of XmlNode)
                For Each xmlNodeChild As XmlNode In xmlNode.ChildNodes
                    If xmlNodeChild.Name = "#text" Then
                        listTextNodes.Add(xmlNodeChild)
                    End If
                Next
                For Each xmlNodeChild As XmlNode In listTextNodes
                    validationCheck.AddChange(xmlSchemaSpec.DisplayName, xmlNode.LocalName, "-", "-", Translator.Translate("Node has Children, Inner Text Removed"), Translator.Translate("Data Item Removed"))
                    xmlNode.RemoveChild(xmlNodeChild)
                Next
            End If
        End Sub
#End Region

#Region "Fix Duff Defaults"

        ''' <summary>
        ''' Corrects values that do not match the schema
        ''' </summary>
        Public Sub NormalizeNodeValues(ByVal xmlNode As XmlNode,
                                       ByVal validationCheck As ChangeLog)

            ' Igore and text nodes
            If xmlNode.NodeType = XmlNodeType.Text Then Exit Sub

            ' Get The Schema
            Dim xmlSchemaSpec As SchemaElement = AppHost.ElvitroApplication.Schema.GetSchemaNode(xmlNode)
            ' The element type goes into each change row and prefixes any exception message below.
            Dim xmlElementName As String = xmlSchemaSpec.ElementType

            ' Any exception in the checks is rethrown as a new exception prefixed with the element
            ' type; the recursion after the Try then does not run.
            Try
                Select Case xmlSchemaSpec.GetInternalType
                    Case ReportKind.Text

                        Dim value As String = xmlNode.InnerText

                        If xmlSchemaSpec.StringMaxLengthPresent Then
                            Dim maxLength As Integer = xmlSchemaSpec.StringMaxLength
                            If value.Length > maxLength Then
                                ' Over-long text is cut to its first maxLength characters:
                                ' maxLength 3 turns "abcdef" into "abc".
                                value = Left(value, maxLength)
                                validationCheck.AddChange(UtilXmlDisplay.XmlDisplayName(xmlNode, True, False), xmlNode.Name, xmlElementName, "", String.Format(Translator.Translate("Max Length = {0}"), maxLength), value)
                                xmlNode.InnerText = value
                            End If
                        End If

                    Case ReportKind.TrueFalse

                        ' Lowercasing first means "TRUE" quietly becomes "true" with no log entry;
                        ' any other value becomes "false".
                        xmlNode.InnerText = xmlNode.InnerText.ToLower
                        Dim value As String = xmlNode.InnerText
                        If (value <> "true") And (value <> "false") Then
                            value = "false"
                            validationCheck.AddChange(UtilXmlDisplay.XmlDisplayName(xmlNode, True, False), xmlNode.Name, xmlElementName, "", String.Format(Translator.Translate("Invalid Value {0}"), xmlNode.InnerText), value)
                            xmlNode.InnerText = value
                        End If

                    Case ReportKind.IntegerNumber,
                         ReportKind.TimeRelative,
                         ReportKind.DecimalNumber,
                         ReportKind.Csv

                        Dim value As String = xmlNode.InnerText

                        If (xmlSchemaSpec.GetInternalType = ReportKind.IntegerNumber) Or (xmlSchemaSpec.GetInternalType = ReportKind.TimeRelative) Then
                            Dim valueDouble As Double = UtilXmlIO.ParseDouble(value)
                            ' A fractional value for a whole-number type is rounded by CInt, which
                            ' rounds halves to even: "2.5" becomes "2" and "3.7" becomes "4".
                            If valueDouble <> CInt(valueDouble) Then
                                Dim valueInt As Integer = CInt(valueDouble)
                                validationCheck.AddChange(UtilXmlDisplay.XmlDisplayName(xmlNode, True, False), xmlNode.Name, xmlElementName, value, Translator.Translate("Forced to Int"), CInt(valueInt) & "")
                                xmlNode.InnerText = UtilXmlIO.WriteInteger(valueInt)
                            End If
                        End If

                        ' The range checks still compare the original text held in value, not the
                        ' rounded text, and empty text skips them entirely.
                        If value <> "" Then

                            If xmlSchemaSpec.NumberMaxPresent Then
                                Dim maxValue As Double = xmlSchemaSpec.NumberMax
                                If UtilXmlIO.ParseDouble(value) > maxValue Then
                                    validationCheck.AddChange(UtilXmlDisplay.XmlDisplayName(xmlNode, True, False), xmlNode.Name, xmlElementName, value, String.Format(Translator.Translate("Max = {0}"), maxValue), CStr(maxValue))
                                    If (xmlSchemaSpec.GetInternalType = ReportKind.IntegerNumber) Or (xmlSchemaSpec.GetInternalType = ReportKind.TimeRelative) Then
                                        xmlNode.InnerText = UtilXmlIO.WriteInteger(CInt(maxValue))
                                    Else
                                        xmlNode.InnerText = UtilXmlIO.WriteDouble(maxValue)
                                    End If
                                    ' Exit Select skips the minimum check once the maximum has
                                    ' been applied: with a maximum of 10, "12" becomes "10".
                                    Exit Select
                                End If
                            End If

                            If xmlSchemaSpec.NumberMinPresent Then
                                Dim minValue As Double = xmlSchemaSpec.NumberMin
                                If UtilXmlIO.ParseDouble(value) < minValue Then
                                    validationCheck.AddChange(UtilXmlDisplay.XmlDisplayName(xmlNode, True, False), xmlNode.Name, xmlElementName, value, String.Format(Translator.Translate("Min = {0}"), minValue), CStr(minValue))
                                    ' Whole-number types write the limit through CInt, decimals
                                    ' and Csv through WriteDouble.
                                    If (xmlSchemaSpec.GetInternalType = ReportKind.IntegerNumber) Or (xmlSchemaSpec.GetInternalType = ReportKind.TimeRelative) Then
                                        xmlNode.InnerText = UtilXmlIO.WriteInteger(CInt(minValue))
                                    Else
                                        xmlNode.InnerText = UtilXmlIO.WriteDouble(minValue)
                                    End If
                                End If
                            End If

                        End If

                    Case ReportKind.Combo

                        Dim newValue As String = xmlNode.InnerText
                        ' A valid choice is left untouched and unlogged; anything else is replaced
                        ' by the schema default or the first enumeration value.
                        newValue = GetValidEnumValue(newValue, xmlElementName, xmlSchemaSpec)
                        If xmlNode.InnerText <> newValue Then
                            validationCheck.AddChange(UtilXmlDisplay.XmlDisplayName(xmlNode, True, False), xmlNode.Name, xmlElementName, "", String.Format(Translator.Translate("Invalid Value {0}"), xmlNode.InnerText), newValue)
                            xmlNode.InnerText = newValue
                        End If

                End Select
            Catch ex As Exception
                Throw New Exception(String.Format("{0} : {1}", xmlElementName, ex.Message))
            End Try

            ' Recurse
            For Each xmlNodeChild As XmlNode In xmlNode.ChildNodes
                ' Every child is visited, text nodes included; those return at the first check.
                NormalizeNodeValues(xmlNodeChild, validationCheck)
            Next

        End Sub

        ''' <summary>
        ''' Builds the allowed list from the value attribute of each child of the simple schema
        ''' node; a missing simple node, a child without a value or an empty list throws. A listed
        ''' value is returned as is, otherwise the schema's default attribute, unchecked against the
        ''' list, then the first listed value: with values a and b, no default and input c, the
        ''' result is "a".
        ''' </summary>
        Private Function GetValidEnumValue(ByVal stringValue As String, ByVal elementType As String, ByVal xmlSchemaSpec As SchemaElement) As String
            Dim xmlSchemaNode As XmlNode = xmlSchemaSpec.SchemaNode
            Dim xmlSchemaNodeSimple As XmlNode = xmlSchemaSpec.SimpleSchemaNode

            Dim valuesList As New List(Of String)
            If xmlSchemaNodeSimple Is Nothing Then Throw New Exception(String.Format("Error, Missing enumeration schema node: {0}", elementType))
            For Each xmlNodeChild As XmlNode In xmlSchemaNodeSimple.ChildNodes
                If xmlNodeChild.Attributes("value") Is Nothing Then
                    Throw New Exception(String.Format("Error, Missing value for child node of enumeration: {0}", elementType))
                Else
                    valuesList.Add(xmlNodeChild.Attributes("value").Value)
                End If
            Next
            If valuesList.Count = 0 Then Throw New Exception("Error, Empty enumeration list")
            If valuesList.Contains(stringValue) Then
                Return stringValue
            ElseIf Not xmlSchemaNode.Attributes("default") Is Nothing Then
                Return xmlSchemaNode.Attributes("default").Value
            Else
                Return valuesList(0)
            End If
        End Function
#End Region

#Region "Validate Document"

        ''' <summary>
        ''' Returns True only when the schema compiles, the document element is in the schema
        ''' namespace and the validity check passes; raiseErrors governs only the namespace message,
        ''' while a compile failure always shows a message box.
        ''' </summary>
        Public Function ValidateDocument(ByVal raiseErrors As Boolean, ByVal suppressFeedback As Boolean, ByVal xmlDocument As XmlDocument) As Boolean

            ' Validation Schema
            xmlDocument.Schemas.Add(AppHost.ElvitroApplication.Schema.XmlSchema)
            Try
                xmlDocument.Schemas.Compile()
            Catch ex As Exception
                MsgBox(String.Format("The schema file may be corrupt.  Please contact ELVITRO if this error persists. {0}{1}", vbCrLf & vbCrLf, ex.Message), MsgBoxStyle.Critical)
                Return False
            End Try

            ' Check for the Top Node to have a name matching the namespace
            If xmlDocument.SelectSingleNode("*").NamespaceURI <> AppHost.ElvitroApplication.Schema.XmlNamespace Then
                If raiseErrors Then MsgBox("Error with first element and namespace", MsgBoxStyle.Critical)
                Return False
            End If

            ' Create Navigator for Validation
            Dim xnavDocument As XPath.XPathNavigator = xmlDocument.CreateNavigator

            ' Check for Validity, raising events each time an error is found (see below)
            pDataTable = New DataTable
            ' The table must be replaced before CheckValidity because Handler appends one row per
            ' error to the shared field.
            pDataTable.Columns.Add("Error", Type.GetType("System.String"))
            ' CheckValidity calls Handler for each error and returns False if any occurred; the
            ' error table is passed on only when suppressFeedback is False.
            If Not xnavDocument.CheckValidity(xmlDocument.Schemas, AddressOf Handler) Then
                If Not suppressFeedback Then
                    OnValidationFailed(pDataTable)
                End If
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Hook run with the error table when validation fails and feedback is not suppressed; the
        ''' base does nothing, so derived classes decide how to show the errors.
        ''' </summary>
        Protected Overridable Sub OnValidationFailed(ByVal dataTable As DataTable)
        End Sub

        ''' <summary>
        ''' Function called when validation errors were found, adding the text to pDataTable
        ''' </summary>
        Private Shared Sub Handler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
            ' Shared so it can serve as the validation callback while writing to the shared table;
            ' each error adds one row holding its message.
            Dim row As DataRow = pDataTable.NewRow
            row.Item("Error") = e.Message
            pDataTable.Rows.Add(row)
        End Sub
#End Region

#Region "ChangeLog Class"

        ''' <summary>
        ''' Log of the changes made to a document
        ''' </summary>
        Public Class ChangeLog

            ''' <summary>
            ''' Each ChangeLog owns its own table, separate from the outer shared error table of the
            ''' same name.
            ''' </summary>
            Private pDataTable As DataTable

            Public Sub New()
                pDataTable = New DataTable
                ' Six string columns, filled in the order of AddChange's parameters.
                pDataTable.Columns.Add("Item", Type.GetType("System.String"))
                pDataTable.Columns.Add("Field", Type.GetType("System.String"))
                pDataTable.Columns.Add("ElementType", Type.GetType("System.String"))
                pDataTable.Columns.Add("Value", Type.GetType("System.String"))
                pDataTable.Columns.Add("Condition", Type.GetType("System.String"))
                pDataTable.Columns.Add("NewValue", Type.GetType("System.String"))
            End Sub

            ''' <summary>
            ''' Callers pass "-" or "" where a column does not apply, so every row gets all six
            ''' values.
            ''' </summary>
            Public Sub AddChange(ByVal item As String, ByVal field As String, ByVal elementType As String, ByVal value As String, ByVal condition As String, ByVal newValue As String)
                Dim dataRow As DataRow = pDataTable.NewRow
                dataRow.Item("Item") = item
                dataRow.Item("Field") = field
                dataRow.Item("ElementType") = elementType
                dataRow.Item("Value") = value
                dataRow.Item("Condition") = condition
                dataRow.Item("NewValue") = newValue
                pDataTable.Rows.Add(dataRow)
            End Sub

            Public Function GetChangeCount() As Integer
                Return pDataTable.Rows.Count
            End Function

            ''' <summary>
            ''' Returns the live table rather than a copy, so changes made through it show in later
            ''' counts.
            ''' </summary>
            Public Function GetChangeTable() As DataTable
                Return pDataTable
            End Function

        End Class
#End Region

    End Class
End Namespace
