Imports System.Xml
Imports System.Xml.Schema
Imports Framework.DataFileNS
Imports Core
Imports App.Serialization

Namespace SchemaModel
    ''' <summary>
    ''' Loads a schema string into an XmlSchema, an XmlDocument and a tree of SchemaElement nodes
    ''' cached by lookup key, then checks the analysis, demand and result set groups. Any failure
    ''' throws, so a constructed instance always has a built cache.
    ''' </summary>
    Public Class SchemaLoader

#Region "Main Properties"

        ''' <summary>
        ''' XML Namespace as at version TRANSYT 6
        ''' </summary>
        Private _xmlNamespace As String = Nothing

        Private _baseXmlType As String = Nothing
        Private _baseXmlElement As String = Nothing
        Private _unusedText As String = Nothing

        Public ReadOnly Property XmlNamespace As String
            Get
                Return Me._xmlNamespace
            End Get
        End Property


        ''' <summary>
        ''' Base XML node in schema for the root element
        ''' </summary>
        Public ReadOnly Property BaseXmlElement As String
            Get
                Return _baseXmlElement
            End Get
        End Property

#End Region

#Region " Properties and Methods for querying the Schema directly "

        Private _doc As XmlDocument
        Public ReadOnly Property Doc As XmlDocument
            Get
                Return Me._doc
            End Get
        End Property

        Private _docNameSpaceManager As XmlNamespaceManager
        Public ReadOnly Property DocNameSpaceManager As XmlNamespaceManager
            Get
                Return Me._docNameSpaceManager
            End Get
        End Property

        Private _xmlSchema As XmlSchema
        Public ReadOnly Property XmlSchema As XmlSchema
            Get
                Return Me._xmlSchema
            End Get
        End Property

        Private _root As SchemaElement
        ''' <summary>
        ''' Root element of the schema tree, as specified in constructor
        ''' </summary>
        Public ReadOnly Property Root As SchemaElement
            Get
                Return Me._root
            End Get
        End Property

#End Region

#Region " Constructors. "
        ''' <summary>
        ''' Order matters: the "xs" prefix must be registered before BuildSchemaCache runs its XPath
        ''' queries, and the set checks must come after the cache because they walk Root.
        ''' </summary>
        Public Sub New(ByVal xmlNamespaceIn As String, ByVal baseXmlTypeIn As String, ByVal baseXmlElementIn As String, ByVal schemaStringIn As String)
            MyBase.New()

            _xmlNamespace = xmlNamespaceIn
            _baseXmlType = baseXmlTypeIn
            _baseXmlElement = baseXmlElementIn

            Dim corruptMessage = "Corrupt or invalid schema file.  Please contact Contoso if this error persists."

            Try
                Dim schemaReader As New IO.StringReader(schemaStringIn)
                _xmlSchema = New XmlSchema
                ' Read reports problems through the callback, which throws. The catch adds the
                ' underlying message below the corrupt-schema text.
                _xmlSchema = XmlSchema.Read(schemaReader, AddressOf OnSchemaValidationError)
            Catch ex As Exception
                Throw New Exception(corruptMessage & ControlChars.NewLine & ControlChars.NewLine & ex.Message)
            End Try

            ' Set after the read so the loaded schema carries the namespace passed in, whatever
            ' the schema string declares.
            Me._xmlSchema.TargetNamespace = XmlNamespace


            Try
                Me._doc = New XmlDocument
                ' A fresh reader is needed because XmlSchema.Read has already consumed the first
                ' one.
                Dim docReader As New IO.StringReader(schemaStringIn)
                Me._doc.Load(docReader)
            Catch

                Throw New Exception(corruptMessage)
            End Try


            Try
                Me._docNameSpaceManager = New XmlNamespaceManager(Me.Doc.NameTable)
                ' Every query on the document uses the "xs" prefix, so it must be bound before any
                ' SelectNodes call.
                Me._docNameSpaceManager.AddNamespace("xs", "http://www.w3.org/2001/XMLSchema")
            Catch

                Throw New Exception("Problems setting schema namespace for schema.  Please contact Contoso if this error persists.")
            End Try


            ' Recursively use constructor to create nested tree.
            Me.BuildSchemaCache()

            Me.BuildListsForAnalysisSetAndDemandSets()
        End Sub

