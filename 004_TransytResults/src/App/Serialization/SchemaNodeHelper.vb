' Supplies XPath-style paths and default text values for nodes built from the application schema.
' GetWildcardPath and GetRelativePath turn XML nodes or model items into path strings, while the
' default-value methods decide what text a new attribute or element receives.
' GetAttributeDefaultValue handles raw xs:attribute schema nodes itself and sends every other
' node, like GetIdValue and GetDefaultForItem, to GetDefaultValueForSchema. That method maps the
' schema element's internal type to a string and defers to the overridable GetCustomDefault for
' elements flagged with a custom default, so a derived class must override it for those elements.
Imports System.Xml
Imports System.Xml.XPath
Imports SchemaModel
Imports Core
Imports Utilities
Imports App.Common
Imports App.Utilities
Imports XmlUtilities

Namespace App.Serialization
    ''' <summary>
    ''' Holds no state of its own; the overridable members at the end let a derived class supply
    ''' custom defaults and a colour default.
    ''' </summary>
    Friend Class SchemaNodeHelper

#Region "Constructor"

        ''' <summary>
        ''' Protected Friend, so only code in this assembly or a derived class can create a helper.
        ''' </summary>
        Protected Friend Sub New()
        End Sub

#End Region

#Region "Paths"

        ''' <summary>
        ''' Path of the node below the document element, starting with a wildcard
        ''' </summary>
        Public Function GetWildcardPath(ByVal xmlNode As XmlNode) As String
            Return "*" & GetPath(xmlNode)
        End Function

        ''' <summary>
        ''' Builds the path recursively from the document element down, leaving the document
        ''' element's own name out; a null node, a detached node, the document itself and the
        ''' document element all give an empty string, which ends the recursion.
        ''' </summary>
        Private Function GetPath(ByVal xmlNode As XmlNode) As String
            If TypeOf xmlNode Is XmlDocument Then
                Return ""
            ElseIf xmlNode Is Nothing Then
                Return ""
            ElseIf xmlNode.ParentNode Is Nothing Then
                Return ""
            ElseIf TypeOf xmlNode.ParentNode Is XmlDocument Then
                Return ""
            Else
                ' Each level appends "/" and the local name, so namespace prefixes never appear in
                ' the path.
                Return String.Format("{0}/{1}", GetPath(xmlNode.ParentNode), xmlNode.LocalName)
            End If
        End Function

        ''' <summary>
        ''' Path of an item relative to a model object
        ''' </summary>
        Public Function GetRelativePath(ByVal item As IXmlTextSerializable, ByVal modelObject As IModelObject) As String
            ' Uses Or, so both checks always run; either argument being Nothing gives Nothing
            ' rather than a path.
            If modelObject Is Nothing Or item Is Nothing Then
                Return Nothing
            Else
                Dim itemPath As String = DataModelUtilities.UtilDataModelXPathHelper.GetXPath(item)
                Dim parentPath As String = DataModelUtilities.UtilDataModelXPathHelper.GetNodeXPath(modelObject)
                ' Strips the model object's path plus the separating slash from the item's path:
                ' with parent "/r/n" and item "/r/n/c/@v" the result is "c/@v". Replace removes
                ' every occurrence, and an item path that does not contain the parent path comes
                ' back unchanged.
                Return itemPath.Replace(String.Format("{0}/", parentPath), "")
            End If
        End Function

#End Region

