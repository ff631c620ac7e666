Imports Core

Namespace Utilities
    ''' <summary>
    ''' Utility Functions for Working with XPaths
    ''' </summary>
    Friend Class XPathResolver

#Region "Members"

        ''' <summary>
        ''' Protected Friend, so instances can only be created inside this assembly or by derived
        ''' classes; the class keeps per-instance cache state.
        ''' </summary>
        Protected Friend Sub New()
        End Sub

#End Region

#Region "Public"


        ''' <summary>
        ''' Find first element macthing xpath
        ''' </summary>
        ''' <param name="node">Seacrhing Element</param>
        ''' <param name="xpath">XPath</param>
        ''' <returns>First Matching Element or a Nothing if no match</returns>
        Public Function SelectNode(node As IModelObject, xpath As String) As IModelObject
            ' Returns Nothing when there is no match; otherwise the first node in depth-first
            ' order, following the child order that GetChildrenByName gives.
            Dim res As ICollection(Of IModelObject) = SelectNodes(node, xpath)
            Return System.Linq.Enumerable.FirstOrDefault(Of IModelObject)(res)
        End Function

#Region "Re-Written"
#Region "GetElements"
        Public Function SelectNodes(node As IModelObject, xpath As String) As ICollection(Of IModelObject)
            Dim res As New List(Of IModelObject)
            Dim r As IHierarchyNode
            Dim o As Object
            ' Values and keys reached by the path are dropped here, so only model nodes are
            ' returned.
            For Each r In Me.SelectItems(node, xpath)
                o = r
                If TypeOf o Is IModelObject Then
                    res.Add(CType(o, IModelObject))

                End If
            Next r
            Return res
        End Function
#End Region

#Region "Attributes"
        Public Function SelectValues(node As IModelObject, xpath As String) As ICollection(Of IXmlTextSerializable)
            Dim res As New List(Of IXmlTextSerializable)
            Dim r As IHierarchyNode
            Dim o As Object
            For Each r In Me.SelectItems(node, xpath)
                o = r
                ' Value children are returned by SelectItems without being descended into, so they
                ' only appear when the path ends on them.
                If TypeOf o Is IXmlTextSerializable Then
                    res.Add(CType(o, IXmlTextSerializable))

                End If
            Next r
            Return res
        End Function

        Public Function SelectValue(node As IModelObject, xpath As String) As IXmlTextSerializable

            Dim res As IXmlTextSerializable
            ' A single step with no "/" is served from the per-node cache in FindValue; longer
            ' paths walk the whole tree each time and are not cached.
            If Not xpath.Contains("/") Then
                res = Me.FindValue(node, xpath)
            Else
                ' FirstOrDefault gives Nothing when no value matched.
                res = System.Linq.Enumerable.FirstOrDefault(Of IXmlTextSerializable)(Me.SelectValues(node, xpath))
            End If
            Return res
        End Function
#End Region

#Region "GetVariableItems"
        Public Function SelectKeys(node As IModelObject, xpath As String) As ICollection(Of IDataItem)

            Dim res As New List(Of IDataItem)
            Dim r As IHierarchyNode
            Dim o As Object
            For Each r In Me.SelectItems(node, xpath)
                o = r
                If TypeOf o Is IDataItem Then
                    res.Add(CType(o, IDataItem))

                End If
            Next r
            Return res
        End Function

        Public Function SelectKey(node As IModelObject, xpath As String) As IDataItem

            Dim res As IDataItem
            ' Same split as SelectValue: one step goes through the cache, a multi-step path goes
            ' through SelectItems.
            If Not xpath.Contains("/") Then
                res = Me.FindKey(node, xpath)
            Else
                ' Any match that is not an IDataItem was already filtered out by SelectKeys.
                res = System.Linq.Enumerable.FirstOrDefault(Of IDataItem)(Me.SelectKeys(node, xpath))
            End If
            Return res
        End Function

#End Region
#Region "GetCurveItems"
        Public Function SelectAttributes(node As IModelObject, xpath As String) As ICollection(Of IAttributeValue)

            Dim res As New List(Of IAttributeValue)
            Dim r As IHierarchyNode
            Dim o As Object
            For Each r In Me.SelectItems(node, xpath)
                o = r
                If TypeOf o Is IAttributeValue Then
                    res.Add(CType(o, IAttributeValue))

                End If
            Next r
            Return res
        End Function

        Public Function SelectAttribute(node As IModelObject, xpath As String) As IAttributeValue

            Dim res As IAttributeValue
            ' FindAttribute returns Nothing both when the name is missing and when the value found
            ' is not an attribute.
            If Not xpath.Contains("/") Then
                res = Me.FindAttribute(node, xpath)
            Else
                res = System.Linq.Enumerable.FirstOrDefault(Of IAttributeValue)(Me.SelectAttributes(node, xpath))
            End If
            Return res
        End Function

#End Region
#End Region

        <Obsolete("This method should be called with care it is very slow !.")>
        Public Function SelectFirstItem(node As IModelObject, xpath As String) As IHierarchyNode
            Dim res As IHierarchyNode

            ' The full match list is built before the first element is taken, so this costs as
            ' much as SelectItems.
            Dim potentials As ICollection(Of IHierarchyNode) = Me.SelectItems(node, xpath)
            res = System.Linq.Enumerable.FirstOrDefault(Of IHierarchyNode)(potentials)
            Return res
        End Function

        ''' <summary>
        ''' Each call consumes one step of the path and recurses with the rest; an empty path
        ''' returns the current node, and a Nothing node returns an empty list, which also ends ".."
        ''' at the root.
        ''' </summary>
        Public Function SelectItems(node As IModelObject, xpath As String) As ICollection(Of IHierarchyNode)
            Dim res As ICollection(Of IHierarchyNode)
            Dim reachedRoot As Boolean = False
            If node Is Nothing Then
                res = New List(Of IHierarchyNode)
            Else
                Dim stepName As String
                Dim remainder As String
                If node.Parent Is Nothing Then
                    Dim rootPrefix As String = String.Format("*/{0}/", (CObj(node.Schema.Name)))
                    If xpath.StartsWith(rootPrefix) Then
                        xpath = xpath.Substring(rootPrefix.Length)
                    End If
                End If
                If node.Parent Is Nothing Then
                    Dim anyPrefix As String = "*/"
                    If xpath.StartsWith(anyPrefix) Then
                        xpath = xpath.Substring(anyPrefix.Length)
                    End If
                End If
                If xpath = "" Then
                    Return New List(Of IHierarchyNode) From {CType(node, IHierarchyNode)}
                End If
                ' The step is the text before the first "/", and the remainder is everything after
                ' it; for "Link[@id='3']/Lane" the step is "Link[@id='3']" and the remainder is
                ' "Lane".
                stepName = xpath.Split(New Char() {"/".Chars(0)})(0)
                remainder = ""
                If xpath.Contains("/") Then
                    remainder = xpath.Substring(stepName.Length + 1)
                End If
                ' Walks up from the current node, including the node itself, to the nearest node
                ' whose schema name matches; if the root is passed without a match, the result is
                ' empty.
                If stepName.StartsWith("ancestor-or-self::") Then
                    If stepName.Contains("[") Then
                        Throw New Exception("Invalid XPATH - ancestor-or-self::??? cannot have predicate items")
                    End If
                    Dim ancestorName As String = stepName.Substring("ancestor-or-self::".Length)
                    While node.Schema.Name <> ancestorName
                        If Not node.Parent Is Nothing Then
                            node = node.Parent
                        Else
                            reachedRoot = True
                            Exit While
                        End If
                    End While
                    If Not reachedRoot Then
                        Return Me.SelectItems(node, remainder)

                    End If
                    Return New List(Of IHierarchyNode)()
                ElseIf stepName = ".." Then
                    If stepName.Contains("[") Then
                        Throw New Exception("Invalid XPATH - .. (Goto parent) cannot have predicate items")
                    End If
                    ' The parent may be Nothing at the root; the recursive call then returns an
                    ' empty list.
                    node = node.Parent
                    Return Me.SelectItems(node, remainder)
                Else
                    ' "@name" and "attribute::name" both reduce to the plain child name, because
                    ' attributes are found by name through GetChildrenByName like any other child.
                    If stepName.StartsWith("@") Then
                        If stepName.Contains("[") Then
                            Throw New Exception("Invalid XPATH - ancestor-or-self::??? cannot have predicate items")
                        End If
                        stepName = stepName.Substring("@".Length)
                    End If
                    If stepName.StartsWith("attribute::") Then
                        If stepName.Contains("[") Then
                            Throw New Exception("Invalid XPATH - ancestor-or-self::??? cannot have predicate items")
                        End If
                        stepName = stepName.Substring("attribute::".Length)
                    End If
                    Dim predicate As String = ""
                    ' Splits "Link[@id='3']" into the name "Link" and the predicate "[@id='3']",
                    ' which is checked against each candidate child.
                    If stepName.Contains("[") Then
                        Dim baseName As String = stepName.Split(New Char() {"[".Chars(0)})(0)
                        predicate = stepName.Substring(baseName.Length)
                        stepName = baseName
                    End If
                    Dim items As New List(Of IHierarchyNode)
                    Dim child As IHierarchyNode

                    Dim item As Object
                    For Each child In DataModelUtilities.UtilDataModelExploring.GetChildrenByName(node, stepName)
                        item = child
                        ' Only model nodes are filtered by the predicate and recursed into; value
                        ' children are added as they are, whatever the predicate and remainder
                        ' are.
                        If TypeOf item Is IModelObject Then
                            Dim childNode As IModelObject = CType(item, IModelObject)
                            If Me.MatchesPredicates(childNode, predicate) Then
                                items.AddRange(Me.SelectItems(childNode, remainder))
                            End If
                        Else
                            items.Add(CType(item, IHierarchyNode))

                        End If
                    Next child
                    Return CType(items, ICollection(Of IHierarchyNode))
                End If
            End If
            Return res
        End Function

        Private Function MatchesPredicates(node As IModelObject, predicate As String) As Boolean
            ' Each parsed condition is a name and an expected value; all of them must hold for the
            ' node to match.
            Dim predicates As List(Of Tuple(Of String, String)) = App.FileLoading.PathParser.ParsePredicates(predicate)
            Dim condition As Tuple(Of String, String)
            For Each condition In predicates

                Dim itemName As String = condition.Item1.Trim()
                Dim expectedValue As String = condition.Item2.Trim()
                ' The condition name is resolved through SelectValue, so a plain name uses the
                ' cache. SyncLock is re-entrant, so this nested FindValue on the same thread does
                ' not block.
                Dim value As IXmlTextSerializable = Me.SelectValue(node, itemName)


                ' A condition naming a value the node does not have is an error rather than a
                ' non-match.
                If value Is Nothing Then
                    Throw New Exception(String.Format("Unable to find predicate item {0} on {1}", (CObj(itemName)),
                                                      (CObj(node.Schema.Name))))
                End If
                ' The actual text is wrapped in single quotes before comparing, so the expected
                ' value must carry its quotes; text 3 matches "'3'" but not "3".
                If String.Format("'{0}'", (CObj(value.GetXmlText()))) <> expectedValue Then
                    Return False
                End If
            Next condition
            Return True
        End Function

        ''' <summary>
        ''' Like FindAttribute: Nothing when the name is absent or the value found is of a different
        ''' kind.
        ''' </summary>
        Private Function FindKey(node As IModelObject, name As String) As IDataItem

            Dim value As IXmlTextSerializable = Me.FindValue(node, name)
            If value Is Nothing Then
                Return Nothing
            End If
            If Not (TypeOf value Is IDataItem) Then
                Return Nothing
            End If
            Dim key As IDataItem = CType(value, IDataItem)
            Return key
        End Function

        Private Function FindAttribute(node As IModelObject, name As String) As IAttributeValue

            Dim value As IXmlTextSerializable = Me.FindValue(node, name)
            If value Is Nothing Then
                Return Nothing
            End If
            If Not (TypeOf value Is IAttributeValue) Then
                Return Nothing
            End If
            Dim attribute As IAttributeValue = CType(value, IAttributeValue)
            Return attribute
        End Function

        ''' <summary>
        ''' Per-node cache from value name (without "@" or "attribute::") to the value found; all
        ''' access is inside SyncLock cacheLock.
        ''' </summary>
        Private valueCache As New Dictionary(Of IModelObject, Dictionary(Of String, IXmlTextSerializable))()
        Private cacheLock As New Object


        ''' <summary>
        ''' Set by InvalidateCache and only acted on by the next FindValue, which clears the whole
        ''' cache.
        ''' </summary>
        Private cacheInvalidated As Boolean = False

        Private Function FindValue(node As IModelObject, name As String) As IXmlTextSerializable
            ' The name is normalised first so "@id", "attribute::id" and "id" share one cache
            ' entry.
            If name.StartsWith("@") Then
                name = name.Substring("@".Length)
            End If
            If name.StartsWith("attribute::") Then
                name = name.Substring("attribute::".Length)
            End If


            SyncLock cacheLock
                If Me.cacheInvalidated Then
                    valueCache.Clear()
                    Me.cacheInvalidated = False
                End If


                ' An empty dictionary is created on first use for each node, so later lookups on
                ' the node reuse it.
                If Not Me.valueCache.ContainsKey(node) Then
                    Me.valueCache.Add(node, New Dictionary(Of String, IXmlTextSerializable)())
                End If
                Dim dictionary As Dictionary(Of String, IXmlTextSerializable) = Me.valueCache(node)

                ' A cached value is dropped if its parent is now Nothing or disposed, so a value
                ' removed from the tree is looked up again rather than returned.
                If dictionary.ContainsKey(name) Then
                    If dictionary.Item(name).Parent Is Nothing Then
                        dictionary.Remove(name)
                    Else
                        If dictionary.Item(name).Parent.IsDisposed Then
                            dictionary.Remove(name)
                        End If
                    End If
                End If

                If Not dictionary.ContainsKey(name) Then
                    PurgeDisposedEntries()
                    ' Only an item whose schema name equals the plain name is cached;
                    ' Dictionary.Add throws if two such items are found, so one value per name is
                    ' expected.
                    For Each item As IHierarchyNode In Me.SelectItems(node, name)
                        If TypeOf item Is IXmlTextSerializable AndAlso item.Schema.Name = name Then
                            dictionary.Add(name, CType(item, IXmlTextSerializable))
                        End If
                    Next
                End If

                ' A miss is not cached, so a missing name is searched again on every call.
                If Not dictionary.ContainsKey(name) Then
                    Return Nothing

                End If


                Return DirectCast(dictionary.Item(name), IXmlTextSerializable)

            End SyncLock
        End Function

        Private Sub PurgeDisposedEntries()
            ' Static inside an instance method keeps a separate counter for each instance, and it
            ' is only touched under cacheLock. The first 1000 calls just count, and the next call
            ' scans, so a full scan happens once every 1001 calls.
            Static callCount As Integer = 0
            If callCount < 1000 Then
                callCount = callCount + 1
                Return
            Else
                callCount = 0
                ' Keys are copied to a new list first because removing from a Dictionary while
                ' enumerating its Keys would throw.
                For Each key As IModelObject In New List(Of IModelObject)(valueCache.Keys)
                    If key.IsDisposed Then
                        valueCache.Remove(key)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only raises the flag; the clearing happens inside the lock on the next FindValue call.
        ''' </summary>
        Public Sub InvalidateCache()
            Me.cacheInvalidated = True
        End Sub

        Public Function GetXPath(item As IHierarchyNode) As String
            If TypeOf item Is IModelObject Then
                Return BuildNodeXPath(CType(item, IModelObject), True)
            ElseIf TypeOf item Is IXmlTextSerializable Then
                Return Me.BuildValueXPath(CType(item, IXmlTextSerializable), True)
            Else
                ' Anything that is neither a model node nor a serializable value has no path form.
                Throw New Exception("Unsupported Type!")
            End If
        End Function

        Public Function GetValueXPath(value As IXmlTextSerializable) As String
            Return Me.BuildValueXPath(value, True)
        End Function

        Public Function GetValueXPathWithoutKeys(value As IXmlTextSerializable) As String
            Return Me.BuildValueXPath(value, False)
        End Function

        Public Function GetNodeXPath(node As IModelObject) As String
            Return BuildNodeXPath(node, True)
        End Function

        Public Function GetNodeXPathWithoutKeys(node As IModelObject) As String
            Return BuildNodeXPath(node, False)
        End Function

        Private Function BuildValueXPath(value As IXmlTextSerializable, includeKeys As Boolean) As String
            ' Attributes are written with the "attribute::" axis, and other values as a plain
            ' child step; a Nothing value fails both TypeOf tests and reaches the exception.
            If TypeOf value Is IAttributeValue Then
                Dim attribute As IAttributeValue = CType(value, IAttributeValue)
                Return Me.BuildNodeXPath(attribute.Parent, includeKeys) & "/attribute::" & attribute.Schema.Name
            ElseIf TypeOf value Is IXmlTextSerializable Then
                Dim textValue As IXmlTextSerializable = CType(value, IXmlTextSerializable)
                Return Me.BuildNodeXPath(textValue.Parent, includeKeys) & "/" & textValue.Schema.Name
            Else
                Throw New Exception("Unknown Type for XPath!")
            End If
        End Function


        Protected Overridable Overloads Function BuildNodeXPath(node As IModelObject, includeKeys As Boolean) As String

            Dim path As String = "*/"

            If node.Parent Is Nothing = False Then
                path = Me.BuildNodeXPath(node.Parent, includeKeys) & "/"
            End If

            path += node.Schema.Name

            If includeKeys = True Then
                Dim conditions As New List(Of String)
                ' Builds the key predicate from the node's own values: every attribute (but not on
                ' the root) and every data item flagged UniqueId or CompositeId, in the order
                ' GetValueProperties returns them.
                For Each value As IXmlTextSerializable In DataModelUtilities.UtilDataModelExploring.GetValueProperties(node)
                    Dim attribute As IAttributeValue = TryCast(value, IAttributeValue)
                    If attribute Is Nothing = False Then
                        If node.Parent Is Nothing = False Then
                            ' Values are quoted with single quotes without escaping, matching the
                            ' quoted comparison in MatchesPredicates.
                            conditions.Add(String.Format("@{0}='{1}'", (CObj(value.Schema.Name)), (CObj(value.GetXmlText()))))

                        End If
                    ElseIf TypeOf value Is IDataItem Then
                        If value.Schema.UniqueId = True Or value.Schema.CompositeId = True Then
                            conditions.Add(String.Format("{0}='{1}'", (CObj(value.Schema.Name)), (CObj(value.GetXmlText()))))

                        End If

                    End If
                Next

                Dim isFirst As Boolean = True
                Dim predicate As String = ""
                ' Joins the conditions with " and "; for two conditions the result is "[@id='3'
                ' and Name='A']", and with none, no brackets are added.
                For Each condition In conditions

                    If isFirst = False Then
                        predicate &= " and "
                    End If

                    predicate &= condition
                    isFirst = False
                Next

                If predicate.Length > 0 Then
                    predicate = String.Format("[{0}]", predicate)
                End If
                path += predicate

            End If

            Return path
        End Function


#End Region

#Region "Private"

        ''' <summary>
        ''' Find first element macthing xpath
        ''' </summary>
        ''' <param name="dataFile">Seacrhing DataFile</param>
        ''' <param name="xpath">XPath</param>
        ''' <returns>First Matching Element or a Nothing if no match</returns>
        Public Function FindNode(dataFile As Framework.DataFileNS.DataFile, xpath As String) As IModelObject
            ' Starts with the whole path as parentPath and an empty step, so the first attempt is
            ' the path exactly as given.
            Return Me.FindNodeRecursive(dataFile, xpath, "", "")
        End Function

        Private Function FindNodeRecursive(dataFile As Framework.DataFileNS.DataFile, parentPath As String, stepName As String, childPath As String) As IModelObject

            ' The combined path is always the original full path at whatever level, until a
            ' relaxed step is tried below.
            Dim found As IModelObject = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(dataFile.Data, CombinePath(parentPath, stepName, childPath))

            If found Is Nothing = False Then
                Return found
            Else
                ' Only the step at this level is relaxed; deeper steps in childPath keep their
                ' predicates as written.
                If stepName.Contains("[") = True Then
                    '            We need to try for an element which has an ID instead of "ID='"
                    '            Typically used when we say <FORSdffsd/BLAH[blah='blah'] and
                    '           want to find the blah which has an ID
                    Dim stringWork As String = stepName
                    Dim startPos As Integer = stringWork.IndexOf("[")
                    ' idText is taken between the first "=" and the first "]" with quotes removed;
                    ' for "Lane[@Index='3']" it is 3.
                    Dim endPos As Integer = stringWork.IndexOf("=") + 1
                    Dim finPos As Integer = stringWork.IndexOf("]")

                    Dim baseName As String = stepName.Substring(0, startPos)
                    Dim idText As String = stepName.Substring(endPos, finPos - endPos).Replace("'", "")

                    ' For an "[ID=" predicate with a numeric id, the predicate is dropped and the
                    ' first node with the base name is taken, found through this class's
                    ' SelectNode rather than the helper.
                    If InStr(stringWork, "[ID=") > 0 Then
                        If IsNumeric(idText) = False Then GoTo continue_
                        Dim parentNode As IModelObject = Me.SelectNode(dataFile.Data, CombinePath(parentPath, baseName, childPath))
                        If parentNode Is Nothing Then GoTo continue_

                        found = parentNode
                        Return found

                    ElseIf InStr(stringWork, "[@Index=") > 0 Then
                        If IsNumeric(idText) = False Then GoTo continue_
                        Dim uniqueId As Integer = CInt(idText)

                        ' Tries lower indices counting down to zero; for idText 3 it tries Index
                        ' 2, then 1, then 0, and returns the first hit.
                        While uniqueId > 0
                            uniqueId -= 1
                            found = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(dataFile.Data, CombinePath(parentPath, String.Format("{0}[@Index='{1}']", (CObj(baseName)), (CObj(uniqueId))), "" & childPath))
                            If found Is Nothing = False Then
                                Return found
                            End If
                        End While
                    End If
continue_:
                    ' The last relaxation at this level drops the predicate entirely; it runs for
                    ' any predicate, including a numeric ID or Index that found nothing.
                    found = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(dataFile.Data, CombinePath(parentPath, baseName, childPath))
                    If found Is Nothing = False Then
                        Return found
                    End If
                End If

                ' Stops when no step is left to move up to; a path of one step, such as the
                ' leading "*", is never relaxed.
                If parentPath.Length = 0 Then
                    Return Nothing
                ElseIf parentPath.Contains("/") = False Then
                    Return Nothing
                Else

                    ' Non terminl Nodes is everything in that's not in the ciruit to 
                    ' get to the terminal node.
                    Dim nonTerminalNodes As String = Left(parentPath, (parentPath.LastIndexOf("/")))

                    Dim lastStep As String = Right(parentPath, parentPath.Length - (parentPath.LastIndexOf("/") + 1))

                    Return FindNodeRecursive(dataFile, nonTerminalNodes, lastStep, CombinePath(stepName, childPath, ""))
                End If
            End If
        End Function

        ''' <summary>
        ''' basePath is used as given even when empty, so CombinePath("", "A", "") gives "/A"; a
        ''' blank step or child adds no slash.
        ''' </summary>
        Private Function CombinePath(basePath As String, stepName As String, childPath As String) As String
            Dim path As String
            path = basePath

            If Trim(stepName).Length > 0 Then
                path &= "/" & stepName

            End If

            If Trim(childPath).Length > 0 Then
                path &= "/" & childPath
            End If

            Return path
        End Function

#End Region

    End Class


End Namespace
