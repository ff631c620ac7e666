' Holds five value items (two IntNode, three FlowPcuNode) and a list of conflict items under a
' give-way parent. Leaves and LeafNames pair each value item with its element name by position,
' and loading, saving and copying all walk those two arrays by index. Value changes reach
' DataChangedEvent through handlers attached in HookChildren, and list changes through the
' WithEvents collection. Merge first builds a structure-only clone, then AddChild copies the
' values and merges each conflict under the clone.
Namespace TransytResults
''' <summary>
''' The give-way settings shared by all movements of a traffic stream, with their conflicts.
''' </summary>
Public Class AllMovements
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Auto-implemented and read-only; the constructors assign its backing field _Schema directly,
    ''' as Dispose does with _IsDisposed.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    ''' <summary>
    ''' The value properties are auto-implemented and not WithEvents, so their change events are
    ''' wired by hand in HookChildren rather than through Handles.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PercentageOpposed As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property OpposedByConflict1Only As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaxFlowAtGiveWay As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaxFlowAtGiveWayUnopposed As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaxCongestedCapacity As DataTypes.FlowPcuNode
    ''' <summary>
    ''' WithEvents lets the Handles clause on OnChildDataChanged pick up list changes; setting the
    ''' field to Nothing in Dispose detaches that handler.
    ''' </summary>
    Private WithEvents _Conflicts As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.AllMovementsConflict)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Conflicts As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.AllMovementsConflict)
        Get
            Return _Conflicts
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "AllMovements" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("AllMovements")
        _PercentageOpposed = New DataTypes.IntNode(Me, "PercentageOpposed")
        _OpposedByConflict1Only = New DataTypes.IntNode(Me, "OpposedByConflict1Only")
        _MaxFlowAtGiveWay = New DataTypes.FlowPcuNode(Me, "MaxFlowAtGiveWay")
        _MaxFlowAtGiveWayUnopposed = New DataTypes.FlowPcuNode(Me, "MaxFlowAtGiveWayUnopposed")
        _MaxCongestedCapacity = New DataTypes.FlowPcuNode(Me, "MaxCongestedCapacity")
        _Conflicts = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.AllMovementsConflict)(Me, "Conflict")
        ' SetDefaults only affects the five value items; Conflicts starts empty either way.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOpposed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_OpposedByConflict1Only)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxFlowAtGiveWay)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxFlowAtGiveWayUnopposed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxCongestedCapacity)
        End If
        ' Must run after all five value items exist, because Leaves reads their fields and
        ' AddHandler on a Nothing item would throw.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData, ByVal itemToClone As AllMovements)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _PercentageOpposed = New DataTypes.IntNode(Me, itemToClone._PercentageOpposed.Schema)
        _OpposedByConflict1Only = New DataTypes.IntNode(Me, itemToClone._OpposedByConflict1Only.Schema)
        _MaxFlowAtGiveWay = New DataTypes.FlowPcuNode(Me, itemToClone._MaxFlowAtGiveWay.Schema)
        _MaxFlowAtGiveWayUnopposed = New DataTypes.FlowPcuNode(Me, itemToClone._MaxFlowAtGiveWayUnopposed.Schema)
        _MaxCongestedCapacity = New DataTypes.FlowPcuNode(Me, itemToClone._MaxCongestedCapacity.Schema)
        _Conflicts = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.AllMovementsConflict)(Me, itemToClone._Conflicts.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' A new array is built on each call, and its order must match LeafNames because the two
        ' are paired by index; for example, index 2 is _MaxFlowAtGiveWay with the name
        ' "MaxFlowAtGiveWay".
        Return New Core.IXmlTextSerializable() {_PercentageOpposed, _OpposedByConflict1Only, _MaxFlowAtGiveWay, _MaxFlowAtGiveWayUnopposed, _MaxCongestedCapacity}
    End Function
    ''' <summary>
    ''' Shared across instances; a new value item has to be added to both Leaves and LeafNames at
    ''' the same position.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"PercentageOpposed", "OpposedByConflict1Only", "MaxFlowAtGiveWay", "MaxFlowAtGiveWayUnopposed", "MaxCongestedCapacity"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                ' The handler is removed before the child is disposed, so the disposed child can
                ' no longer raise into this object.
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' DirectCast requires every value item to implement IDisposable; otherwise it
                ' throws InvalidCastException.
                DirectCast(child, IDisposable).Dispose()
            Next
            For Each childItem As TRANSYTDataModel.TRANSYTData.AllMovementsConflict In _Conflicts
                childItem.Dispose()
            Next
            ' The list is emptied after its items are disposed, so no disposed items remain in it
            ' before the field is dropped.
            Conflicts.Clear()
            _Conflicts = Nothing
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
        ' DirectCast throws InvalidCastException when parentNode is not a
        ' TrafficStreamGiveWayData.
        Dim cloneObject As New AllMovements(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a AllMovements, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As AllMovements = DirectCast(dataNode, AllMovements)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Both sides return the same five items in the same order, so each item copies from its
        ' counterpart through AddChild on the IXmlTextSerializable interface.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Conflicts.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.AllMovementsConflict In dataToClone._Conflicts
            ' Each conflict is merged with Me as its parent, so the copies belong to this object
            ' rather than being shared with the source.
            _Conflicts.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.AllMovementsConflict))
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
            ' For example, index 3 looks for a child element named "MaxFlowAtGiveWayUnopposed".
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        ' The list is cleared even when sourceNode has no Conflict elements, so such a load leaves
        ' the list empty.
        Conflicts.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Conflict")
            ' False skips the defaults, because the values come from childNode on the next line.
            Dim childItem As New TRANSYTDataModel.TRANSYTData.AllMovementsConflict(Me, False)
            childItem.WriteXml(childNode)
            _Conflicts.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the AllMovements element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<AllMovements>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' For example, if PercentageOpposed returns "40", the Else branch writes
            ' "<PercentageOpposed>40</PercentageOpposed>".
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                ' Value elements use Write rather than WriteLine, so they share one line; only the
                ' outer tags end a line.
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' Conflicts are written after all five value items, so the element order is the value
        ' items first, then each Conflict.
        For Each childItem As TRANSYTDataModel.TRANSYTData.AllMovementsConflict In _Conflicts
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</AllMovements>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Conflicts.DataChangedEvent
        ' Value item events arrive here through AddHandler, and list events through the Handles
        ' clause.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
