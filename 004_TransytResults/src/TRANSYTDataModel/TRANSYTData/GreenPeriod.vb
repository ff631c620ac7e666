' Holds one green period as nine value items and moves them to and from XML. Leaves and LeafNames
' are parallel arrays that AddChild, WriteXml and WriteText walk index by index, so their order
' must match. The constructors create each item and then hook it, so any change is raised again
' from this object with the changed item as sender. Merge pairs the cloning constructor, which
' copies structure only, with AddChild, which copies values. Index is stored as an XML attribute
' and every other value as a child element.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One green period of a signal phase: when it starts and ends in the cycle, and the stages and
''' lags it runs between.
''' </summary>
Public Class GreenPeriod
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, BendContracts.IGreenPeriod

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set to Nothing on dispose; the schema lookup in the constructor reads its Schema, so it must
    ''' not be Nothing there.
    ''' </summary>
    Private _Parent As TransytResults.GreenPeriodCollection
    Public ReadOnly Property Parent As TransytResults.GreenPeriodCollection
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IsBaseGreenPeriod As DataTypes.BoolDataItem Implements BendContracts.IGreenPeriod.IsBaseGreenPeriod
    ''' <summary>
    ''' StartTime, EndTime and Duration are three independent items here: nothing in this class
    ''' computes one from the others or checks that they agree, so each is loaded and written as it
    ''' stands.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StartTime As DataTypes.IntNode Implements BendContracts.IGreenPeriod.StartTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EndTime As DataTypes.IntNode Implements BendContracts.IGreenPeriod.EndTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Duration As DataTypes.IntNode Implements BendContracts.IGreenPeriod.Duration
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TRANSYTStartingStage As DataTypes.IntNode Implements BendContracts.IGreenPeriod.TRANSYTStartingStage
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TRANSYTEndingStage As DataTypes.IntNode Implements BendContracts.IGreenPeriod.TRANSYTEndingStage
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TRANSYTStartLag As DataTypes.IntNode Implements BendContracts.IGreenPeriod.TRANSYTStartLag
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TRANSYTEndLag As DataTypes.IntNode Implements BendContracts.IGreenPeriod.TRANSYTEndLag

    Public Sub New(ByVal parentIn As TransytResults.GreenPeriodCollection)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "GreenPeriod" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.GreenPeriodCollection, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' Children("GreenPeriod") selects this item's schema from the collection's schema.
        _Schema = parentIn.Schema.Children("GreenPeriod")
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _IsBaseGreenPeriod = New DataTypes.BoolDataItem(Me, "IsBaseGreenPeriod")
        _StartTime = New DataTypes.IntNode(Me, "StartTime")
        _EndTime = New DataTypes.IntNode(Me, "EndTime")
        _Duration = New DataTypes.IntNode(Me, "Duration")
        _TRANSYTStartingStage = New DataTypes.IntNode(Me, "TRANSYTStartingStage")
        _TRANSYTEndingStage = New DataTypes.IntNode(Me, "TRANSYTEndingStage")
        _TRANSYTStartLag = New DataTypes.IntNode(Me, "TRANSYTStartLag")
        _TRANSYTEndLag = New DataTypes.IntNode(Me, "TRANSYTEndLag")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsBaseGreenPeriod)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StartTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EndTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Duration)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TRANSYTStartingStage)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TRANSYTEndingStage)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TRANSYTStartLag)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TRANSYTEndLag)
        End If
        ' This must run after all nine fields exist, because Leaves returns the fields and would
        ' otherwise contain Nothing.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.GreenPeriodCollection, ByVal itemToClone As GreenPeriod)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _IsBaseGreenPeriod = New DataTypes.BoolDataItem(Me, itemToClone._IsBaseGreenPeriod.Schema)
        _StartTime = New DataTypes.IntNode(Me, itemToClone._StartTime.Schema)
        _EndTime = New DataTypes.IntNode(Me, itemToClone._EndTime.Schema)
        _Duration = New DataTypes.IntNode(Me, itemToClone._Duration.Schema)
        _TRANSYTStartingStage = New DataTypes.IntNode(Me, itemToClone._TRANSYTStartingStage.Schema)
        _TRANSYTEndingStage = New DataTypes.IntNode(Me, itemToClone._TRANSYTEndingStage.Schema)
        _TRANSYTStartLag = New DataTypes.IntNode(Me, itemToClone._TRANSYTStartLag.Schema)
        _TRANSYTEndLag = New DataTypes.IntNode(Me, itemToClone._TRANSYTEndLag.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Position i must match LeafNames(i); for example, Duration sits at index 4 in both
        ' arrays.
        Return New Core.IXmlTextSerializable() {_Index, _IsBaseGreenPeriod, _StartTime, _EndTime, _Duration, _TRANSYTStartingStage, _TRANSYTEndingStage, _TRANSYTStartLag, _TRANSYTEndLag}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@Index", "IsBaseGreenPeriod", "StartTime", "EndTime", "Duration", "TRANSYTStartingStage", "TRANSYTEndingStage", "TRANSYTStartLag", "TRANSYTEndLag"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call with disposing True unhooks and disposes the children; later calls
        ' only set the flag again.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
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
        ' parentNode must be a GreenPeriodCollection or DirectCast throws InvalidCastException.
        Dim cloneObject As New GreenPeriod(DirectCast(parentNode, TransytResults.GreenPeriodCollection), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a GreenPeriod, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As GreenPeriod = DirectCast(dataNode, GreenPeriod)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Pairing by position is valid because both objects are GreenPeriods with the same Leaves
        ' layout.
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
            ' "@Index" matches the Index attribute of sourceNode, and "StartTime" matches a child
            ' element; a missing match returns Nothing and leaves that value unchanged.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the GreenPeriod element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' If the schema is not permitted, the method returns before the opening tag, so nothing is
        ' written for this green period.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<GreenPeriod")
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' The Index attribute was written in the opening tag, so index 0 is skipped here.
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' For example, if TRANSYTEndLag gives an empty string, the output is <TRANSYTEndLag/>.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' WriteLine ends the closing tag with a line break, so the next item written by the caller
        ' starts on a new line.
        writer.WriteLine("</GreenPeriod>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        ' The original item is passed on as sender, so a listener can see which of the nine values
        ' changed.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
