' Holds one demand set as a flat group of value items plus one child section, ExcelConnections,
' and moves them to and from XML. The parallel arrays Leaves/LeafNames and Nodes/NodeNames are
' walked index by index by AddChild, WriteXml and WriteText, so each pair must stay in the same
' order. Both constructors create every item before HookChildren subscribes to each one; a change
' in any item, including inside ExcelConnections, is raised again from this object with the item
' as sender. Merge builds an empty copy with the cloning constructor and then fills it through
' AddChild. Dispose unhooks and disposes every child and clears the parent.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One demand set: the flows and other demand items that hold for it, whether it is made up of
''' other demand sets, and where its flows come from in Excel.
''' </summary>
Public Class DemandSet
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified, Core.INamedItem, Framework.FrameworkData.IFrameworkDemandSet

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Cleared by Dispose, so Parent returns Nothing once the object has been disposed.
    ''' </summary>
    Private _Parent As TransytResults.DemandSetNode
    Public ReadOnly Property Parent As TransytResults.DemandSetNode
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Private, so the interface sees the parent as an IModelObject while the public Parent
    ''' property keeps the DemandSetNode type.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Its backing field _Schema is assigned directly in both constructors.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    ''' <summary>
    ''' Its backing field _IsDisposed is set by Dispose(Boolean).
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    ''' <summary>
    ''' One item serves both interfaces, and its XML element is named "ID", not "UniqueID" (see the
    ''' constructor and LeafNames).
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID, Framework.FrameworkData.IFrameworkDemandSet.ID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name, Framework.FrameworkData.IFrameworkDemandSet.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ScenarioName As Framework.DataModel.Types.MetaString Implements Framework.FrameworkData.IFrameworkDemandSet.ScenarioName
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TimePeriodName As Framework.DataModel.Types.MetaString Implements Framework.FrameworkData.IFrameworkDemandSet.TimePeriodName
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString Implements Framework.FrameworkData.IFrameworkDemandSet.Description
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Composite As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkDemandSet.Composite
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSets As Framework.DataModel.Types.MetaCSV Implements Framework.FrameworkData.IFrameworkDemandSet.DemandSets
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StartTime As DataTypes.DateTimeNode Implements Framework.FrameworkData.IFrameworkDemandSet.StartTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Locked As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkDemandSet.Locked
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RunAutomatically As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkDemandSet.RunAutomatically
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Colour As DataTypes.ColourDataItem Implements Framework.FrameworkData.IFrameworkDemandSet.Colour
    ''' <summary>
    ''' This is a section, not a value, so it is listed in Nodes rather than Leaves and reads and
    ''' writes its own XML.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ExcelConnections As TransytResults.DemandSetExcelConnections

    Public Sub New(ByVal parentIn As TransytResults.DemandSetNode)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "DemandSet" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.DemandSetNode, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' Children("DemandSet") selects this object's schema from the parent's schema.
        _Schema = parentIn.Schema.Children("DemandSet")
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _ScenarioName = New Framework.DataModel.Types.MetaString(Me, "ScenarioName")
        _TimePeriodName = New Framework.DataModel.Types.MetaString(Me, "TimePeriodName")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _Composite = New DataTypes.BoolDataItem(Me, "Composite")
        _DemandSets = New Framework.DataModel.Types.MetaCSV(Me, "DemandSets")
        _StartTime = New DataTypes.DateTimeNode(Me, "StartTime")
        _Locked = New DataTypes.BoolDataItem(Me, "Locked")
        _RunAutomatically = New DataTypes.BoolDataItem(Me, "RunAutomatically")
        _Colour = New DataTypes.ColourDataItem(Me, "Colour")
        ' SetDefaults is passed on, so the section follows the same defaulting choice instead of
        ' appearing among the InitializeFieldValue calls below.
        _ExcelConnections = New TransytResults.DemandSetExcelConnections(Me, SetDefaults)
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniqueID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ScenarioName)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TimePeriodName)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Composite)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DemandSets)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StartTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Locked)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RunAutomatically)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Colour)
        End If
        ' This must come after every field is assigned, because Leaves and Nodes return the fields
        ' as they stand; called earlier, the arrays would hold Nothing.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.DemandSetNode, ByVal itemToClone As DemandSet)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._UniqueID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _ScenarioName = New Framework.DataModel.Types.MetaString(Me, itemToClone._ScenarioName.Schema)
        _TimePeriodName = New Framework.DataModel.Types.MetaString(Me, itemToClone._TimePeriodName.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _Composite = New DataTypes.BoolDataItem(Me, itemToClone._Composite.Schema)
        _DemandSets = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._DemandSets.Schema)
        _StartTime = New DataTypes.DateTimeNode(Me, itemToClone._StartTime.Schema)
        _Locked = New DataTypes.BoolDataItem(Me, itemToClone._Locked.Schema)
        _RunAutomatically = New DataTypes.BoolDataItem(Me, itemToClone._RunAutomatically.Schema)
        _Colour = New DataTypes.ColourDataItem(Me, itemToClone._Colour.Schema)
        ' The section is copied through its own cloning constructor, which keeps the same
        ' structure without values; AddChild fills the values later.
        _ExcelConnections = New TransytResults.DemandSetExcelConnections(Me, itemToClone._ExcelConnections)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' A new array is built on each call. Position i must match LeafNames(i): Index at 0 pairs
        ' with "@Index", ID at 1 with "ID", and so on up to Colour at 11.
        Return New Core.IXmlTextSerializable() {_Index, _UniqueID, _Name, _ScenarioName, _TimePeriodName, _Description, _Composite, _DemandSets, _StartTime, _Locked, _RunAutomatically, _Colour}
    End Function
    ''' <summary>
    ''' A leading "@" makes SelectSingleNode in WriteXml match an attribute, and makes WriteText
    ''' leave that name out of the element loop because it is written as an attribute of the opening
    ''' tag.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"@Index", "ID", "Name", "ScenarioName", "TimePeriodName", "Description", "Composite", "DemandSets", "StartTime", "Locked", "RunAutomatically", "Colour"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        ' Holds only ExcelConnections at present; each entry pairs with NodeNames at the same
        ' index.
        Return New Core.IModelObject() {_ExcelConnections}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"ExcelConnections"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
        ' Sections are hooked to the same handler, so edits deep inside ExcelConnections also
        ' reach listeners on this demand set.
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' If disposing is False, only the flag is set below; children and the parent reference are
        ' left as they are.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' Leaves are typed as IXmlTextSerializable, so a cast is needed to dispose them; a
                ' leaf type that did not implement IDisposable would throw InvalidCastException
                ' here.
                DirectCast(child, IDisposable).Dispose()
            Next
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                child.Dispose()
            Next
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' The object has no further cleanup for a finalizer to do once Dispose has run.
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' parentNode must be a DemandSetNode or DirectCast throws InvalidCastException; the copy
        ' takes its schemas from Me and is placed under parentNode.
        Dim cloneObject As New DemandSet(DirectCast(parentNode, TransytResults.DemandSetNode), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a DemandSet, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Any node that is not a DemandSet throws InvalidCastException.
        Dim dataToClone As DemandSet = DirectCast(dataNode, DemandSet)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Both arrays come from the same class, so they always have the same length and order; a
        ' leaf at index i copies from the leaf at index i.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            ' The copy recurses into ExcelConnections, which applies its own copying rules.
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
            ' For "@Index" this selects the Index attribute of sourceNode; for the other names it
            ' selects the first child element with that name.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            ' Each section loads itself from its own element, recursively, through its WriteXml.
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the DemandSet element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' The check runs before anything is written, so a demand set that is not permitted leaves
        ' no partial element in the output.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<DemandSet")
        ' Index goes into the opening tag, giving output such as <DemandSet Index="3">.
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' "@Index" is skipped because it has already been written above; "ID" through "Colour"
            ' are written as elements.
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                ' For example, an empty Description becomes <Description/> instead of
                ' <Description></Description>.
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                ' Write adds no line break, so all leaf elements run together on the line after
                ' the opening tag.
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        For Each child In Nodes()
            ' The section writes its own element, or nothing if its own schema is not permitted,
            ' before the demand set is closed.
            child.WriteText(writer)
        Next
        writer.WriteLine("</DemandSet>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        ' The sender is the child that changed, not this demand set, so listeners can tell which
        ' item was edited.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
