Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' The intergreen and clearance time from one phase to another.
''' </summary>
Public Class IGelement
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Framework.DataModel.IHasIndex, BendContracts.IIntergreen

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TransytResults.IgPhaseRecord
    Public ReadOnly Property Parent As TransytResults.IgPhaseRecord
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
    Public ReadOnly Property FromPhase As Framework.DataModel.Types.MetaString Implements BendContracts.IIntergreen.FromPhase
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ToPhase As Framework.DataModel.Types.MetaString Implements BendContracts.IIntergreen.ToPhase
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Value As DataTypes.IntValueNode Implements BendContracts.IIntergreen.Value
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ClearanceTime As DataTypes.IntValueNode Implements BendContracts.IIntergreen.ClearanceTime

    Public Sub New(ByVal parentIn As TransytResults.IgPhaseRecord)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "IGelement" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.IgPhaseRecord, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("IGelement")
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _FromPhase = New Framework.DataModel.Types.MetaString(Me, "FromPhase")
        _ToPhase = New Framework.DataModel.Types.MetaString(Me, "ToPhase")
        _Value = New DataTypes.IntValueNode(Me, "Value")
        _ClearanceTime = New DataTypes.IntValueNode(Me, "ClearanceTime")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FromPhase)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ToPhase)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Value)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ClearanceTime)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.IgPhaseRecord, ByVal itemToClone As IGelement)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _FromPhase = New Framework.DataModel.Types.MetaString(Me, itemToClone._FromPhase.Schema)
        _ToPhase = New Framework.DataModel.Types.MetaString(Me, itemToClone._ToPhase.Schema)
        _Value = New DataTypes.IntValueNode(Me, itemToClone._Value.Schema)
        _ClearanceTime = New DataTypes.IntValueNode(Me, itemToClone._ClearanceTime.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_Index, _FromPhase, _ToPhase, _Value, _ClearanceTime}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@Index", "FromPhase", "ToPhase", "Value", "ClearanceTime"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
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
        Dim cloneObject As New IGelement(DirectCast(parentNode, TransytResults.IgPhaseRecord), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a IGelement, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As IGelement = DirectCast(dataNode, IGelement)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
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
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the IGelement element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<IGelement")
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</IGelement>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
