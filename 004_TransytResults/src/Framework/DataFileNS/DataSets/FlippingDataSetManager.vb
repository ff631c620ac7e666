Imports System.Xml
Imports Core
Imports DataTypes
Imports Framework.DataFileNS.EventLogging
Imports SchemaModel

Namespace Framework.DataFileNS.DataSets
    ''' <summary>
    ''' Switches a data file between its analysis sets or its demand sets. The items marked for the
    ''' sets keep one global value, used by every set, unless they are made independent in a set.
    ''' The values not in use live in the data group (an ISimpleDataSource) beside the item, keyed
    ''' by set index, with the global values under index 0. The value in the item itself is the one
    ''' of the current set. Switching sets stores the items' values and loads those of the new set.
    ''' </summary>
    Public MustInherit Class FlippingDataSetManager(Of T As {Class, Framework.DataModel.IHasIndex})

        ''' <summary>The data group key of the values shared by all sets.</summary>
        Private Const GlobalIndex As Integer = 0

        Private ReadOnly _dataFile As DataFile
        Private _suspended As Boolean = False

        Protected Sub New(ByVal dataFileIn As DataFile)
            _dataFile = dataFileIn
        End Sub

        Public ReadOnly Property DataFile As DataFile
            Get
                Return _dataFile
            End Get
        End Property

        ''' <summary>
        ''' When False, switching sets only changes the current set; no values are stored or
        ''' loaded.
        ''' </summary>
        Public Property EnableEnablingAndDisabling As Boolean = True

#Region "Members supplied by the subclasses"

        Protected MustOverride Sub ShowActiveSetDeletedMessage()

        ''' <summary>Every data group of this kind of set in the file.</summary>
        Protected MustOverride Function GetDataItems() As IEnumerable(Of ISimpleDataSource)

        ''' <summary>Whether the schema item is marked for this kind of set.</summary>
        Default Protected MustOverride ReadOnly Property HasSpecialAttribute(ByVal element As SchemaElement) As Boolean

        ''' <summary>Whether the schema item is always independent in each set.</summary>
        Protected MustOverride ReadOnly Property HasSpecialLockedOnAttribute(ByVal element As SchemaElement) As Boolean

        ''' <summary>Items under one parent with the same group name are made independent together.</summary>
        Protected MustOverride ReadOnly Property GetSpecialGroupAttribute(ByVal element As SchemaElement) As String

        ''' <summary>The node of the root that holds the index of the current set.</summary>
        Protected MustOverride Function GetCurrentDataSetNode() As IntNode

        Public MustOverride Function GetDataSets() As IEnumerable(Of T)

        ''' <summary>
        ''' The data group holding the set values of item, a top item in a set; Nothing when it has
        ''' none. By default, the group of this kind beside it.
        ''' </summary>
        Protected Overridable Function CreateDataItem(ByVal item As IHierarchyNode) As ISimpleDataSource
            Return GetDataItems().FirstOrDefault(Function(group) group.Parent Is item.Parent)
        End Function

        ''' <summary>
        ''' Called after item was made independent in the current set (toEntry) or given back the
        ''' global value, so a subclass can do the same to the items that depend on it.
        ''' </summary>
        Protected Overridable Sub OnItemChanged(ByVal item As IHierarchyNode, ByVal toEntry As Boolean)
        End Sub

        ''' <summary>
        ''' Loads the values of dataSet, which has just become current, into the items.
        ''' </summary>
        Protected Overridable Sub ApplyDemandSetChange(ByVal dataSet As T)
            For Each group As ISimpleDataSource In GetDataItems()
                For Each item As IHierarchyNode In GetSetItems(group)
                    Dim index As Integer = If(IsIndependent(group, item, dataSet.Index.Value), dataSet.Index.Value, GlobalIndex)
                    ' An item already holding the value is left as it is: a node of the set (a matrix's
                    ' FlowMatrix) loaded again is rebuilt, its elements replaced under the screens showing them.
                    If HasValue(group, index, item) AndAlso group.dataSimple(index)(item.Schema.Name) <> ResultDataSetManager.GetItemXml(item) Then LoadIntoItem(item, ParseXmlFragment(group.dataSimple(index)(item.Schema.Name)))
                Next
            Next
        End Sub

#End Region

