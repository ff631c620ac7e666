' Holds one assignment matrix as fourteen value items and four child sections, all owned by a
' NetworkAssignmentMatrices parent, and moves them between memory, XML and text. Value items
' travel through Leaves() and LeafNames, sections through Nodes() and NodeNames; each pair is a
' set of parallel arrays walked by the same index in hooking, disposal, copying, loading and
' writing, always value items first and sections second. The constructors pass SetDefaults, or the
' item being cloned, down into each section, so a whole subtree is built the same way. Merge makes
' an empty twin under a new parent and fills it through AddChild. A change in any item or section
' is raised again from this object.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One assignment matrix: how paths between its locations are found and allocated, its locations,
''' paths, flow matrix and drawing.
''' </summary>
Public Class AssignmentMatrix
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified, Core.INamedItem

    ''' <summary>
    ''' Raised again for every change in any value item or child section, with that child as sender.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Cleared by Dispose, so Parent reads Nothing once the matrix has been disposed.
    ''' </summary>
    Private _Parent As TransytResults.NetworkAssignmentMatrices
    Public ReadOnly Property Parent As TransytResults.NetworkAssignmentMatrices
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Gives the same parent to the hierarchy interface, typed as IModelObject, while the public
    ''' Parent keeps the concrete type.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AutoCalculate As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AllocationMode As TRANSYTDataModel.TRANSYTData.MetaEnumerationODMatrixallocationmode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AllowPathsPastExitLocations As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AllowLoopedPathsOnArms As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AllowLoopedPathsOnTrafficNodes As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LimitPathsByLength As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PathLengthLimitMultiplier As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LimitPathsByNumber As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PathNumberLimit As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LimitPathsByFlow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LowPathFlowThreshold As DataTypes.IntNode
    ''' <summary>
    ''' Although a node type, this is handled as a value item: it is in Leaves(), not Nodes(), and
    ''' is loaded and written like the other values.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
    ''' <summary>
    ''' Locations, Paths, FlowMatrix and Netcon are child sections that load and write themselves,
    ''' not single values.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Locations As TransytResults.LocationListHolder
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Paths As TransytResults.AssignmentMatrixPaths
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FlowMatrix As TransytResults.AssignmentFlowMatrix
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Netcon As TransytResults.AssignmentMatrixNetcon

    ''' <summary>
    ''' Applies defaults down the whole subtree; callers about to load from XML use the two-argument
    ''' form with False.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetworkAssignmentMatrices)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "AssignmentMatrix" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetworkAssignmentMatrices, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("AssignmentMatrix")
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _AutoCalculate = New DataTypes.BoolDataItem(Me, "AutoCalculate")
        _AllocationMode = New TRANSYTDataModel.TRANSYTData.MetaEnumerationODMatrixallocationmode(Me, "AllocationMode")
        _AllowPathsPastExitLocations = New DataTypes.BoolDataItem(Me, "AllowPathsPastExitLocations")
        _AllowLoopedPathsOnArms = New DataTypes.BoolDataItem(Me, "AllowLoopedPathsOnArms")
        _AllowLoopedPathsOnTrafficNodes = New DataTypes.BoolDataItem(Me, "AllowLoopedPathsOnTrafficNodes")
        _LimitPathsByLength = New DataTypes.BoolDataItem(Me, "LimitPathsByLength")
        _PathLengthLimitMultiplier = New DataTypes.DoubleField(Me, "PathLengthLimitMultiplier")
        _LimitPathsByNumber = New DataTypes.BoolDataItem(Me, "LimitPathsByNumber")
        _PathNumberLimit = New DataTypes.IntNode(Me, "PathNumberLimit")
        _LimitPathsByFlow = New DataTypes.BoolDataItem(Me, "LimitPathsByFlow")
        _LowPathFlowThreshold = New DataTypes.IntNode(Me, "LowPathFlowThreshold")
        ' Each value item gets this matrix as owner plus its element name, which matches its entry
        ' in LeafNames.
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
        ' Each section receives SetDefaults too, so a load that skips defaults here also skips
        ' them in the sections.
        _Locations = New TransytResults.LocationListHolder(Me, SetDefaults)
        _Paths = New TransytResults.AssignmentMatrixPaths(Me, SetDefaults)
        _FlowMatrix = New TransytResults.AssignmentFlowMatrix(Me, SetDefaults)
        _Netcon = New TransytResults.AssignmentMatrixNetcon(Me, SetDefaults)
        ' DemandSetDataGroup has no initialisation call in this block, so it keeps whatever its
        ' own constructor gives it.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniqueID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoCalculate)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllocationMode)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowPathsPastExitLocations)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowLoopedPathsOnArms)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowLoopedPathsOnTrafficNodes)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LimitPathsByLength)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PathLengthLimitMultiplier)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LimitPathsByNumber)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PathNumberLimit)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LimitPathsByFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LowPathFlowThreshold)
        End If
        ' Must come after every item and section exists, or Leaves() and Nodes() would hand
        ' Nothing to AddHandler.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.NetworkAssignmentMatrices, ByVal itemToClone As AssignmentMatrix)
        _Parent = parentIn
        ' parentIn is not read here; the schemas come from itemToClone and its items rather than
        ' from the new parent.
        _Schema = itemToClone.Schema
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._UniqueID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _AutoCalculate = New DataTypes.BoolDataItem(Me, itemToClone._AutoCalculate.Schema)
        _AllocationMode = New TRANSYTDataModel.TRANSYTData.MetaEnumerationODMatrixallocationmode(Me, itemToClone._AllocationMode.Schema)
        _AllowPathsPastExitLocations = New DataTypes.BoolDataItem(Me, itemToClone._AllowPathsPastExitLocations.Schema)
        _AllowLoopedPathsOnArms = New DataTypes.BoolDataItem(Me, itemToClone._AllowLoopedPathsOnArms.Schema)
        _AllowLoopedPathsOnTrafficNodes = New DataTypes.BoolDataItem(Me, itemToClone._AllowLoopedPathsOnTrafficNodes.Schema)
        _LimitPathsByLength = New DataTypes.BoolDataItem(Me, itemToClone._LimitPathsByLength.Schema)
        _PathLengthLimitMultiplier = New DataTypes.DoubleField(Me, itemToClone._PathLengthLimitMultiplier.Schema)
        _LimitPathsByNumber = New DataTypes.BoolDataItem(Me, itemToClone._LimitPathsByNumber.Schema)
        _PathNumberLimit = New DataTypes.IntNode(Me, itemToClone._PathNumberLimit.Schema)
        _LimitPathsByFlow = New DataTypes.BoolDataItem(Me, itemToClone._LimitPathsByFlow.Schema)
        _LowPathFlowThreshold = New DataTypes.IntNode(Me, itemToClone._LowPathFlowThreshold.Schema)
        _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        ' Sections use their own cloning constructors on the source's sections, so the copy keeps
        ' the full structure but no values yet.
        _Locations = New TransytResults.LocationListHolder(Me, itemToClone._Locations)
        _Paths = New TransytResults.AssignmentMatrixPaths(Me, itemToClone._Paths)
        _FlowMatrix = New TransytResults.AssignmentFlowMatrix(Me, itemToClone._FlowMatrix)
        _Netcon = New TransytResults.AssignmentMatrixNetcon(Me, itemToClone._Netcon)
        ' No defaults are applied; values in items and sections stay as constructed until AddChild
        ' copies them in.
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Built anew on each call; a new value item must be added here and its name at the same
        ' position in LeafNames, or items and element names are paired wrongly.
        Return New Core.IXmlTextSerializable() {_UniqueID, _Name, _AutoCalculate, _AllocationMode, _AllowPathsPastExitLocations, _AllowLoopedPathsOnArms, _AllowLoopedPathsOnTrafficNodes, _LimitPathsByLength, _PathLengthLimitMultiplier, _LimitPathsByNumber, _PathNumberLimit, _LimitPathsByFlow, _LowPathFlowThreshold, _DemandSetDataGroup}
    End Function
    ''' <summary>
    ''' Used as XPath by SelectSingleNode; none starts with @, so every value is a child element on
    ''' load and on write.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"ID", "Name", "AutoCalculate", "AllocationMode", "AllowPathsPastExitLocations", "AllowLoopedPathsOnArms", "AllowLoopedPathsOnTrafficNodes", "LimitPathsByLength", "PathLengthLimitMultiplier", "LimitPathsByNumber", "PathNumberLimit", "LimitPathsByFlow", "LowPathFlowThreshold", "DemandSetDataGroup"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        ' Built anew on each call; order must match NodeNames, and it is also the order sections
        ' appear in the written text.
        Return New Core.IModelObject() {_Locations, _Paths, _FlowMatrix, _Netcon}
    End Function
    ''' <summary>
    ''' Used only for loading, to find each section's element; WriteText lets each section write its
    ''' own tag.
    ''' </summary>
    Private Shared ReadOnly NodeNames As String() = {"Locations", "Paths", "FlowMatrix", "Netcon"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
        ' Sections are hooked in the same way as value items, so a change anywhere below reaches
        ' this object's listeners.
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    ''' <summary>
    ''' Only the first call with disposing True releases children; a call with False just marks the
    ''' matrix disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' Each value item is cast to IDisposable, so every item type in Leaves() must
                ' implement it or the cast throws here.
                DirectCast(child, IDisposable).Dispose()
            Next
            ' Sections are released after value items, each one unhooked before it is disposed.
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                child.Dispose()
            Next
            ' Dropping the parent reference lets a disposed matrix no longer reach, or keep alive,
            ' its parent.
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    ''' <summary>
    ''' Releases items and sections through the overridable method and then tells the runtime no
    ''' finalization is needed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' parentNode must be a NetworkAssignmentMatrices or DirectCast throws
        ' InvalidCastException; the clone belongs to that parent.
        Dim cloneObject As New AssignmentMatrix(DirectCast(parentNode, TransytResults.NetworkAssignmentMatrices), Me)
        ' Copies this matrix's values and sections into the empty clone just built.
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a AssignmentMatrix, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Any other node type throws InvalidCastException here, before anything is copied.
        Dim dataToClone As AssignmentMatrix = DirectCast(dataNode, AssignmentMatrix)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Pairs items by position; both arrays come from Leaves() on the same class, so lengths
        ' and order always match.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        ' Each section copies from the section at the same position, so Locations fills from
        ' Locations, Paths from Paths and so on.
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Example: at index 0 the query "ID" finds the child element ID of sourceNode.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            ' A found section element is handed to that section, which loads itself from its own
            ' children.
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the AssignmentMatrix element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When not permitted, neither tag is written and no section is asked to write, so the
        ' whole subtree is left out.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        ' Unlike AnalysisSet, the opening tag carries no attributes; every value is written as a
        ' child element.
        writer.WriteLine("<AssignmentMatrix>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' An empty value gives a self-closing element, e.g. <Name/>, so the element is present
            ' even with no text.
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                ' Value elements use Write, so all of them sit on one line after the opening tag.
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' Each section writes its full element itself, after all value elements, in Nodes() order.
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        ' Closes the element only after every section has written, so sections nest inside it.
        writer.WriteLine("</AssignmentMatrix>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        ' Only reached while the handlers from HookChildren are attached; Dispose removes them
        ' before disposing children.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