#Region "Default Just Now"

        ''' <summary>
        ''' Function to provide a default for a schema node
        ''' </summary>
        Public Function GetAttributeDefaultValue(ByVal xmlNode As XmlNode) As String
            ' Only raw xs:attribute schema nodes are handled in this method; any other node is
            ' mapped to its SchemaElement and gets the same default as an element.
            If xmlNode.Name <> "xs:attribute" Then
                Dim xmlSchemaSpec As SchemaElement = AppHost.ElvitroApplication.Schema.GetSchemaNode(xmlNode)
                Return GetDefaultValueForSchema(xmlSchemaSpec)
            Else
                Dim schema As SchemaLoader = AppHost.ElvitroApplication.Schema
                Dim navigator As XPathNavigator = xmlNode.CreateNavigator()
                Dim typeName As String = navigator.GetAttribute("type", "")
                Dim value As String = ""
                ' Only the first 13 characters of the type name are compared, so the longer type
                ' names are listed in the Case through Left with the same cut; a type matching no
                ' case leaves value empty.
                Select Case Left(typeName, 13)
                    Case "xs:integer", "xs:decimal", "dt:distance", "dt:speed", "dt:flow_inp", "dt:flow_res", "dt:flow_ped", "dt:flow_pcu", "dt:flow_veh",
                         Left("dt:trafficunit", 13), Left("dt:rateofdelay", 13), Left("dt:averagedelay", 13), Left("dt:totaldelay", 13)
                        ' Numeric attributes flagged as results in the schema namespace start at
                        ' "0"; the others take the schema default, then the schema minimum, then
                        ' "1".
                        If UtilXmlIO.ParseBoolean(navigator.GetAttribute("result", schema.XmlNamespace)) Then
                            value = "0"
                        Else
                            value = navigator.GetAttribute("default", schema.XmlNamespace)
                            If value = "" Then
                                value = navigator.GetAttribute("min", schema.XmlNamespace)
                                If value = "" Then
                                    value = "1"
                                End If
                            End If
                        End If
                    Case "xs:string", "b:Enumeration", "dt:hyperlink"
                        value = navigator.GetAttribute("default", schema.XmlNamespace)
                        ' An attribute named "Enumerator" takes My.User.Name instead of
                        ' the schema default.
                        If navigator.GetAttribute("name", "") = "Enumerator" Then
                            value = My.User.Name
                        End If
                    Case "xs:boolean"
                        value = navigator.GetAttribute("default", schema.XmlNamespace)
                        If value = "" Then
                            value = "false"
                        End If
                    ' Dates ignore any schema default and always use today's date in yyyy-MM-dd
                    ' form.
                    Case "xs:date"
                        value = Format(Now(), "yyyy-MM-dd")
                    Case "xs:time"
                        value = navigator.GetAttribute("default", schema.XmlNamespace)
                        If value = "" Then
                            value = "08:00:00"
                        End If
                    ' Csv has no fallback here, so a missing default gives an empty string.
                    Case "dt:csv"
                        value = navigator.GetAttribute("default", schema.XmlNamespace)
                End Select
                Return value
            End If
        End Function

        ''' <summary>
        ''' Function to provide a default for ID values
        ''' </summary>
        Public Function GetIdValue(ByVal item As IXmlTextSerializable) As String
            Dim xmlSchemaSpec As SchemaElement = item.Schema
            ' Only schema elements named ID get special numbering; any other item, and an ID that
            ' neither branch below covers, gets the plain schema default.
            If xmlSchemaSpec.Name = "ID" Then
                ' Later IDs, when the parent schema has a min/max node, are the count returned by
                ' GetChildrenByName plus one: a count of 3 gives "4".
                If DataModelUtilities.UtilDataModelId.GetIdScheme(item.Parent) = 0 Then
                    ' If there is a parent, and it /s the first item, use "A"
                    Return "A"
                ElseIf xmlSchemaSpec.Parent.MinMaxPresent Then
                    ' If there is a minmaxnode (and it is not the first item), use the next number
                    Return CStr(DataModelUtilities.UtilDataModelExploring.GetChildrenByName(item.Parent.Parent, item.Parent.Schema.Name).Count + 1)
                End If
            End If
            Return GetDefaultValueForSchema(xmlSchemaSpec)
        End Function

        ''' <summary>
        ''' Function to provide a default for any items
        ''' </summary>
        Public Function GetDefaultForItem(ByVal item As IAttributeValue) As String
            ' Only the item's schema is consulted, so items sharing a schema always get the same
            ' default.
            Return GetDefaultValueForSchema(item.Schema)
        End Function

        ''' <summary>
        ''' Function to provide a default and then convert to string for any items
        ''' </summary>
        Public Function GetDefaultValueForSchema(ByVal xmlSchemaSpec As SchemaElement) As String

            ' Custom-default elements bypass the type switch entirely; the base GetCustomDefault
            ' returns Nothing, so without an override this always throws, naming the element's
            ' Lookup.
            If xmlSchemaSpec.CustomDefault Then
                ' No attribute default writen to the xsd, must call shared subroutine
                Dim value As String = GetCustomDefault(xmlSchemaSpec)
                If value Is Nothing Then
                    Throw New Exception(String.Format("Custom Default Code Missing for {0}", xmlSchemaSpec.Lookup))
                Else
                    Return value
                End If
            Else

                Dim defaultString As String = xmlSchemaSpec.Default
                ' Numeric types fall back from the schema default to the schema minimum to "1".
                Select Case xmlSchemaSpec.GetInternalType
                    Case ReportKind.DecimalNumber
                        If defaultString <> "" Then
                            Return defaultString
                        Else
                            Dim minValue As String = ""
                            If xmlSchemaSpec.NumberMinPresent Then
                                ' WriteDouble keeps a fractional minimum, so a decimal with
                                ' minimum 0.5 and no default gives the minimum as written by
                                ' WriteDouble.
                                minValue = UtilXmlIO.WriteDouble(xmlSchemaSpec.NumberMin)
                            End If
                            If minValue <> "" Then
                                Return minValue
                            Else
                                Return "1"
                            End If
                        End If
                    Case ReportKind.IntegerNumber, ReportKind.TimeRelative
                        If defaultString <> "" Then
                            Return defaultString
                        Else
                            Dim minValue As String = ""
                            If xmlSchemaSpec.NumberMinPresent Then
                                ' CInt rounds the minimum to the nearest integer: a minimum of 2.6
                                ' with no default gives "3".
                                minValue = UtilXmlIO.WriteInteger(CInt(xmlSchemaSpec.NumberMin))
                            End If
                            If minValue <> "" Then
                                Return minValue
                            Else
                                Return "1"
                            End If
                        End If
                    Case ReportKind.TrueFalse
                        If defaultString <> "" Then
                            Return defaultString
                        Else
                            Return "false"
                        End If
                    Case ReportKind.DateValue
                        ' Dates never use the schema default; the result is always today's date.
                        Return Format(Now(), "yyyy-MM-dd")
                    Case ReportKind.Time
                        If defaultString <> "" Then
                            Return defaultString
                        Else
                            Return "08:00:00"
                        End If
                    Case ReportKind.Csv
                        If defaultString <> "" Then
                            Return defaultString
                        Else
                            ' Csv falls back to "0", unlike the attribute path, which falls back
                            ' to an empty string.
                            Return "0"
                        End If
                    ' Text-like types and NullableInteger below fall back to an empty string.
                    Case ReportKind.Text,
                         ReportKind.Hyperlink,
                         ReportKind.Combo
                        If defaultString <> "" Then
                            Return defaultString
                        Else
                            Return ""
                        End If
                    Case ReportKind.NullableInteger
                        If defaultString <> "" Then
                            Return defaultString
                        Else
                            Return ""
                        End If
                    Case ReportKind.Colour
                        ' Colour ignores Default and formats the point returned by
                        ' UtilXml.GetDefaultPoint.
                        Return UtilXmlIO.ConvertColourToString(UtilXml.GetDefaultPoint(xmlSchemaSpec))
                    Case Else
                        ' Any internal type not listed here throws, so a new ReportKind gets an
                        ' exception until it has a case.
                        Throw New Exception("Unknown Type")
                End Select

            End If
        End Function

        ''' <summary>
        ''' Hook for elements flagged CustomDefault; returning Nothing means no custom value and
        ''' makes GetDefaultValueForSchema throw.
        ''' </summary>
        Public Overridable Function GetCustomDefault(ByVal xmlSchemaSpec As SchemaElement) As String
            Return Nothing
        End Function

        ''' <summary>
        ''' Overridable colour default; the base returns a Colour with all three components zero.
        ''' </summary>
        Public Overridable Function GetDefaultPoint(ByVal xmlSchemaSpec As SchemaElement) As Colour
            Return New Colour(0.0, 0.0, 0.0)
        End Function

#End Region

    End Class
End Namespace