#Region "Current set"

        ''' <summary>The set whose index the root holds; Nothing when there is none.</summary>
        Public ReadOnly Property CurrentDataSet As T
            Get
                Dim currentIndex As Integer = GetCurrentDataSetNode().Value
                Return GetDataSets().FirstOrDefault(Function(dataSet) dataSet.Index.Value = currentIndex)
            End Get
        End Property

        ''' <summary>Shown after the name of the current set.</summary>
        Public ReadOnly Property CurrentSetMarker As String
            Get
                Return Localisation.Translator.Translate("(Current)")
            End Get
        End Property

        ''' <summary>The set with this index; Nothing when there is none.</summary>
        Public Function GetDataSetByIndex(ByVal index As Integer) As T
            Return GetDataSets().FirstOrDefault(Function(dataSet) dataSet.Index.Value = index)
        End Function

        ''' <summary>Whether the file has more than one set of this kind.</summary>
        Public Function HelperTr2AnalysisSets() As Boolean
            Return GetDataSets().Count() > 1
        End Function

        ''' <summary>
        ''' Makes dataSet current: the values of the set current until now are stored and those of
        ''' dataSet loaded. With activateIn the file is refreshed afterwards. The results of the old
        ''' pair of sets are stored and those of the new pair loaded as well.
        ''' </summary>
        Protected Sub ActivateDeactivate(ByVal dataSet As T, ByVal activateIn As Boolean, ByVal omitEventLogging As Boolean)
            If dataSet Is Nothing Then Exit Sub
            ' A switch on a worker (Run all Data Sets switches on its progress window's) is made on the
            ' main window's thread, as a pick in its set box makes it and as the file's update refreshes
            ' the diagram (TransytFlowRecalculator): it replaces items the open screens show, and they
            ' refresh at once, on their own thread.
            Dim mainForm As Windows.Forms.Form = App.Managers.AppManagers.MainForm
            If mainForm IsNot Nothing AndAlso mainForm.IsHandleCreated AndAlso mainForm.InvokeRequired Then
                mainForm.Invoke(New Action(Sub() ActivateDeactivate(dataSet, activateIn, omitEventLogging)))
                Exit Sub
            End If
            Dim updatesWereEnabled As Boolean = DataFile.UpdatesEnabled
            ' Switching is not an edit of the data, so the changes it makes are not passed on.
            DataFile.UpdatesEnabled = False
            Try
                If DataFile.ResultsSetManager IsNot Nothing Then DataFile.ResultsSetManager.StoreCurrentResults()
                If EnableEnablingAndDisabling Then StoreCurrentValues()
                GetCurrentDataSetNode().Value = dataSet.Index.Value
                If EnableEnablingAndDisabling Then ApplyDemandSetChange(dataSet)
                If DataFile.ResultsSetManager IsNot Nothing Then DataFile.ResultsSetManager.RestoreCurrentResults()
            Finally
                DataFile.UpdatesEnabled = updatesWereEnabled
            End Try
            If Not omitEventLogging Then
                AuditTrail.EventLogHelper.LogEventOnly(DataFile, String.Format(Localisation.Translator.Translate("{0} {1} made current"), dataSet.Schema.DisplayName, dataSet.Index.Value), "", EnumEventType.None)
            End If
            If activateIn Then DataFile.RaiseRefresh(True, Me)
        End Sub

        ''' <summary>
        ''' Stores the values of the items as those of the current set, or as the global values
        ''' where the current set uses those.
        ''' </summary>
        Public Sub StoreCurrentValues()
            Dim current As T = CurrentDataSet
            If current Is Nothing Then Exit Sub
            For Each group As ISimpleDataSource In GetDataItems()
                For Each item As IHierarchyNode In GetSetItems(group)
                    Dim index As Integer = If(IsIndependent(group, item, current.Index.Value), current.Index.Value, GlobalIndex)
                    SetValue(group, index, item)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Copies the independent values of sourceSet to targetSet, as when a set is copied.
        ''' </summary>
        Public Sub CopySetData(ByVal sourceSet As T, ByVal targetSet As T)
            If sourceSet Is Nothing OrElse targetSet Is Nothing OrElse sourceSet Is targetSet Then Exit Sub
            If sourceSet Is CurrentDataSet Then StoreCurrentValues()
            For Each group As ISimpleDataSource In GetDataItems()
                If group.dataSimple.ContainsKey(sourceSet.Index.Value) Then
                    group.dataSimple(targetSet.Index.Value) = New Dictionary(Of String, String)(group.dataSimple(sourceSet.Index.Value))
                End If
            Next
        End Sub

