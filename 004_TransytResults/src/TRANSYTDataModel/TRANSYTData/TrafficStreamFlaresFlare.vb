' Keeps one flare's eight value items and handles them through a shared index order, in which
' Leaves and LeafNames line up position by position. Values arrive in one of two ways. WriteXml
' loads them from XML, reading each item from the node named at the same position. Merge builds an
' empty clone with the cloning constructor and fills it through AddChild. WriteText writes the
' values back out as a Flare element, with Index as an attribute. Each item's change event is
' relayed through OnChildDataChanged from construction until Dispose detaches it.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One flare of a traffic stream: its saturation flow and storage.
''' </summary>
Public Class TrafficStreamFlaresFlare
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Framework.DataModel.IHasIndex, TransytResults.IFlare

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Every constructor sets this and Dispose clears it, so Parent and HierarchyParent both return
    ''' Nothing once the flare is disposed.
    ''' </summary>
    Private _Parent As TransytResults.FlareCollection
    Public ReadOnly Property Parent As TransytResults.FlareCollection
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' This is private, so the parent as a plain IModelObject is reached only through the
    ''' IHierarchyNode interface, while callers of the class get the typed FlareCollection from
    ''' Parent.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    ''' <summary>
    ''' Nothing in this class reads or writes this value; it is kept only for whatever uses the
    ''' IMembershipItem interface.
    ''' </summary>
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString Implements TransytResults.IFlare.Description
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SaturationFlow As DataTypes.FlowPcuNode Implements TransytResults.IFlare.SaturationFlow
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseQueProb As DataTypes.BoolDataItem Implements TransytResults.IFlare.UseQueProb
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaximumVehicles As DataTypes.ScalarNode Implements TransytResults.IFlare.MaximumVehicles
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PercentageOfTraffic As DataTypes.IntNode Implements TransytResults.IFlare.PercentageOfTraffic
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EffectiveStorage As DataTypes.ScalarNode Implements TransytResults.IFlare.EffectiveStorage
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements TransytResults.IFlare.AnalysisSetDataGroup

    Public Sub New(ByVal parentIn As TransytResults.FlareCollection)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Flare" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.FlareCollection, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Flare")
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _SaturationFlow = New DataTypes.FlowPcuNode(Me, "SaturationFlow")
        _UseQueProb = New DataTypes.BoolDataItem(Me, "UseQueProb")
        _MaximumVehicles = New DataTypes.ScalarNode(Me, "MaximumVehicles")
        _PercentageOfTraffic = New DataTypes.IntNode(Me, "PercentageOfTraffic")
        _EffectiveStorage = New DataTypes.ScalarNode(Me, "EffectiveStorage")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        ' AnalysisSetDataGroup is the one item not passed to InitializeFieldValue, so even with
        ' SetDefaults True it keeps whatever its own constructor gives it.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseQueProb)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaximumVehicles)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOfTraffic)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveStorage)
        End If
        ' This must come after every field is built, because Leaves builds its array from the
        ' fields, and AddHandler on a field still Nothing would throw a NullReferenceException.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.FlareCollection, ByVal itemToClone As TrafficStreamFlaresFlare)
        _Parent = parentIn
        ' The schemas are taken from itemToClone instead of being looked up under parentIn, so a
        ' clone keeps the source's schemas even under another collection.
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _SaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
        _UseQueProb = New DataTypes.BoolDataItem(Me, itemToClone._UseQueProb.Schema)
        _MaximumVehicles = New DataTypes.ScalarNode(Me, itemToClone._MaximumVehicles.Schema)
        _PercentageOfTraffic = New DataTypes.IntNode(Me, itemToClone._PercentageOfTraffic.Schema)
        _EffectiveStorage = New DataTypes.ScalarNode(Me, itemToClone._EffectiveStorage.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        ' No InitializeFieldValue is called here; every value reaches the clone only through the
        ' AddChild call that Merge makes next.
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' A new array is built on each call. Its positions must match LeafNames one for one,
        ' because AddChild, WriteXml and WriteText pair items by index. For example, position 2 is
        ' _SaturationFlow and LeafNames(2) is "SaturationFlow".
        Return New Core.IXmlTextSerializable() {_Index, _Description, _SaturationFlow, _UseQueProb, _MaximumVehicles, _PercentageOfTraffic, _EffectiveStorage, _AnalysisSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@Index", "Description", "SaturationFlow", "UseQueProb", "MaximumVehicles", "PercentageOfTraffic", "EffectiveStorage", "AnalysisSetDataGroup"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The children are released only on the first call with disposing True. A call with
        ' disposing False just marks the flare as disposed.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                ' The handler is removed before the item is disposed, so nothing the item raises
                ' while being disposed reaches this flare.
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' parentNode must be a FlareCollection, or the DirectCast throws an InvalidCastException
        ' before anything is built.
        Dim cloneObject As New TrafficStreamFlaresFlare(DirectCast(parentNode, TransytResults.FlareCollection), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a TrafficStreamFlaresFlare, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As TrafficStreamFlaresFlare = DirectCast(dataNode, TrafficStreamFlaresFlare)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Both arrays come from Leaves of the same class, so they always have the same length
        ' (eight) and the same order.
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
            ' A relative XPath looks only at the direct children of sourceNode and takes the first
            ' match. For "@Index" it takes the attribute of sourceNode itself.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Flare element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<Flare")
        ' The Index text goes between the quotes exactly as GetXmlText returns it.
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Only "@Index" is skipped, so seven elements follow the opening tag.
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' For example, an empty Description is written as <Description/>, and a SaturationFlow
            ' text of 1800 as <SaturationFlow>1800</SaturationFlow>. Write adds no line breaks, so
            ' all seven elements and the closing tag end up on one line.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Flare>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
