' Holds one analysis set as twelve value items owned by an AnalysisSetNode parent, and moves them
' between memory, XML and text. Leaves() and LeafNames are parallel arrays that every bulk step
' walks by the same index: hooking change events, disposal, copying in AddChild, loading in
' WriteXml and writing in WriteText. Merge builds an empty twin with the cloning constructor under
' a new parent and then fills it through AddChild. A change in any value item is raised again from
' this object, so listeners on the set hear about all its values. Dispose unhooks and disposes the
' items and clears the parent link.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One analysis set: the values of the items marked for analysis sets that hold for it, which
''' demand sets it is run with, and how it shows in reports.
''' </summary>
Public Class AnalysisSet
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified, Core.INamedItem, Framework.FrameworkData.IFrameworkAnalysisSet

    ''' <summary>
    ''' Raised again for every change in any value item, with that item as sender; see
    ''' OnChildDataChanged.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Cleared by Dispose, so Parent reads Nothing once the set has been disposed.
    ''' </summary>
    Private _Parent As TransytResults.AnalysisSetNode
    Public ReadOnly Property Parent As TransytResults.AnalysisSetNode
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Gives the same parent to the hierarchy interface, typed as IModelObject, while the public
    ''' Parent keeps the concrete node type.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    ''' <summary>
    ''' Backed by _IsDisposed, which Dispose sets to True and nothing sets back.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    ''' <summary>
    ''' One property answers both the unique-ID interface and the framework's ID member, so both
    ''' always read the same item.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID, Framework.FrameworkData.IFrameworkAnalysisSet.ID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name, Framework.FrameworkData.IFrameworkAnalysisSet.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString Implements Framework.FrameworkData.IFrameworkAnalysisSet.Description
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseSpecificDemandSet As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkAnalysisSet.UseSpecificDemandSet
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSet As Framework.DataModel.Types.MetaString Implements Framework.FrameworkData.IFrameworkAnalysisSet.DemandSet
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property OptimiseSpecificDemandSet As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSetToOptimise As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseEntryLaneSimulation As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IncludeInReport As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkAnalysisSet.IncludeInReport
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Locked As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkAnalysisSet.Locked
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Colour As DataTypes.ColourDataItem Implements Framework.FrameworkData.IFrameworkAnalysisSet.Colour

    ''' <summary>
    ''' Applies defaults; callers about to load values from XML use the two-argument form with False
    ''' instead.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.AnalysisSetNode)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "AnalysisSet" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.AnalysisSetNode, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("AnalysisSet")
        ' Each item gets this set as owner plus its element name; Index is named plainly here but
        ' is read and written as an XML attribute, see LeafNames.
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _UseSpecificDemandSet = New DataTypes.BoolDataItem(Me, "UseSpecificDemandSet")
        _DemandSet = New Framework.DataModel.Types.MetaString(Me, "DemandSet")
        _OptimiseSpecificDemandSet = New DataTypes.BoolDataItem(Me, "OptimiseSpecificDemandSet")
        _DemandSetToOptimise = New Framework.DataModel.Types.MetaString(Me, "DemandSetToOptimise")
        _UseEntryLaneSimulation = New DataTypes.BoolDataItem(Me, "UseEntryLaneSimulation")
        _IncludeInReport = New DataTypes.BoolDataItem(Me, "IncludeInReport")
        _Locked = New DataTypes.BoolDataItem(Me, "Locked")
        _Colour = New DataTypes.ColourDataItem(Me, "Colour")
        ' Each item is initialised one by one; an item left out of this block keeps whatever its
        ' own constructor gave it.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniqueID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseSpecificDemandSet)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DemandSet)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_OptimiseSpecificDemandSet)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DemandSetToOptimise)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseEntryLaneSimulation)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IncludeInReport)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Locked)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Colour)
        End If
        ' Must come after every item is created, since Leaves() would otherwise hand Nothing to
        ' AddHandler and the hook would fail.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.AnalysisSetNode, ByVal itemToClone As AnalysisSet)
        _Parent = parentIn
        ' parentIn is not read here; the schemas are taken from itemToClone and its items rather
        ' than looked up under the new parent.
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._UniqueID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _UseSpecificDemandSet = New DataTypes.BoolDataItem(Me, itemToClone._UseSpecificDemandSet.Schema)
        _DemandSet = New Framework.DataModel.Types.MetaString(Me, itemToClone._DemandSet.Schema)
        _OptimiseSpecificDemandSet = New DataTypes.BoolDataItem(Me, itemToClone._OptimiseSpecificDemandSet.Schema)
        _DemandSetToOptimise = New Framework.DataModel.Types.MetaString(Me, itemToClone._DemandSetToOptimise.Schema)
        _UseEntryLaneSimulation = New DataTypes.BoolDataItem(Me, itemToClone._UseEntryLaneSimulation.Schema)
        _IncludeInReport = New DataTypes.BoolDataItem(Me, itemToClone._IncludeInReport.Schema)
        _Locked = New DataTypes.BoolDataItem(Me, itemToClone._Locked.Schema)
        _Colour = New DataTypes.ColourDataItem(Me, itemToClone._Colour.Schema)
        ' No defaults are applied, so every value stays as its constructor left it until AddChild
        ' copies the source's values in.
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Built anew on each call; a new value item must be added here and its name at the same
        ' position in LeafNames, or loading, copying and writing pair the wrong items.
        Return New Core.IXmlTextSerializable() {_Index, _UniqueID, _Name, _Description, _UseSpecificDemandSet, _DemandSet, _OptimiseSpecificDemandSet, _DemandSetToOptimise, _UseEntryLaneSimulation, _IncludeInReport, _Locked, _Colour}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@Index", "ID", "Name", "Description", "UseSpecificDemandSet", "DemandSet", "OptimiseSpecificDemandSet", "DemandSetToOptimise", "UseEntryLaneSimulation", "IncludeInReport", "Locked", "Colour"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    ''' <summary>
    ''' Only the first call with disposing True releases the items; a call with False just marks the
    ''' set disposed without touching them.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' Each item is cast to IDisposable, so every item type in Leaves() must implement
                ' it or the cast throws here.
                DirectCast(child, IDisposable).Dispose()
            Next
            ' Dropping the parent reference lets a disposed set no longer reach, or keep alive,
            ' its node.
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    ''' <summary>
    ''' Releases the items through the overridable method and then tells the runtime no finalization
    ''' is needed for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' parentNode must be an AnalysisSetNode or DirectCast throws InvalidCastException; the
        ' clone belongs to that parent, not to this set's parent.
        Dim cloneObject As New AnalysisSet(DirectCast(parentNode, TransytResults.AnalysisSetNode), Me)
        ' Copies this set's values into the empty clone just built.
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a AnalysisSet, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Any other node type throws InvalidCastException here, before anything is copied.
        Dim dataToClone As AnalysisSet = DirectCast(dataNode, AnalysisSet)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Pairs items by position; both arrays come from Leaves() on the same class, so their
        ' lengths and order always match.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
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
            ' Example: at index 0 the query "@Index" finds the Index attribute of sourceNode; at
            ' index 2 it finds the child element named Name.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the AnalysisSet element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When not permitted, neither the opening nor the closing tag is written, so the output
        ' holds no trace of this set.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<AnalysisSet")
        ' Index goes into the opening tag as an attribute; if its text is "3" the tag begins
        ' <AnalysisSet Index="3">.
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Attribute items were already written in the opening tag, so they are not repeated as
            ' elements.
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                ' Value elements use Write, not WriteLine, so all of them sit on one line after
                ' the opening tag; only the closing tag ends a line.
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</AnalysisSet>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        ' Only reached while the handlers from HookChildren are attached; Dispose removes them
        ' before disposing the items.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
