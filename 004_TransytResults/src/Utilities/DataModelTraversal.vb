' Walks trees of model objects by reflection, treating only properties that carry a
' CollectionItemAttribute as part of the model. The private PropertyCache finds those properties
' once per runtime type and keeps them, with their attributes, in shared dictionaries used by
' every instance. A property whose attribute is marked IsPartOfRawStructure holds a list whose
' model-object entries are children; any other attributed property holds a single model object or
' text-serializable value. GetChildren is the base for most searches here, which recurse through
' it, while FindMatchingObjects and FindByLookupPath go through
' DataModelUtilities.UtilDataModelExploring instead. ValidateCaches lets callers check the caches'
' size in debug mode.
Imports System.Reflection
Imports Core


Namespace Utilities
Friend Class DataModelTraversal

    Protected Friend Sub New()
    End Sub

    ''' <summary>
    ''' Depth-first and pre-order: a node that is of type T and is also a model object is added and
    ''' then searched, so parents come before their descendants; for A → B(T) → C(T), searching A
    ''' gives [B, C]. The starting object itself is never tested.
    ''' </summary>
    Public Function FindAllOfType(Of T)(modelObject As IModelObject) As List(Of T)

        Dim results As New List(Of T)

        For Each node As IHierarchyNode In GetChildren(modelObject)
            If TypeOf node Is T Then
                results.Add(CType(node, T))
            End If
            If TypeOf node Is IModelObject Then
                results.AddRange(FindAllOfType(Of T)(CType(node, IModelObject)))
            End If
        Next

        Return results
    End Function
    ''' <summary>
    ''' Selects by the declared property type, not the runtime value, and a property holding Nothing
    ''' is added as Nothing, whereas GetChildren skips nulls.
    ''' </summary>
    Public Function GetValueProperties(modelObject As IModelObject) As List(Of IXmlTextSerializable)

        Dim results As New List(Of IXmlTextSerializable)

        For Each prop As PropertyInfo In PropertyCache.GetAttributedProperties(modelObject)
            If GetType(IXmlTextSerializable).IsAssignableFrom(prop.PropertyType) Then
                Dim value As Object = prop.GetValue(modelObject, Nothing)
                results.Add(CType(value, IXmlTextSerializable))
            End If
        Next

        Return results
    End Function
    ''' <summary>
    ''' Same selection rule as GetValueProperties, for properties declared as IDataItem; null values
    ''' are kept.
    ''' </summary>
    Public Function GetReferenceProperties(modelObject As IModelObject) As List(Of IDataItem)

        Dim results As New List(Of IDataItem)

        For Each prop As PropertyInfo In PropertyCache.GetAttributedProperties(modelObject)
            If GetType(IDataItem).IsAssignableFrom(prop.PropertyType) Then
                Dim value As Object = prop.GetValue(modelObject, Nothing)
                results.Add(CType(value, IDataItem))
            End If
        Next

        Return results
    End Function
    ''' <summary>
    ''' Same selection rule again, for properties declared as IAttributeValue.
    ''' </summary>
    Public Function GetSecondaryProperties(modelObject As IModelObject) As List(Of IAttributeValue)

        Dim results As New List(Of IAttributeValue)

        For Each prop As PropertyInfo In PropertyCache.GetAttributedProperties(modelObject)
            If GetType(IAttributeValue).IsAssignableFrom(prop.PropertyType) Then
                Dim value As Object = prop.GetValue(modelObject, Nothing)
                results.Add(CType(value, IAttributeValue))
            End If
        Next

        Return results
    End Function

    ''' <summary>
    ''' Post-order: a child's own matches are added before the child, so root → X("Link") →
    ''' Y("Link") yields [Y, X]. The starting object's own name is not checked.
    ''' </summary>
    Public Function FindDescendantsByName(modelObject As IModelObject, name As String) As List(Of IModelObject)
        Dim results As New List(Of IModelObject)
        For Each child As IModelObject In GetChildObjects(modelObject)
            results.AddRange(FindDescendantsByName(child, name))
            If child.Schema.Name = name Then results.Add(child)
        Next
        Return results
    End Function
    ''' <summary>
    ''' Searches the whole data file for objects with the same schema name, then keeps those whose
    ''' Lookup equals this object's. With includeSelf False the given instance is left out by
    ''' reference, so another object with an equal Lookup still stays in. With uniqueResults set,
    ''' the list is replaced by the output of SortNodesForDisplay.
    ''' </summary>
    Public Function FindMatchingObjects(dataFile As Framework.DataFileNS.DataFile, modelObject As IModelObject, Optional includeSelf As Boolean = True, Optional uniqueResults As Boolean = True) As List(Of IModelObject)

        Dim lookup As String = modelObject.Schema.Lookup
        Dim results As New List(Of IModelObject)

        Dim candidates As ICollection(Of IModelObject) = DataModelUtilities.UtilDataModelExploring.FindDescendantsByName(dataFile.Data, modelObject.Schema.Name)
        For Each candidate As IModelObject In candidates
            If includeSelf OrElse candidate IsNot modelObject Then
                If candidate.Schema.Lookup = lookup Then results.Add(candidate)
            End If
        Next

        If uniqueResults Then
            results = DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(Of IModelObject)(results, Nothing)
        End If

        Return results
    End Function
    ''' <summary>
    ''' GetChildren filtered to model objects, so text-serializable value nodes are dropped.
    ''' </summary>
    Public Function GetChildObjects(modelObject As IModelObject) As List(Of IModelObject)
        Dim results As New List(Of IModelObject)
        For Each entry As Object In GetChildren(modelObject)
            If TypeOf entry Is IModelObject Then
                results.Add(CType(entry, IModelObject))
            End If
        Next
        Return results
    End Function
    ''' <summary>
    ''' Only direct children are compared by schema name; there is no recursion.
    ''' </summary>
    Public Function GetChildObjectsByName(modelObject As IModelObject, name As String) As List(Of IModelObject)
        Dim results As New List(Of IModelObject)
        For Each entry As Object In GetChildren(modelObject)
            If TypeOf (entry) Is IModelObject Then
                Dim child As IModelObject = CType(entry, IModelObject)
                If (child.Schema.Name = name) Then results.Add(child)
            End If
        Next
        Return results
    End Function
    ''' <summary>
    ''' Unlike GetChildObjectsByName, value nodes are matched as well, since every IHierarchyNode
    ''' has a schema name.
    ''' </summary>
    Public Function GetChildrenByName(modelObject As IModelObject, name As String) As List(Of IHierarchyNode)
        Dim results As New List(Of IHierarchyNode)
        For Each node As IHierarchyNode In GetChildren(modelObject)
            If (node.Schema.Name = name) Then results.Add(node)
        Next
        Return results
    End Function

    ''' <summary>
    ''' When the object is itself a list, its model-object entries are returned and its properties
    ''' are not read. Otherwise, unlike GetChildren, a raw-structure collection is added as one
    ''' entry rather than expanded, and single-valued properties holding Nothing are not filtered
    ''' out.
    ''' </summary>
    Public Function GetContainedItems(modelObject As IModelObject) As IList(Of IHierarchyNode)
        Dim results As New List(Of IHierarchyNode)
        Dim itemList As IList = TryCast(modelObject, IList)
        If itemList IsNot Nothing Then
            For Each item In itemList
                Dim child As IModelObject = TryCast(item, IModelObject)
                If child IsNot Nothing Then results.Add(child)
            Next
            Return results
        Else
            ' Properties come back in the order of the type's GetProperties result, which sets the
            ' order of the results.
            For Each prop As PropertyInfo In PropertyCache.GetAttributedProperties(modelObject)
                Dim itemAttribute As CollectionItemAttribute = PropertyCache.GetDataAttribute(prop)
                If itemAttribute Is Nothing Then Throw New Exception("Missing Attribute!")
                If Not itemAttribute.IsPartOfRawStructure Then
                    If GetType(IModelObject).IsAssignableFrom(prop.PropertyType) Then
                        Dim value As Object = prop.GetValue(modelObject, Nothing)
                        results.Add(CType(value, IModelObject))
                    ElseIf GetType(IXmlTextSerializable).IsAssignableFrom(prop.PropertyType) Then
                        Dim textValue As Object = prop.GetValue(modelObject, Nothing)
                        results.Add(CType(textValue, IXmlTextSerializable))
                    End If
                Else
                    Dim collection As IList = TryCast(prop.GetValue(modelObject, Nothing), IList)
                    If collection Is Nothing Then Throw New Exception("Unable to find collection")
                    results.Add(CType(collection, IModelObject))
                End If
            Next
            Return results
        End If
    End Function
    ''' <summary>
    ''' Children come in property order, each raw-structure collection expanded in place. Null
    ''' single-valued properties and collection entries that are not model objects are skipped
    ''' quietly. A raw-structure property whose value is not an IList throws.
    ''' </summary>
    Public Function GetChildren(modelObject As IModelObject) As List(Of IHierarchyNode)
        Dim results As New List(Of IHierarchyNode)
        For Each prop As PropertyInfo In PropertyCache.GetAttributedProperties(modelObject)
            Dim itemAttribute As CollectionItemAttribute = PropertyCache.GetDataAttribute(prop)
            If itemAttribute Is Nothing Then Throw New Exception("Missing Attribute!")
            ' The attribute flag splits list-holding properties from single-valued ones; without
            ' it, a collection would be read as one node.
            If Not itemAttribute.IsPartOfRawStructure Then
                If GetType(IModelObject).IsAssignableFrom(prop.PropertyType) Then
                    Dim value As Object = prop.GetValue(modelObject, Nothing)
                    If value IsNot Nothing Then results.Add(CType(value, IModelObject))
                ElseIf GetType(IXmlTextSerializable).IsAssignableFrom(prop.PropertyType) Then
                    Dim textValue As Object = prop.GetValue(modelObject, Nothing)
                    If textValue IsNot Nothing Then results.Add(CType(textValue, IXmlTextSerializable))
                End If
            Else
                Dim collection As IList = TryCast(prop.GetValue(modelObject, Nothing), IList)
                If (collection Is Nothing) Then Throw New Exception("Unable to find collection")
                For Each entry As Object In collection
                    Dim child As IModelObject = TryCast(entry, IModelObject)
                    If (child IsNot Nothing) Then
                        results.Add(child)
                    End If
                Next
            End If
        Next
        Return results
    End Function

    ''' <summary>
    ''' Recurses into nested model objects and into every collection entry. A value property matches
    ''' when valueType is assignable from its declared type, so passing a base or interface type
    ''' collects every property declared as a derived type.
    ''' </summary>
    Public Function FindValuesOfType(modelObject As IModelObject, valueType As Type) As List(Of IXmlTextSerializable)

        Dim results As New List(Of IXmlTextSerializable)
        For Each prop As PropertyInfo In PropertyCache.GetAttributedProperties(modelObject)
            Dim itemAttribute As CollectionItemAttribute = PropertyCache.GetDataAttribute(prop)
            If itemAttribute Is Nothing Then Throw New Exception("Missing Attribute!")
            If Not itemAttribute.IsPartOfRawStructure Then
                If GetType(IModelObject).IsAssignableFrom(prop.PropertyType) Then
                    Dim value As Object = prop.GetValue(modelObject, Nothing)
                    If value IsNot Nothing Then results.AddRange(FindValuesOfType(CType(value, IModelObject), valueType))
                Else
                    If valueType.IsAssignableFrom(prop.PropertyType) Then
                        Dim textValue As Object = prop.GetValue(modelObject, Nothing)
                        If textValue IsNot Nothing Then results.Add(CType(textValue, IXmlTextSerializable))
                    End If
                End If
            Else
                Dim collection As IList = TryCast(prop.GetValue(modelObject, Nothing), IList)
                Dim itemType As Type = prop.PropertyType.GetGenericArguments()(0)
                If collection Is Nothing Then Throw New Exception("Unable to find collection")
                ' Stricter than GetChildren: a collection entry that is not a model object throws
                ' instead of being skipped.
                For Each entry As Object In collection
                    Dim child As IModelObject = TryCast(entry, IModelObject)
                    If child Is Nothing Then Throw New Exception("Unable to get item from collection!")
                    results.AddRange(FindValuesOfType(child, valueType))
                Next
            End If
        Next
        Return results
    End Function

    ''' <summary>
    ''' The name is pluralised by appending "s", so "Link" finds a property named "Links". Matching
    ''' uses the dictionary's default case-sensitive comparer. A name with no match throws rather
    ''' than returning Nothing.
    ''' </summary>
    Public Function GetCollectionByName(modelObject As IModelObject, collectionName As String) As IList
        collectionName = collectionName + "s"
        Dim collections As New Dictionary(Of String, IList)
        For Each prop As PropertyInfo In PropertyCache.GetAttributedProperties(modelObject)
            Dim itemAttribute As CollectionItemAttribute = PropertyCache.GetDataAttribute(prop)
            ' Properties without the attribute and single-valued properties are ignored;
            ' raw-structure properties holding Nothing are skipped.
            If itemAttribute IsNot Nothing AndAlso itemAttribute.IsPartOfRawStructure Then
                Dim collection As IList = TryCast(prop.GetValue(modelObject, Nothing), IList)
                If collection IsNot Nothing Then
                    ' The property type must be generic, since its first type argument is read.
                    ' Item types with no base type, such as interfaces or Object, are not
                    ' registered.
                    If prop.PropertyType.GetGenericArguments()(0).BaseType IsNot Nothing Then
                        collections.Add(prop.Name, collection)
                    End If
                End If
            End If
        Next
        If Not collections.ContainsKey(collectionName) Then Throw New Exception("Unable to find collection!")
        Return collections(collectionName)
    End Function

    ''' <summary>
    ''' Returns the first raw-structure collection, in property order, that is an IList(Of T), or
    ''' Nothing when none is. Every property is still read after a match is found.
    ''' </summary>
    Public Function GetFirstCollection(Of T)(modelObject As IModelObject) As IList(Of T)
        Dim collections As New List(Of IList(Of T))
        For Each prop As PropertyInfo In PropertyCache.GetAttributedProperties(modelObject)
            Dim itemAttribute As CollectionItemAttribute = PropertyCache.GetDataAttribute(prop)
            If (itemAttribute IsNot Nothing AndAlso itemAttribute.IsPartOfRawStructure) Then
                Dim typedCollection As IList(Of T) = TryCast(prop.GetValue(modelObject, Nothing), IList(Of T))
                If typedCollection IsNot Nothing Then collections.Add(typedCollection)
            End If
        Next
        Return collections.FirstOrDefault()
    End Function

    ''' <summary>
    ''' The search is pruned by prefix. An object whose Lookup equals the path is returned without
    ''' searching below it, and only children whose Lookup is a prefix of the path are explored. For
    ''' the path "A/B/C", a child "A/B" is searched and a child "A/X" is skipped.
    ''' </summary>
    Public Function FindByLookupPath(modelObject As IModelObject, lookupPath As String) As List(Of IModelObject)
        Dim results As New List(Of IModelObject)
        If (modelObject.Schema.Lookup = lookupPath) Then
            results.Add(modelObject)
            Return results
        End If
        For Each child As IModelObject In DataModelUtilities.UtilDataModelExploring.GetChildObjects(modelObject)
            If (lookupPath.StartsWith(child.Schema.Lookup)) Then
                results.AddRange(FindByLookupPath(child, lookupPath))
            End If
        Next
        Return results
    End Function
    ''' <summary>
    ''' Does nothing outside debug mode; in debug mode it throws once the caches pass their limits.
    ''' </summary>
    Public Sub ValidateCaches()
        PropertyCache.CheckCacheSize()
    End Sub

    ''' <summary>
    ''' Both dictionaries are Shared, so entries last for the process and are shared by every
    ''' DataModelTraversal. They gain one entry per distinct runtime type or property seen, and
    ''' nothing here removes entries.
    ''' </summary>
    Private Class PropertyCache


        Private Shared _propertiesByType As New Dictionary(Of Type, List(Of PropertyInfo))
        Private Shared _attributesByProperty As New Dictionary(Of PropertyInfo, CollectionItemAttribute)

        ''' <summary>
        ''' Keyed by the runtime type, so each derived type gets its own entry. GetProperties with
        ''' no arguments covers public properties only. The returned list is the cached instance
        ''' itself, so callers share it.
        ''' </summary>
        Public Shared Function GetAttributedProperties(modelObject As IModelObject) As IList(Of PropertyInfo)
            Dim objectType As Type = modelObject.GetType
            If (Not _propertiesByType.ContainsKey(objectType)) Then
                Dim allProperties As New List(Of PropertyInfo)(objectType.GetProperties())
                Dim attributedProperties As New List(Of PropertyInfo)
                For Each prop As PropertyInfo In allProperties
                    If (GetDataAttribute(prop) IsNot Nothing) Then
                        attributedProperties.Add(prop)
                    End If
                Next
                _propertiesByType.Add(objectType, attributedProperties)
            End If
            Return _propertiesByType(objectType)
        End Function
        ''' <summary>
        ''' Reads the CollectionItemAttribute through GetCustomAttribute and stores the result keyed
        ''' by PropertyInfo, so later calls for the same property are served from the dictionary.
        ''' </summary>
        Public Shared Function GetDataAttribute(prop As PropertyInfo) As CollectionItemAttribute
            Dim itemAttribute As CollectionItemAttribute = Nothing
            _attributesByProperty.TryGetValue(prop, itemAttribute)
            If itemAttribute IsNot Nothing Then
                Return itemAttribute
            Else
                itemAttribute = CType(System.Attribute.GetCustomAttribute(prop, GetType(CollectionItemAttribute)), CollectionItemAttribute)
                _attributesByProperty.Add(prop, itemAttribute)
                Return _attributesByProperty(prop)
            End If
        End Function

        Public Shared Sub CheckCacheSize()
            ' The limits are 1000 types and 10000 properties. Or evaluates both counts, and the
            ' exception is raised only while AppState.DebugMode is set.
            If App.Common.AppState.DebugMode AndAlso (_propertiesByType.Count > 1000 Or _attributesByProperty.Count > 10000) Then Throw New Exception("Error, Internal caches appear to have grown for no particular reason, this needs investigating.")
        End Sub
    End Class
End Class
End Namespace