#End Region

#Region "Loading and keeping the sets"

        ''' <summary>
        ''' Makes sure a set is current. When the current set has gone, the first set becomes
        ''' current, and the user is told if it had been deleted.
        ''' </summary>
        Public Sub InitialiseSets(ByVal hard As Boolean)
            If _suspended OrElse CurrentDataSet IsNot Nothing Then Exit Sub
            Dim firstSet As T = GetDataSets().OrderBy(Function(dataSet) dataSet.Index.Value).FirstOrDefault()
            If firstSet Is Nothing Then Exit Sub
            Dim hadCurrent As Boolean = GetCurrentDataSetNode().Value <> 0
            Dim updatesWereEnabled As Boolean = DataFile.UpdatesEnabled
            DataFile.UpdatesEnabled = False
            Try
                GetCurrentDataSetNode().Value = firstSet.Index.Value
                If EnableEnablingAndDisabling Then ApplyDemandSetChange(firstSet)
            Finally
                DataFile.UpdatesEnabled = updatesWereEnabled
            End Try
            If hadCurrent Then ShowActiveSetDeletedMessage()
        End Sub

        Public Sub OnDataLoaded()
            If CurrentDataSet Is Nothing AndAlso GetCurrentDataSetNode().Value <> 0 Then
                ' A file naming a set it does not hold starts on its first set, without a message.
                GetCurrentDataSetNode().Value = 0
            End If
            InitialiseSets(True)
        End Sub

        ''' <summary>Drops the values kept for sets that no longer exist.</summary>
        Public Sub DeleteRedundantSets()
            Dim indices As New HashSet(Of Integer)(GetDataSets().Select(Function(dataSet) dataSet.Index.Value))
            indices.Add(GlobalIndex)
            For Each group As ISimpleDataSource In GetDataItems()
                For Each index As Integer In group.dataSimple.Keys.ToList()
                    If Not indices.Contains(index) Then group.dataSimple.Remove(index)
                Next
            Next
        End Sub

        ''' <summary>While suspended, InitialiseSets changes nothing.</summary>
        Public Sub SuspendCalculation(ByVal suspend As Boolean)
            _suspended = suspend
        End Sub

        ''' <summary>
        ''' Ends a suspension, of this manager and of the result sets, and brings the result sets
        ''' in line with the analysis and demand sets.
        ''' </summary>
        Public Sub TriggerGetFrameworkResultSets()
            SuspendCalculation(False)
            InitialiseSets(True)
            If DataFile.ResultsSetManager IsNot Nothing Then
                DataFile.ResultsSetManager.SuspendCalculation(False)
                DataFile.ResultsSetManager.InitialiseSets(True)
            End If
        End Sub

#End Region

#Region "Independent items"

        ''' <summary>Whether node has a value of its own in dataSet.</summary>
        Public Function IsActive(ByVal node As IHierarchyNode, ByVal dataSet As T) As Boolean
            If dataSet Is Nothing Then Return False
            Dim item As IHierarchyNode = GetSetRoot(node)
            If item Is Nothing Then Return False
            Return IsIndependent(CreateDataItem(item), item, dataSet.Index.Value)
        End Function

        ''' <summary>Whether node has a value of its own in a set other than the current one.</summary>
        Public Function IsItemInAnySet(ByVal node As IHierarchyNode) As Boolean
            Dim current As T = CurrentDataSet
            Return GetDataSets().Any(Function(dataSet) dataSet IsNot current AndAlso IsActive(node, dataSet))
        End Function

        ''' <summary>
        ''' Gives node, and the items grouped with it, a value of their own in the current set,
        ''' starting from the value they have now.
        ''' </summary>
        Public Sub ActivateIndependence(ByVal node As IHierarchyNode)
            Dim current As T = CurrentDataSet
            Dim item As IHierarchyNode = GetSetRoot(node)
            If current Is Nothing OrElse item Is Nothing Then Exit Sub
            Dim group As ISimpleDataSource = CreateDataItem(item)
            If group Is Nothing Then Exit Sub
            For Each member As IHierarchyNode In GetGroupMembers(group, item)
                If Not HasValue(group, current.Index.Value, member) Then
                    SetValue(group, GlobalIndex, member)
                    SetValue(group, current.Index.Value, member)
                End If
            Next
            OnItemChanged(node, True)
        End Sub

        ''' <summary>
        ''' Makes node, and the items grouped with it, use the global value again in the current
        ''' set.
        ''' </summary>
        Public Sub SetDefault(ByVal node As IHierarchyNode)
            Dim current As T = CurrentDataSet
            Dim item As IHierarchyNode = GetSetRoot(node)
            If current Is Nothing OrElse item Is Nothing Then Exit Sub
            Dim group As ISimpleDataSource = CreateDataItem(item)
            If group Is Nothing Then Exit Sub
            For Each member As IHierarchyNode In GetGroupMembers(group, item)
                If group.dataSimple.ContainsKey(current.Index.Value) Then group.dataSimple(current.Index.Value).Remove(member.Schema.Name)
                If HasValue(group, GlobalIndex, member) Then LoadIntoItem(member, ParseXmlFragment(group.dataSimple(GlobalIndex)(member.Schema.Name)))
            Next
            OnItemChanged(node, False)
        End Sub

