' Builds a new data file from an older table-format XML file, using an IDataFileStore adapter that
' picks the source root node, builds path suffixes, rewrites paths and is called at fixed points
' of the import. The source XML is first corrected in place, then flattened into dictionaries that
' map slash-separated model paths to inner XML. The adapter's XpathChange list rewrites those
' paths, and UpdateDocumentFromDictionary applies them to the model. Network data is applied
' first, then each analysis set, demand set and result set in turn. ItemLocator resolves the paths
' and caches the model nodes it reaches on the way.
Imports System.Xml
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports Localisation
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataEditorFields
Imports App.FileLoading
Imports App.Common
Imports TransytImport
Imports TransytResults
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYT.ImportExport

    ''' <summary>
    ''' Stateless importer: every member is Shared, and all working state is passed from call to
    ''' call as the new file, the parsed source document and the update dictionaries.
    ''' </summary>
    Public Class TableImport

        ''' <summary>
        ''' Reports any failure inside the import as one exception whose message names only the
        ''' loader, so callers see that message and not the underlying error.
        ''' </summary>
        Public Shared Function ImportFile(fileName As String, tableLoader As IDataFileStore, prompt As Boolean) As DataFile
            Try
                Return ImportOrigTranposedFile(fileName, tableLoader, prompt)
            Catch ex As Exception
                Throw New Exception(String.Format("Unable to Import {0} file", tableLoader.GetName()))
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing when the adapter's WriteDocument declines the parsed document; otherwise
        ''' returns the populated file with its first analysis and demand sets selected.
        ''' </summary>
        Private Shared Function ImportOrigTranposedFile(fileName As String, tableLoader As IDataFileStore, prompt As Boolean) As DataFile
            ' Both input and result traffic units are set to passenger car units before any data
            ' is applied, so imported values are read in that unit.
            Dim newFile As New DataFileTransyt(False)
            newFile.TransytData.Options.Units.TrafficUnitsInput.Value = TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
            newFile.TransytData.Options.Units.TrafficUnitsResults.Value = TrafficUnitsSetting.TrafficUnit.PassengerCarUnits


            ' Status text stays shown until later ShowStatus calls replace it.
            AppState.StatusManager.ShowStatus(String.Format(Translator.Translate("Importing {0} file..."), tableLoader.GetName()), True)
            ' The new file takes the source path first, and that is the name written to the
            ' recent-files list before any renaming.
            newFile.FileName.FileName = fileName
            AppState.FileManager.LastFiles.RecordRecentFile(newFile)


            ' When the adapter reports changes, the file is renamed so saving can't overwrite the
            ' source; for example, source "net.xml" becomes "Import of net" plus the application
            ' extension in the same folder, made unique by GetAFileName.
            If tableLoader.HasChanges() Then
                Dim newFileName As String = String.Format(Translator.Translate("Import of {0}{1}"), newFile.FileName.FileNameNoExtensionOrPath, AppHost.ElvitroApplication.FileExtension)
                ' get a unique file name
                newFileName = AppState.FileManager.GetAFileName(System.IO.Path.Combine(newFile.FileName.Path, newFileName))

                newFile.FileName.FileName = newFileName
            End If

            ' The refresh creates the default sets, and the first analysis set and first demand
            ' set are then named "Del_Test" so they can be found and removed once the imported
            ' sets exist; the code needs at least one of each after the refresh.
            newFile.RefreshSystem(True, Nothing, False)
            newFile.TransytData.AnalysisSets.AnalysisSets.FirstOrDefault().Name.Value = "Del_Test"
            newFile.TransytData.DemandSets.DemandSets.FirstOrDefault().Name.Value = "Del_Test"


            ' Loading first tries the normal file stream; if that fails, the file is read again as
            ' a compressed stream and uncompressed before parsing.
            Dim inputDoc As New XmlDocument()
            Try
                inputDoc.Load(DataFile.OpenFileStream(fileName))
            Catch ex As Exception
                Using fileStream As System.IO.Stream = FileIo.FileToStream(fileName)
                    Using stream As System.IO.Stream = FileIo.UncompressStream(fileStream)
                        inputDoc.Load(stream)
                    End Using
                End Using
            End Try


            ' The adapter picks the node that the whole import reads from; with no such node there
            ' is nothing to import, so the import fails here.
            Dim oldFileVersionNode As XmlNode = tableLoader.CreateNode(inputDoc)
            If oldFileVersionNode Is Nothing Then
                Throw New Exception(String.Format(Translator.Translate("Unable to Import {0} file"), tableLoader.GetName()))
            End If

            ' The VersionLastSavedFrom attribute must be present on that node; its text is also
            ' parsed as a Version later when demand sets are imported.
            newFile.Data.AttVersionLastSavedFrom.Value = oldFileVersionNode.Attributes("VersionLastSavedFrom").InnerText

            newFile.Data.AttFileOrigin.Value = "Import from " & newFile.Data.AttVersionLastSavedFrom.Value
            ' WriteDocument gates everything below; when it returns False the new file is dropped
            ' and the method returns Nothing.
            If tableLoader.WriteDocument(inputDoc) Then
                ' Index renumbering and fuel-parameter pruning run on the XML before it is
                ' flattened, so the generated paths use the corrected indexes.
                CorrectTRANS15_16ImportFiles(inputDoc)
                ' Clearing the root's default arms, links, matrices and controller streams means
                ' only the imported items appear in those collections.
                PopulateDataStructure(newFile.TransytData)


                AppState.StatusManager.ShowStatus(Translator.Translate("Analysing file..."), True)
                Dim updateList As New Dictionary(Of String, String)
                SpreadTableDataIntoUpdateDictionary(oldFileVersionNode, "*", tableLoader, updateList)

                ' Paths are rewritten to the current model layout before any of them are looked
                ' up.
                updateList = TableEdit(updateList, tableLoader)

                'load the static data first so the correct naive links are created
                UpdateDocumentFromDictionary(newFile, updateList, True, True)

                ' Calculation is suspended for all three managers while the many single edits
                ' below are made.
                newFile.ResultsSetManager.SuspendCalculation(True)
                newFile.AnalysisSetManager.SuspendCalculation(True)
                newFile.DemandSetManager.SuspendCalculation(True)
                ' The first imported analysis set and demand set, ordered by Index, are selected
                ' before the placeholders are removed.
                newFile.AnalysisSetManager.SelectAnalysisSet((From aSet In newFile.AnalysisSetManager.GetDataSets() Where aSet.Name.Value IsNot "Del_Test" Order By aSet.Index.Value Select aSet).FirstOrDefault(), False, False)
                newFile.DemandSetManager.SelectDemandSet((From dSet In newFile.Data.DemandSets.DemandSet Where dSet.Name.Value IsNot "Del_Test" Order By dSet.Index.Value Select dSet).FirstOrDefault(), False, False)

                ' Each "Del_Test" placeholder is removed from its collection and disposed, so only
                ' imported sets take part in the per-set loops below.
                Dim removedSet As IModelObject = Nothing
                removedSet = (From aSet In newFile.TransytData.AnalysisSets.AnalysisSets Where aSet.Name.Value = "Del_Test").FirstOrDefault()
                If removedSet IsNot Nothing Then
                    newFile.TransytData.AnalysisSets.AnalysisSets.Remove(DirectCast(removedSet, AnalysisSet))
                    DirectCast(removedSet, AnalysisSet).Dispose()
                End If

                removedSet = (From dSet In newFile.TransytData.DemandSets.DemandSets Where dSet.Name.Value = "Del_Test").FirstOrDefault()
                If removedSet IsNot Nothing Then
                    newFile.TransytData.DemandSets.DemandSets.Remove(DirectCast(removedSet, DemandSet))
                    DirectCast(removedSet, DemandSet).Dispose()
                End If

                ' now add the rest of the sets then get to it 
                Dim originalNumberOfTimeSegments As Integer = newFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value
                ' At least two time segments are used during the import, and the original count is
                ' restored afterwards; for example, 1 becomes 2 while 4 stays 4.
                Dim numberOfTimeSegments As Integer = System.Math.Max(2, originalNumberOfTimeSegments)

                newFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = numberOfTimeSegments
                ' The refresh rebuilds time-segment-dependent data with the raised count before
                ' any per-set data is applied.
                newFile.RefreshSystem(True, Nothing, False)

                'We need to disable the enabling & disabling of results as 
                'we dont want user to be able to enable or diseble results here.
                Dim currentSave As Boolean = newFile.DemandSetManager.EnableEnablingAndDisabling
                ' Both flags are saved here and restored after the per-set work, so the import
                ' leaves them as it found them.
                Dim currentSave2 As Boolean = newFile.AnalysisSetManager.EnableEnablingAndDisabling

                newFile.DemandSetManager.EnableEnablingAndDisabling = False
                newFile.AnalysisSetManager.EnableEnablingAndDisabling = False
                ' The network dictionary is applied again with each analysis set selected, so
                ' every set gets the network-level values and not only the first one.
                For Each currentAnalysisSet As IFrameworkAnalysisSet In newFile.AnalysisSetManager.GetDataSets()
                    AppState.StatusManager.ShowStatus(String.Format(Translator.Translate("Adding Analysis Set '{0}'"), PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(newFile, currentAnalysisSet).Heading), True)
                    ' The raised segment count is set again before each selection, so every set is
                    ' worked on with the same count.
                    newFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = numberOfTimeSegments
                    newFile.AnalysisSetManager.SelectAnalysisSet(currentAnalysisSet, False, False)
                    UpdateDocumentFromDictionary(newFile, updateList, True, True)
                Next

                For Each currentDemandSet As IFrameworkDemandSet In newFile.DemandSetManager.GetDataSets()
                    AppState.StatusManager.ShowStatus(String.Format(Translator.Translate("Adding Demand Set '{0}'"), PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(newFile, currentDemandSet).Heading), True)
                    newFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = numberOfTimeSegments
                    ' Demand sets are selected with True as the second argument, while analysis
                    ' sets in these loops use False.
                    newFile.DemandSetManager.SelectDemandSet(currentDemandSet, True, False)
                    UpdateDocumentFromDictionary(newFile, updateList, True, True)
                Next

                ' For each analysis set, the adapter's SaveFile is called before that set's own
                ' data is applied and LoadFile after it.
                For Each currentAnalysisSet As IFrameworkAnalysisSet In newFile.AnalysisSetManager.GetDataSets()
                    AppState.StatusManager.ShowStatus(String.Format(Translator.Translate("Importing Analysis Set '{0}' Data"), PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(newFile, currentAnalysisSet).Heading), True)
                    newFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = numberOfTimeSegments
                    newFile.AnalysisSetManager.SelectAnalysisSet(currentAnalysisSet, False, False)
                    tableLoader.SaveFile(newFile)

                    'create the import spread for the analysis set
                    Dim scenarioUpdateList As New Dictionary(Of String, String)
                    ' Only the AnalysisSetData element whose Index attribute equals this set's
                    ' Index is flattened; for example, Index 2 matches
                    ' AnalysisSetData[@Index='2'].
                    SpreadAnalysisSetDataIntoUpdateDictionary(oldFileVersionNode, "*", currentAnalysisSet.Index.Value, tableLoader, scenarioUpdateList)

                    scenarioUpdateList = TableEdit(scenarioUpdateList, tableLoader)
                    UpdateDocumentFromDictionary(newFile, scenarioUpdateList, True, True)

                    tableLoader.LoadFile(newFile)
                Next

                For Each currentDemandSet As IFrameworkDemandSet In newFile.DemandSetManager.GetDataSets()
                    AppState.StatusManager.ShowStatus(String.Format(Translator.Translate("Importing Demand Set '{0}' Data"), PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(newFile, currentDemandSet).Heading), True)
                    newFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = numberOfTimeSegments
                    newFile.DemandSetManager.SelectDemandSet(currentDemandSet, True, False)
                    ' For each demand set, ValidateFile is called before its data is applied and
                    ' ReloadFile after it.
                    tableLoader.ValidateFile(newFile)

                    'create the import spread for the demand set
                    Dim scenarioUpdateList As New Dictionary(Of String, String)
                    SpreadDemandSetDataIntoUpdateDictionary(oldFileVersionNode, "*", currentDemandSet.Index.Value, tableLoader, scenarioUpdateList)

                    scenarioUpdateList = TableEdit(scenarioUpdateList, tableLoader)
                    UpdateDocumentFromDictionary(newFile, scenarioUpdateList, True, True)

                    ' The Version constructor throws if the saved-from string isn't a valid
                    ' version, which aborts the import.
                    Dim oldImportVersion As New Version(newFile.Data.AttVersionLastSavedFrom.Value)
                    If oldImportVersion.Major = 15 AndAlso oldImportVersion.Minor = 5 AndAlso oldImportVersion.Build < 2 Then
                        newFile.DemandSetManager.CurrentDataSet.Description.Value = newFile.DemandSetManager.CurrentDataSet.Name.Value
                    End If

                    tableLoader.ReloadFile(newFile)
                Next
                ' set up results import
                AppState.StatusManager.ShowStatus(String.Format(Translator.Translate("Importing Result Sets Data"), New Object(-1) {}), True)
                ' Every demand/analysis pair is checked for a result set that has both indexes;
                ' pairs without one are skipped, so only existing result sets receive data.
                For Each currentDemandSet As IFrameworkDemandSet In newFile.DemandSetManager.GetDataSets()
                    For Each currentAnalysisSet As IFrameworkAnalysisSet In newFile.AnalysisSetManager.GetDataSets()
                        Dim resultSet As IFrameworkResultSet = (From rs In newFile.Data.ResultSets.ResultSet Where rs.AnalysisSetIndex.Value = currentAnalysisSet.Index.Value And rs.DemandSetIndex.Value = currentDemandSet.Index.Value Select rs).FirstOrDefault()
                        If resultSet Is Nothing Then
                            Continue For
                        End If
                        Dim scenarioUpdateList As New Dictionary(Of String, String)
                        ' Result data is matched by the result set's own Index, not by the pair's
                        ' indexes.
                        SpreadResultsSetDataIntoUpdateDictionary(oldFileVersionNode, "*", resultSet.Index.Value, tableLoader, scenarioUpdateList)

                        scenarioUpdateList = TableEdit(scenarioUpdateList, tableLoader)
                        UpdateDocumentFromDictionary(newFile, scenarioUpdateList, True, True)

                    Next
                Next

                ' restore the number of time segments
                newFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = originalNumberOfTimeSegments

                ' ExportFile runs after the original segment count is restored, and CloseFile
                ' after the next refresh.
                tableLoader.ExportFile(newFile)
                newFile.RefreshSystem(True, Nothing, False)

                tableLoader.CloseFile(newFile)

                ' The final selection takes the first sets in collection order, not by Index as
                ' the earlier selection did.
                newFile.AnalysisSetManager.SelectAnalysisSet(newFile.Data.AnalysisSets.AnalysisSet.FirstOrDefault(), False, False)
                newFile.DemandSetManager.SelectDemandSet(newFile.Data.DemandSets.DemandSet.FirstOrDefault(), False, False)

                newFile.RefreshSystem(True, Nothing, False)

                ' The saved enable/disable flags are restored only after all per-set imports are
                ' finished.
                newFile.DemandSetManager.EnableEnablingAndDisabling = currentSave
                newFile.AnalysisSetManager.EnableEnablingAndDisabling = currentSave2

                ' Result sets are requested from both managers once the set selections and flags
                ' are final.
                newFile.AnalysisSetManager.TriggerGetFrameworkResultSets()
                newFile.DemandSetManager.TriggerGetFrameworkResultSets()
                newFile.CheckEdition(False)

                ' Range-check errors are shown in a message box and the import still returns the
                ' file; the prompt flag is passed negated.
                Try
                    DataModelUtilities.UtilDataModelValidation.CheckMinMax(newFile, Not prompt)
                Catch ex As Exception
                    MsgBox(String.Format(Translator.Translate("Error while range checking data: {0}"), ex.Message), MsgBoxStyle.Exclamation, Nothing)
                End Try

                ' A full refresh is raised so views show the imported data before the file is
                ' handed back.
                newFile.RaiseRefresh(True, Nothing)
                Return newFile
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Builds a new dictionary with the same values under rewritten keys, then lets the
        ''' adapter's GetProperties return the final dictionary.
        ''' </summary>
        Private Shared Function TableEdit(originalList As Dictionary(Of String, String), tableLoader As IDataFileStore) As Dictionary(Of String, String)
            Dim customTranslations As List(Of XpathChange) = tableLoader.GetItems()
            Dim updateList As New Dictionary(Of String, String)

            For Each originalVariableandValue As KeyValuePair(Of String, String) In originalList
                Dim key As String = originalVariableandValue.Key
                Dim value As String = originalVariableandValue.Value

                For Each translation As XpathChange In customTranslations
                    If translation.NewMustInclude = "" OrElse key.Contains(translation.NewMustInclude) Then
                        key = key.Replace(translation.OldXpath, translation.NewXpath)
                    End If
                Next
                ' Dictionary.Add throws if two original keys are rewritten into the same key.
                updateList.Add(key, value)
            Next

            Return tableLoader.GetProperties(updateList)
        End Function


        ''' <summary>
        ''' Works in two passes over one dictionary: keys ending in "]" name keyed collection items,
        ''' which are created if missing, and all other keys have their value written into an
        ''' existing model item.
        ''' </summary>
        Private Shared Sub UpdateDocumentFromDictionary(targetFile As DataFile, updateList As Dictionary(Of String, String), addStaticItems As Boolean, setValues As Boolean)
            ' One locator serves both passes, so model nodes reached while creating items are
            ' reused from its cache when values are set.
            Dim addNetworkItemsProvider As New ItemLocator()

            ' add in any static network items if required
            If addStaticItems Then
                For Each fullPath As KeyValuePair(Of String, String) In updateList
                    ' The spread methods add a parent path before the paths under it, and
                    ' SetFileValue needs the parent to exist already, throwing otherwise.
                    If fullPath.Key.EndsWith("]") Then
                        SetFileValue(targetFile, fullPath.Key, addNetworkItemsProvider)
                    End If
                Next
            End If

            ' add in the rest of the values, this should be (nearly) all based on variables which already exist in the network
            If setValues Then
                For Each fullPath As KeyValuePair(Of String, String) In updateList

                    ' Item keys carry no value to set; their data arrives through the keys of
                    ' their child items.
                    If fullPath.Key.EndsWith("]") Then
                        Continue For
                    End If

                    ' Any value path that can't be resolved fails the whole import.
                    Dim item As IHierarchyNode = addNetworkItemsProvider.GetItem(targetFile.Data, fullPath.Key)
                    If item Is Nothing Then
                        Throw New Exception(String.Format("Unable to find item {0}", fullPath.Key))
                    End If

                    ' Items that can't read XML text, such as container nodes stored with their
                    ' whole inner XML, are skipped without error.
                    If TypeOf item Is IXmlTextSerializable Then
                        Dim xmlDoc As New XmlDocument()
                        ' The stored value is inner XML, so it is wrapped in a dummy element to
                        ' parse entities and markup; for example, "12" becomes "<A>12</A>" and the
                        ' item reads from that node.
                        xmlDoc.LoadXml(String.Format("<A>{0}</A>", fullPath.Value))

                        Dim sourceNode As XmlNode = xmlDoc.SelectSingleNode("//A")

                        DirectCast(item, IXmlTextSerializable).ReadXml(sourceNode)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Creates the collection item named by a path that ends in a predicate, but only when it
        ''' isn't found already; existing items are left unchanged.
        ''' </summary>
        Private Shared Sub SetFileValue(targetFile As DataFile, fullPath As String, locator As ItemLocator)
            Dim item As IHierarchyNode = locator.GetItem(targetFile.Data, fullPath)
            If item Is Nothing Then
                ' The loop scans back from the last "]" to its opening "[", toggling on single
                ' quotes so brackets inside quoted key values are ignored; in "Link[@ID='a[1]']"
                ' the inner "[" is skipped.
                Dim rightSquareBracketLocn As Integer = fullPath.LastIndexOf("]")
                Dim quote As Boolean = False
                Do
                    rightSquareBracketLocn -= 1
                    If fullPath.Substring(rightSquareBracketLocn, 1) = "'" Then
                        quote = Not quote
                    End If
                    If Not quote And fullPath.Substring(rightSquareBracketLocn, 1) = "[" Then
                        Exit Do
                    End If
                Loop

                ' next get the item name
                Dim itemName As String = fullPath.Substring(0, rightSquareBracketLocn)
                ' get the array reference
                Dim arrayReferences As String = fullPath.Substring(itemName.Length, fullPath.Length - itemName.Length)

                ' get the parent name

                Dim parentName As String = itemName.Substring(0, itemName.LastIndexOf("/"))
                Dim childName As String = itemName.Substring(parentName.Length + 1, itemName.Length - parentName.Length - 1)

                Dim parentItem As IModelObject = DirectCast(locator.GetItem(targetFile.Data, parentName), IModelObject)

                If parentItem Is Nothing Then
                    Throw New Exception(String.Format("Unable to find parent item {0} on {1}", parentName, fullPath))
                End If

                ' The new item's type comes from the parent's schema, so a child name the schema
                ' doesn't know stops the import.
                Dim schemaItem As SchemaElement = parentItem.Schema.Children(childName)
                If schemaItem Is Nothing Then
                    Throw New Exception(String.Format("Unable to find Schema item {0} on {1}", childName, fullPath))
                End If

                ' The node is created from the schema and its keys are set before it joins the
                ' parent's collection.
                Dim newItem As IModelObject = DataModelUtilities.UtilDataModelGenericModification.CreateNode(parentItem, schemaItem)
                For Each key As Tuple(Of String, String) In App.FileLoading.PathParser.ParsePredicates(arrayReferences)

                    ' now find the key
                    Dim keyName As String = key.Item1.Trim()
                    ' A predicate pair such as "@ID" and "'1'" gives key name "@ID" and value "1":
                    ' quotes are trimmed and then spaces.
                    Dim keyValue As String = key.Item2.Trim("'"c).Trim()

                    ' Each key name must select a value on the new item, or the import fails.
                    Dim keyItem As IXmlTextSerializable = DataModelUtilities.UtilDataModelXPathHelper.SelectValue(newItem, keyName)
                    If keyItem Is Nothing Then
                        Throw New Exception(String.Format("Unable to find key item {0} on {1}", keyName, fullPath))
                    End If

                    Dim xmlDoc As New XmlDocument()
                    ' Key values are parsed with the same dummy-element wrapping used for ordinary
                    ' values.
                    xmlDoc.LoadXml(String.Format("<A>{0}</A>", keyValue))

                    Dim sourceNode As XmlNode = xmlDoc.SelectSingleNode("//A")

                    keyItem.ReadXml(sourceNode)
                Next

                ' The target collection is found on the parent by the new item's schema name.
                DataModelUtilities.UtilDataModelExploring.GetCollectionByName(parentItem, newItem.Schema.Name).Add(newItem)

                ' Clearing the new item's default children keeps the imported child items from
                ' being mixed with defaults.
                PopulateDataStructure(newItem)
            End If
        End Sub


        ''' <summary>
        ''' Recursively records every element outside the per-set data groups, keyed by its path
        ''' from the start prefix; text nodes and the three set groups are skipped and handled
        ''' elsewhere.
        ''' </summary>
        Private Shared Sub SpreadTableDataIntoUpdateDictionary(node As XmlNode, path As String, tableLoader As IDataFileStore, updateList As Dictionary(Of String, String))
            If node.Name = "#text" OrElse node.Name = "AnalysisSetDataGroup" OrElse node.Name = "DemandSetDataGroup" OrElse node.Name = "ResultSetDataGroup" Then
                Return
            End If

            ' Each level appends "/", the element's local name and whatever suffix the adapter's
            ' ReadNode returns for that element, so the adapter decides which paths end in a
            ' predicate.
            path = path & "/" & node.LocalName & tableLoader.ReadNode(node)

            ' When two nodes produce the same path, the first one's inner XML is kept and later
            ' ones are dropped.
            If Not updateList.ContainsKey(path) Then
                updateList.Add(path, node.InnerXml)
            End If
            For Each childNode As XmlNode In node.ChildNodes
                SpreadTableDataIntoUpdateDictionary(childNode, path, tableLoader, updateList)
            Next
        End Sub


        ''' <summary>
        ''' Finds result set data by the result set's Index.
        ''' </summary>
        Private Shared Sub SpreadResultsSetDataIntoUpdateDictionary(node As XmlNode, path As String, index As Integer, tableLoader As IDataFileStore, updateList As Dictionary(Of String, String))
            SpreadDocumentDataIntoUpdateDictionary(node, path, index, "ResultSetDataGroup", "ResultSetData", tableLoader, updateList)
        End Sub

        ''' <summary>
        ''' Finds analysis set data by the set's Index.
        ''' </summary>
        Private Shared Sub SpreadAnalysisSetDataIntoUpdateDictionary(node As XmlNode, path As String, index As Integer, tableLoader As IDataFileStore, updateList As Dictionary(Of String, String))
            SpreadDocumentDataIntoUpdateDictionary(node, path, index, "AnalysisSetDataGroup", "AnalysisSetData", tableLoader, updateList)
        End Sub


        ''' <summary>
        ''' Finds demand set data by the set's Index.
        ''' </summary>
        Private Shared Sub SpreadDemandSetDataIntoUpdateDictionary(node As XmlNode, path As String, index As Integer, tableLoader As IDataFileStore, updateList As Dictionary(Of String, String))
            SpreadDocumentDataIntoUpdateDictionary(node, path, index, "DemandSetDataGroup", "DemandSetData", tableLoader, updateList)
        End Sub

        ''' <summary>
        ''' Walks the document building the same paths as the table spread but records nothing until
        ''' it reaches the named group; there it takes the data element with the wanted Index,
        ''' parses its text as an embedded XML document and spreads that content under the path
        ''' built so far.
        ''' </summary>
        Private Shared Sub SpreadDocumentDataIntoUpdateDictionary(node As XmlNode, path As String, index As Integer, dataGroupName As String, dataName As String, tableLoader As IDataFileStore, updateList As Dictionary(Of String, String))
            If node.Name = "#text" Then
                Return
            End If
            If node.Name = dataGroupName Then
                Dim dataNode As XmlNode = node.SelectSingleNode(String.Format("{0}[@Index='{1}']", dataName, index))
                If dataNode IsNot Nothing Then
                    Dim xmlDoc As New XmlDocument()
                    ' The data element's text is itself an XML document; LoadXml throws if it
                    ' isn't well-formed.
                    xmlDoc.LoadXml(dataNode.InnerText)

                    ' The embedded root is found by the group's parent element name, and the
                    ' group's own name is never appended, so the embedded children get the same
                    ' paths as the matching elements elsewhere.
                    Dim rootNode As XmlNode = xmlDoc.SelectSingleNode("//" & node.ParentNode.LocalName)

                    For Each childNode As XmlNode In rootNode.ChildNodes

                        SpreadTableDataIntoUpdateDictionary(childNode, path, tableLoader, updateList)
                    Next
                End If
                ' Once a group has been handled nothing else inside it is walked, and a group
                ' without a matching Index adds no entries.
                Return
            End If
            ' Elements above the group only extend the path; they are not added to the dictionary
            ' here.
            path = path & "/" & node.LocalName & tableLoader.ReadNode(node)
            For Each childNode As XmlNode In node.ChildNodes
                SpreadDocumentDataIntoUpdateDictionary(childNode, path, index, dataGroupName, dataName, tableLoader, updateList)
            Next
        End Sub

        ''' <summary>
        ''' Renumbers Bend Index attributes from 1 within each Bends element in document order; for
        ''' example, indexes 5, 7, 9 become 1, 2, 3.
        ''' </summary>
        Private Shared Sub CorrectTransytBendIndex(document As XmlDocument)
            For Each node As XmlNode In document.SelectNodes("//Bends")
                Dim bendIndex As Integer = 1
                For Each bend As XmlNode In node.SelectNodes("Bend")
                    bend.Attributes("Index").InnerText = CStr(bendIndex)
                    bendIndex += 1
                Next
            Next
        End Sub

        ''' <summary>
        ''' Renumbers Movement indexes from 1 in each GiveWayData element, then bends, and then
        ''' keeps only the FuelParameters entry whose ID matches the chosen UseFuelParameters value.
        ''' </summary>
        Private Shared Sub CorrectTRANS15_16ImportFiles(document As XmlDocument)
            For Each giveWayData As XmlNode In document.SelectNodes("//GiveWayData")
                Dim index As Integer = 1
                For Each movementNode As XmlNode In giveWayData.SelectNodes("Movement")
                    movementNode.Attributes("Index").InnerText = CStr(index)
                    index += 1
                Next
            Next
            CorrectTransytBendIndex(document)

            Dim fuelParametersUsedNode As XmlNode = document.SelectSingleNode("//FuelConsumption/UseFuelParameters")

            ' Without a UseFuelParameters node every FuelParameters entry is kept.
            If fuelParametersUsedNode IsNot Nothing Then
                Dim nodesToBeRemoved As New List(Of XmlNode)
                For Each fuelParametersNode As XmlNode In document.SelectNodes("//FuelParameters")
                    ' Each FuelParameters entry is expected to have an ID child, whose text is
                    ' compared with the chosen value.
                    If fuelParametersNode.SelectSingleNode("ID").InnerText <> fuelParametersUsedNode.InnerText Then
                        ' remove this node
                        nodesToBeRemoved.Add(fuelParametersNode)
                    End If
                Next

                ' removed nodes 
                For Each fuelParameter As XmlNode In nodesToBeRemoved
                    ' Removal runs in a separate loop so the node list being enumerated isn't
                    ' changed while it is read.
                    fuelParameter.ParentNode.RemoveChild(fuelParameter)

                Next
            End If
        End Sub

        ''' <summary>
        ''' Empties the default child collections of the given object, by its runtime type, so that
        ''' only imported items fill them; it is called for the root once and for each item
        ''' SetFileValue creates.
        ''' </summary>
        Private Shared Sub PopulateDataStructure(modelObject As IModelObject)
            If TypeOf modelObject Is TRANSYTDATA Then
                Dim transytRoot As TRANSYTDATA = DirectCast(modelObject, TRANSYTDATA)
                transytRoot.Network.Arms.Arms.Clear()
                transytRoot.Network.Links.Links.Clear()
                transytRoot.Network.ODMatrices.ODMatrixs.Clear()
                transytRoot.Network.AssignmentMatrices.AssignmentMatrixs.Clear()
                transytRoot.Network.ControllerStreams.ControllerStreams.Clear()
            End If


            ' The checks are separate Ifs, not ElseIf, so an object matching several types is
            ' cleared for each of them.
            If TypeOf modelObject Is Approach Then
                Dim approachItem As Approach = DirectCast(modelObject, Approach)

                ' For an approach the arms stay, but the traffic streams under each arm are
                ' emptied.
                For Each armItem As Arm In approachItem.Arms
                    armItem.TrafficStreams.TrafficStreams.Clear()
                Next
            End If

            If TypeOf modelObject Is Arm Then
                TryCast(modelObject, Arm).TrafficStreams.TrafficStreams.Clear()
            End If

            If TypeOf modelObject Is TrafficStream Then
                Dim stream As TrafficStream = TryCast(modelObject, TrafficStream)

                ' A traffic stream loses its lanes, give-way movements and the conflicts of its
                ' all-movements entry.
                stream.Lanes.Lanes.Clear()
                stream.GiveWayData.Movements.Clear()
                stream.GiveWayData.AllMovements.Conflicts.Clear()
            End If

            If TypeOf modelObject Is Movement Then
                TryCast(modelObject, Movement).Conflicts.Clear()
            End If

            If TypeOf modelObject Is AllMovements Then
                TryCast(modelObject, AllMovements).Conflicts.Clear()
            End If

            If TypeOf modelObject Is Roundabout Then
                TryCast(modelObject, Roundabout).Entries.Entrys.Clear()
            End If

            If TypeOf modelObject Is ODMatrix Then
                DirectCast(modelObject, ODMatrix).Locations.Locations.Clear()
            End If

            If TypeOf modelObject Is OdMatrixLocationSet Then
                DirectCast(modelObject, OdMatrixLocationSet).Locations.Clear()
            End If

            If TypeOf modelObject Is Link Then
                TryCast(modelObject, Link).GiveWayData.Conflicts.Clear()
            End If

            If TypeOf modelObject Is AssignmentMatrix Then
                DirectCast(modelObject, AssignmentMatrix).Locations.Locations.Clear()
            End If

            If TypeOf modelObject Is LocationListHolder Then
                DirectCast(modelObject, LocationListHolder).Locations.Clear()
            End If

            If TypeOf modelObject Is ControllerStream Then
                DirectCast(modelObject, ControllerStream).Phases.Phases.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Resolves slash-separated model paths against a root object, caching each intermediate
        ''' node under its path prefix so that sibling paths don't walk the model again.
        ''' </summary>
        Private Class ItemLocator
            Private itemCache As New Dictionary(Of String, IHierarchyNode)()

            ''' <summary>
            ''' Public entry point; starts with nothing left to resolve beyond the given path.
            ''' </summary>
            Public Function GetItem(root As IModelObject, path As String) As IHierarchyNode
                Return GetOrCreateItem(root, path, "")
            End Function

            Public Function GetOrCreateItem(root As IModelObject, path As String, remainingPath As String) As IHierarchyNode
                If Not path.Contains("/") Then
                    ' Without any slash, the walk restarts from the root with the path and the
                    ' remaining segments joined again.
                    Return GetItem("", root, path & "/" & remainingPath)
                End If
                Dim cachedItem As IHierarchyNode = Nothing
                itemCache.TryGetValue(path, cachedItem)
                If cachedItem IsNot Nothing Then
                    Return GetItem(path, cachedItem, remainingPath)
                End If
                Dim lastSlash As Integer = path.LastIndexOf("/")
                Dim lastPart As String = path.Substring(lastSlash + 1)
                Dim parentPath As String = path.Substring(0, lastSlash)
                Dim newRemainingPath As String = lastPart
                If remainingPath <> "" Then
                    newRemainingPath = newRemainingPath & "/" & remainingPath
                End If
                Return GetOrCreateItem(root, parentPath, newRemainingPath)
            End Function

            ''' <summary>
            ''' Walks down one segment at a time from node, caching each intermediate node; the last
            ''' segment is resolved directly and never cached, so items created later are still
            ''' found.
            ''' </summary>
            Private Function GetItem(currentPath As String, node As IHierarchyNode, remainingPath As String) As IHierarchyNode
                If remainingPath.Length = 0 Then
                    Return node
                End If
                If Not remainingPath.Contains("/") Then
                    Return DataModelUtilities.UtilDataModelXPathHelper.SelectFirstItem(DirectCast(node, IModelObject), remainingPath)
                End If
                Dim slash As Integer = remainingPath.IndexOf("/")
                Dim firstPart As String = remainingPath.Substring(0, slash)
                Dim restOfPath As String = remainingPath.Substring(slash + 1)
                Dim cacheKey As String = currentPath & "/" & firstPart
                If firstPart = "*" Then
                    slash = restOfPath.IndexOf("/")
                    firstPart = firstPart & "/" & restOfPath.Substring(0, slash)
                    restOfPath = restOfPath.Substring(slash + 1)
                    cacheKey = firstPart
                End If
                ' Intermediate steps are selected with a trailing "/", and the first match is
                ' taken.
                Dim item As IHierarchyNode = DataModelUtilities.UtilDataModelXPathHelper.SelectFirstItem(DirectCast(node, IModelObject), firstPart & "/")
                ' Dictionary.Add throws on a key already present; a step that resolves to Nothing
                ' is cached as Nothing and then looked up as a miss.
                itemCache.Add(cacheKey, item)
                Return GetItem(cacheKey, item, restOfPath)
            End Function
        End Class
    End Class

End Namespace