#Region " Setting up of the ANALYSIS_SET and DEMAND_SET lists for the data under each node - for layer-hopping purposes. "

        ''' <summary>
        ''' Checks the data-groups defined for each of the analysis and demand sets. Every group must be used by an item
        ''' in the set, and items in a result set must have a result set group on their parent.
        ''' </summary>
        Private Sub BuildListsForAnalysisSetAndDemandSets()
            Const analysisGroupName As String = "AnalysisSetDataGroup"
            Const demandGroupName As String = "DemandSetDataGroup"

            ' Both lists hold the parents of a group element. The walk below removes each parent
            ' that actually stores set items, so whatever remains is unused.
            Dim analysisSetsFoundList = FindAllNodesForByName(Me.Root, analysisGroupName)
            Dim demandSetsFoundList = FindAllNodesForByName(Me.Root, demandGroupName)
            BuildMapOfWhichSubitemsAreInWhichSet(Me.Root, analysisSetsFoundList, demandSetsFoundList)


            ' Throws on the first leftover group, so only an empty list lets construction
            ' continue.
            For Each unusedGroup In analysisSetsFoundList
                Throw New Exception(String.Format("Un-used Analysis Set Group '{0}'", unusedGroup.Name))
            Next

            For Each unusedGroup In demandSetsFoundList
                Throw New Exception(String.Format("Un-used Demand Set Group '{0}'", unusedGroup.Name))
            Next

            ' Runs after the set checks. It only validates and changes nothing in the tree.
            RemoveAnalysisAndDemandSubItems(Me.Root)
        End Sub

        ''' <summary>
        ''' Returns all nodes that have a child with the given name.
        ''' </summary>
        Private Function FindAllNodesForByName(ByVal xNode As SchemaElement, ByVal nodeNameIn As String) As List(Of SchemaElement)
            Dim returnList As New List(Of SchemaElement)

            ' Only direct children are tested. For example, Root > A > AnalysisSetDataGroup adds
            ' A, not Root.
            If xNode.Children.ContainsKey(nodeNameIn) Then
                returnList.Add(xNode)
            End If

            For Each xnodeSub In xNode.Children.Values
                returnList.AddRange(FindAllNodesForByName(xnodeSub, nodeNameIn))
            Next

            Return returnList
        End Function

        ''' <summary>
        ''' Removes from the lists each set group that is used by an item in that set, and checks that each item in a set
        ''' has the matching group on its parent.
        ''' </summary>
        Private Sub BuildMapOfWhichSubitemsAreInWhichSet(ByVal xNode As SchemaElement, ByVal analysisSetsFoundList As List(Of SchemaElement), ByVal demandSetsFoundList As List(Of SchemaElement))
            ' Recursion stops at the first item marked as in a set. Its subtree is instead checked
            ' by SetAllSubitemsAsInSet, so a set item nested inside another set item is rejected.
            For Each childNode In xNode.Children.Values
                If childNode.InAnalysisSet And childNode.InDemandSet Then
                    Throw New Exception(String.Format("An item cannot be in both an analysis set AND demand set. '{0}'", childNode.Name))
                End If
                If childNode.InAnalysisSet Then
                    If xNode.Children.ContainsKey("AnalysisSetDataGroup") Then
                        ' Several children may hit the same parent. Removing a parent that is
                        ' already gone just returns False.
                        analysisSetsFoundList.Remove(xNode)

                        SetAllSubitemsAsInSet(childNode)
                    Else
                        Throw New Exception(String.Format("Missing AnalysisSet Set Group on item '{0}' for storing '{1}'", xNode.Name, childNode.Name))
                    End If
                ElseIf childNode.InDemandSet Then
                    If xNode.Children.ContainsKey("DemandSetDataGroup") Then
                        demandSetsFoundList.Remove(xNode)

                        SetAllSubitemsAsInSet(childNode)
                    Else
                        Throw New Exception(String.Format("Missing Demand Set Group on item '{0}' for storing '{1}'", xNode.Name, childNode.Name))
                    End If
                Else
                    'NOTHING FOUND AT THIS LEVEL JUST GO DOWN ANOTHER LEVEL.
                    BuildMapOfWhichSubitemsAreInWhichSet(childNode, analysisSetsFoundList, demandSetsFoundList)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks that items in a result set have a result set group on their parent.
        ''' </summary>
        Private Sub RemoveAnalysisAndDemandSubItems(ByVal xNode As SchemaElement)
            For Each childNode In xNode.Children.Values
                ' This walk also descends into analysis and demand set items, so the exclusivity
                ' rule is checked again here.
                If childNode.InAnalysisSet And childNode.InDemandSet Then
                    Throw New Exception(String.Format("An item cannot be in both an analysis set AND demand set. '{0}'", childNode.Name))
                End If
                ' Result-set items are not descended into, so the items below one are not checked
                ' by this walk.
                If childNode.InResultsSet Then
                    If xNode.Children.ContainsKey("ResultSetDataGroup") = False Then
                        Throw New Exception(String.Format("Missing Result Set Group on item '{0}' for storing '{1}'", xNode.Name, childNode.Name))
                    End If
                Else
                    'NOTHING FOUND AT THIS LEVEL JUST GO DOWN ANOTHER LEVEL.
                    RemoveAnalysisAndDemandSubItems(childNode)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Walks up through parents until it reaches a node holding the group. A node with
        ''' MinMaxPresent on the way throws.
        ''' </summary>
        Private Sub FindAnalysisSetParentNode(ByVal xNode As SchemaElement)
            If xNode.Children.ContainsKey("AnalysisSetDataGroup") = False Then
                If xNode.MinMaxPresent Then
                    Throw New Exception(String.Format("Error, Missing Analysis Set store on '{0}'", xNode))
                End If

                Me.FindAnalysisSetParentNode(xNode.Parent)
            Else

            End If
        End Sub

        Private Sub FindDemandSetParentNode(ByVal xNode As SchemaElement)
            If xNode.Children.ContainsKey("DemandSetDataGroup") = False Then
                If xNode.MinMaxPresent Then
                    Throw New Exception(String.Format("Error, Missing Demand Set store on '{0}'", xNode))
                End If

                Me.FindAnalysisSetParentNode(xNode.Parent)
            Else

            End If
        End Sub

        ''' <summary>
        ''' No descendant of a set item may carry the b:MAS or b:DS attribute. The whole subtree is
        ''' searched.
        ''' </summary>
        Private Sub SetAllSubitemsAsInSet(ByVal xNode As SchemaElement)
            For Each childNode In xNode.Children.Values
                If childNode.SchemaNode.Attributes("b:MAS") IsNot Nothing Then
                    Throw New Exception(String.Format("Parent Item is in a set, Sub item '{0}' MUST NOT BE!", childNode.Name))
                ElseIf childNode.SchemaNode.Attributes("b:DS") IsNot Nothing Then
                    Throw New Exception(String.Format("Parent Item is in a set, Sub item '{0}' MUST NOT BE!", childNode.Name))
                Else
                    'NOTHING FOUND AT THIS LEVEL JUST GO DOWN ANOTHER LEVEL.
                    SetAllSubitemsAsInSet(childNode)
                End If
            Next
        End Sub