#End Region

#Region "Values in the data groups"

        ''' <summary>The element of xmlText, the outer XML of one item.</summary>
        Protected Function ParseXmlFragment(ByVal xmlText As String) As XmlNode
            Dim document As New XmlDocument()
            document.XmlResolver = Nothing
            document.LoadXml("<DataSetValues>" & xmlText & "</DataSetValues>")
            Return document.DocumentElement.FirstChild
        End Function

        ''' <summary>Loads the values of xmlNode into target.</summary>
        Protected Overridable Sub LoadIntoItem(ByVal target As IHierarchyNode, ByVal xmlNode As XmlNode)
            If TypeOf target Is IModelObject Then
                DirectCast(target, IModelObject).WriteXml(xmlNode)
            Else
                DirectCast(target, IXmlTextSerializable).ReadXml(xmlNode)
            End If
        End Sub

        ''' <summary>The items beside group that this kind of set holds values of.</summary>
        Private Function GetSetItems(ByVal group As ISimpleDataSource) As IEnumerable(Of IHierarchyNode)
            Return Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetChildren(group.Parent).Where(Function(child) child IsNot group AndAlso Me(child.Schema) AndAlso child.Schema.MinMaxPresent = False)
        End Function

        ''' <summary>item with the set items beside it that share its non-empty group name.</summary>
        Private Function GetGroupMembers(ByVal group As ISimpleDataSource, ByVal item As IHierarchyNode) As IEnumerable(Of IHierarchyNode)
            Dim groupName As String = GetSpecialGroupAttribute(item.Schema)
            If groupName = "" Then Return New IHierarchyNode() {item}
            Return GetSetItems(group).Where(Function(child) child Is item OrElse GetSpecialGroupAttribute(child.Schema) = groupName)
        End Function

        ''' <summary>The top item in a set above node (or node itself); Nothing when node is in no set.</summary>
        Private Function GetSetRoot(ByVal node As IHierarchyNode) As IHierarchyNode
            If node Is Nothing OrElse Not Me(node.Schema) Then Return Nothing
            Dim item As IHierarchyNode = node
            While item.Parent IsNot Nothing AndAlso Me(item.Parent.Schema)
                item = item.Parent
            End While
            Return item
        End Function

        Private Function IsIndependent(ByVal group As ISimpleDataSource, ByVal item As IHierarchyNode, ByVal index As Integer) As Boolean
            If HasSpecialLockedOnAttribute(item.Schema) Then Return True
            Return group IsNot Nothing AndAlso HasValue(group, index, item)
        End Function

        Private Shared Function HasValue(ByVal group As ISimpleDataSource, ByVal index As Integer, ByVal item As IHierarchyNode) As Boolean
            Return group.dataSimple.ContainsKey(index) AndAlso group.dataSimple(index).ContainsKey(item.Schema.Name)
        End Function

        Private Shared Sub SetValue(ByVal group As ISimpleDataSource, ByVal index As Integer, ByVal item As IHierarchyNode)
            If Not group.dataSimple.ContainsKey(index) Then group.dataSimple.Add(index, New Dictionary(Of String, String))
            group.dataSimple(index)(item.Schema.Name) = ResultDataSetManager.GetItemXml(item)
        End Sub

#End Region

    End Class
End Namespace