#End Region

#End Region

        ''' <summary>
        ''' Shared so it can be handed to XmlSchema.Read. Throwing here stops the read at the first
        ''' reported problem.
        ''' </summary>
        Private Shared Sub OnSchemaValidationError(ByVal sender As Object, ByVal e As ValidationEventArgs)

            Throw New Exception(e.Message)
        End Sub

#Region " Dictionary Lookup for extracting Schema Information for Synchro_Node data-element "

        ''' <summary>
        ''' Key is the Lookup property of nodes in the cache, for fast look-up from a node in the XML data file
        ''' </summary>
        Private _schemaNodeCache As Dictionary(Of String, SchemaElement)

        Public ReadOnly Property SchemaNodeCache As IDictionary(Of String, SchemaElement)
            Get
                Return Me._schemaNodeCache
            End Get
        End Property

        ''' <summary>
        ''' Looks up the schema node for an XML node
        ''' </summary>
        Public Function GetSchemaNode(ByVal xmlNodeIn As XmlNode) As SchemaElement
            ' The key must match SchemaElement.Lookup as used when the cache was filled.
            Dim keyString As String = XmlHelpers.UtilXml.GetWildcardPath(xmlNodeIn)

            If Not Me._schemaNodeCache.ContainsKey(keyString) Then
                ' The null check only shapes the message, and it is reached only after the lookup
                ' has failed.
                If xmlNodeIn Is Nothing Then
                    Throw New Exception("Missing Schema Element, XNode is Nothing!")
                Else
                    Throw New Exception(String.Format("Missing Schema Element '{0}', was xnode detached ?", keyString))
                End If
            End If

            Return Me._schemaNodeCache(keyString)
        End Function

        Public Function FindSchemaNode(ByVal xmlNodeNameIn As String) As SchemaElement
            ' Names containing a bracketed filter or ".." segments are turned into the absolute
            ' key form first.
            xmlNodeNameIn = SchemaLoader.ConvertSchemaToRealPath(xmlNodeNameIn)

            If Not Me._schemaNodeCache.ContainsKey(xmlNodeNameIn) Then
                Throw New Exception("Missing Schema Element")
            End If

            Return Me._schemaNodeCache(xmlNodeNameIn)
        End Function

        Public Function GetChildSchemaNode(ByVal xmlNodeIn As XmlNode, ByVal xmlNodeSubitemName As String) As SchemaElement
            Dim returnSchemaItem As SchemaElement
            Dim schemaItem As SchemaElement = Me.GetSchemaNode(xmlNodeIn)

            If schemaItem.Children.ContainsKey(xmlNodeSubitemName) = False Then
                Throw New Exception(String.Format("Cannot Find Schema Element: {0}", xmlNodeSubitemName))
            Else
                returnSchemaItem = schemaItem.Children(xmlNodeSubitemName)
            End If

            Return returnSchemaItem
        End Function


        <Obsolete("There is no need to use this method, you can 'normally' get the element from the collection.Schema property!.")>
        Public Function GetChildSchemaNodeByProvider(ByVal modelObject As IModelObject, ByVal xmlNodeSubitemName As String) As SchemaElement
            Dim returnSchemaItem As SchemaElement
            Dim schemaItem As SchemaElement = modelObject.Schema

            If schemaItem.Children.ContainsKey(xmlNodeSubitemName) = False Then
                Throw New Exception(String.Format("Cannot Find Schema Element: {0}", xmlNodeSubitemName))
            Else
                returnSchemaItem = schemaItem.Children(xmlNodeSubitemName)
            End If

            Return returnSchemaItem
        End Function


#Region " Set-up code: "

        ''' <summary>
        ''' Set up recursive caching to quickly map from XmlNode absolute path to schema sub-node (as XmlNode and Schema Info)
        ''' </summary>
        Public Sub BuildSchemaCache()
            ' Any earlier cache is replaced. Root is only assigned while it is still Nothing, so a
            ' repeated call keeps the first Root object.
            Me._schemaNodeCache = New Dictionary(Of String, SchemaElement)

            ' The first schema node matching _baseXmlType becomes the top of the tree.
            Dim rootNode = Me._doc.SelectSingleNode(Me._baseXmlType, Me._docNameSpaceManager)

            Me.RecursivelyPopulateSchemaNodeCache(Nothing, rootNode)
        End Sub

        ''' <summary>
        ''' Creates one SchemaElement per schema node, depth first, with attributes before sequence
        ''' elements. Adding to the dictionary throws ArgumentException if two nodes produce the
        ''' same Lookup key.
        ''' </summary>
        Private Sub RecursivelyPopulateSchemaNodeCache(ByVal xndPARENTNODE As SchemaElement, ByVal xnd As XmlNode)
            'Declare new node, with parent and matching xnd node...
            Dim cachedNode As SchemaElement = New SchemaElement(Me, xndPARENTNODE, xnd)

            'get root node if root not in dictionary
            If Me._root Is Nothing Then
                ' The first node created is the base type node, and it becomes Root.
                Me._root = cachedNode
            End If

            'Add new node to dictionary

            _schemaNodeCache.Add(cachedNode.Lookup, cachedNode)

            'For complex types (basically anything but leaf elements with no attributes)

            If cachedNode.ComplexSchemaNode IsNot Nothing Then
                'recurse for attributes and non-leaf type elements for complex elements
                'ignore leaf elements (xs:element where no xs:complexType
                For Each xndAttrib As XmlNode In cachedNode.ComplexSchemaNode.SelectNodes("xs:attribute", Me._docNameSpaceManager)
                    RecursivelyPopulateSchemaNodeCache(cachedNode, xndAttrib)
                Next

                ' Only elements directly inside xs:sequence are followed. Content under xs:choice
                ' or xs:all is not cached.
                For Each xndElement As XmlNode In cachedNode.ComplexSchemaNode.SelectNodes("xs:sequence/xs:element", Me._docNameSpaceManager)
                    RecursivelyPopulateSchemaNodeCache(cachedNode, xndElement)
                Next
            End If

        End Sub

        Private Shared Function ConvertSchemaToRealPath(ByVal stringIn As String) As String

            'strip any limitations that are in [ ] brackets 
            If stringIn.Contains("[") And stringIn.Contains("]") Then
                Dim startBracketInt As Integer = stringIn.IndexOf("[")
                Dim endBracketInt As Integer = stringIn.IndexOf("]")

                ' Only the first "[" and the first "]" are used. Replace then removes every
                ' occurrence of that exact text.
                Dim stripString As String = stringIn.Substring(startBracketInt, endBracketInt - startBracketInt + 1)
                stringIn = stringIn.Replace(stripString, "")
            End If


            'skip if not a non-absolute (by convention from here anyway) path name.
            If stringIn.Contains("..") = False Then
                Return stringIn
            End If

            'decode nonabsolute schema path to absolute path, to look up item in the schema node cache
            Dim xpathComponents As List(Of String) = New List(Of String)(Split(stringIn, "/"))
            Dim targetXpathComponents As List(Of String) = New List(Of String)
            Dim referenceList As New List(Of String)(xpathComponents)
            For Each component As String In referenceList
                If component = ".." Then
                    ' Remove last component:
                    targetXpathComponents.RemoveAt(targetXpathComponents.Count - 1)
                Else
                    ' Ordinary case: append component.
                    targetXpathComponents.Add(component)
                End If
            Next

            ' An empty first segment is kept, so "/A/B/../C" rejoins as "/A/C" with its leading
            ' slash.
            Dim returnString As String = ""
            Dim divstring = ""
            For Each stringSub In targetXpathComponents
                returnString &= divstring & stringSub
                divstring = "/"
            Next

            Return returnString

        End Function


#End Region

#End Region

    End Class
End Namespace
