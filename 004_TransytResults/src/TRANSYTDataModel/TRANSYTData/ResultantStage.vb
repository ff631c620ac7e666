' Holds one resultant stage of a StageGroup as thirteen value items. Each item is created against
' a schema and hooked so that its DataChangedEvent is raised again by the stage. A stage is built
' in one of two ways: fresh, with defaults or left empty for a load, or as an empty copy of
' another stage that Merge then fills through AddChild. WriteXml loads values from an XML node and
' WriteText writes them out, both walking Leaves and LeafNames side by side, so those two must
' keep the same order. Dispose unhooks and disposes every item and drops the parent.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One stage of the resulting stage sequence: the library stage it runs, when it starts and how
''' long it lasts.
''' </summary>
Public Class ResultantStage
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, BendContracts.IStage

    ''' <summary>
    ''' Raised for a change in any of the thirteen items, with that item, not this stage, as sender.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TransytResults.StageGroup
    Public ReadOnly Property Parent As TransytResults.StageGroup
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface view of the same parent as Parent; after Dispose both give Nothing.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Set only in the constructors, through the _Schema backing field. The two-argument
    ''' constructors look it up under the parent, and the cloning one reuses the source's.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    ''' <summary>
    ''' Turns True on the first call to Dispose(Boolean), whether or not disposing is True.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IsBaseStage As DataTypes.BoolDataItem Implements BendContracts.IStage.IsBaseStage
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LibraryStageID As Framework.DataModel.Types.MetaString Implements BendContracts.IStage.LibraryStageID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PhasesInThisStage As Framework.DataModel.Types.MetaString Implements BendContracts.IStage.PhasesInThisStage
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StageStart As DataTypes.IntNode Implements BendContracts.IStage.StageStart
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StageEnd As DataTypes.IntNode Implements BendContracts.IStage.StageEnd
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StageDuration As DataTypes.IntNode Implements BendContracts.IStage.StageDuration
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SCATSSplitTime As DataTypes.IntNode Implements BendContracts.IStage.SCATSSplitTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UserStageMinimum As DataTypes.IntNode Implements BendContracts.IStage.UserStageMinimum
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StageMinimum As DataTypes.IntNode Implements BendContracts.IStage.StageMinimum
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TRANSYTStageStart As DataTypes.IntNode Implements BendContracts.IStage.TRANSYTStageStart
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TRANSYTPrecedingInterstage As DataTypes.IntNode Implements BendContracts.IStage.TRANSYTPrecedingInterstage
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TRANSYTStageMinimum As DataTypes.IntNode Implements BendContracts.IStage.TRANSYTStageMinimum

    Public Sub New(ByVal parentIn As TransytResults.StageGroup)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Stage" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.StageGroup, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Stage")
        ' Each item gets this stage as owner and a name; the names match LeafNames except for
        ' Index, whose LeafNames entry carries an "@" prefix.
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _IsBaseStage = New DataTypes.BoolDataItem(Me, "IsBaseStage")
        _LibraryStageID = New Framework.DataModel.Types.MetaString(Me, "LibraryStageID")
        _PhasesInThisStage = New Framework.DataModel.Types.MetaString(Me, "PhasesInThisStage")
        _StageStart = New DataTypes.IntNode(Me, "StageStart")
        _StageEnd = New DataTypes.IntNode(Me, "StageEnd")
        _StageDuration = New DataTypes.IntNode(Me, "StageDuration")
        _SCATSSplitTime = New DataTypes.IntNode(Me, "SCATSSplitTime")
        _UserStageMinimum = New DataTypes.IntNode(Me, "UserStageMinimum")
        _StageMinimum = New DataTypes.IntNode(Me, "StageMinimum")
        _TRANSYTStageStart = New DataTypes.IntNode(Me, "TRANSYTStageStart")
        _TRANSYTPrecedingInterstage = New DataTypes.IntNode(Me, "TRANSYTPrecedingInterstage")
        _TRANSYTStageMinimum = New DataTypes.IntNode(Me, "TRANSYTStageMinimum")
        ' Defaults are set item by item in the same order as Leaves; with SetDefaults False the
        ' items keep what their own constructors give them.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsBaseStage)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LibraryStageID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PhasesInThisStage)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StageStart)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StageEnd)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StageDuration)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SCATSSplitTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UserStageMinimum)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StageMinimum)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TRANSYTStageStart)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TRANSYTPrecedingInterstage)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TRANSYTStageMinimum)
        End If
        ' Handlers are attached only after any defaults are set, so changes raised while
        ' initializing are not passed on through DataChangedEvent.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.StageGroup, ByVal itemToClone As ResultantStage)
        _Parent = parentIn
        ' parentIn is stored but never dereferenced here, so it may be a different StageGroup from
        ' the source's, or Nothing when Merge is given Nothing.
        _Schema = itemToClone.Schema
        ' Each item copies only its schema from the source; values stay unset until AddChild runs.
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _IsBaseStage = New DataTypes.BoolDataItem(Me, itemToClone._IsBaseStage.Schema)
        _LibraryStageID = New Framework.DataModel.Types.MetaString(Me, itemToClone._LibraryStageID.Schema)
        _PhasesInThisStage = New Framework.DataModel.Types.MetaString(Me, itemToClone._PhasesInThisStage.Schema)
        _StageStart = New DataTypes.IntNode(Me, itemToClone._StageStart.Schema)
        _StageEnd = New DataTypes.IntNode(Me, itemToClone._StageEnd.Schema)
        _StageDuration = New DataTypes.IntNode(Me, itemToClone._StageDuration.Schema)
        _SCATSSplitTime = New DataTypes.IntNode(Me, itemToClone._SCATSSplitTime.Schema)
        _UserStageMinimum = New DataTypes.IntNode(Me, itemToClone._UserStageMinimum.Schema)
        _StageMinimum = New DataTypes.IntNode(Me, itemToClone._StageMinimum.Schema)
        _TRANSYTStageStart = New DataTypes.IntNode(Me, itemToClone._TRANSYTStageStart.Schema)
        _TRANSYTPrecedingInterstage = New DataTypes.IntNode(Me, itemToClone._TRANSYTPrecedingInterstage.Schema)
        _TRANSYTStageMinimum = New DataTypes.IntNode(Me, itemToClone._TRANSYTStageMinimum.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Builds a new array on each call, holding the same item objects. Position matters because
        ' WriteXml, WriteText and AddChild pair it by index with LeafNames and with another
        ' stage's Leaves: position 0 is Index with "@Index", and position 4 is StageStart with
        ' "StageStart". A new field needs an entry at the same position in both arrays.
        Return New Core.IXmlTextSerializable() {_Index, _IsBaseStage, _LibraryStageID, _PhasesInThisStage, _StageStart, _StageEnd, _StageDuration, _SCATSSplitTime, _UserStageMinimum, _StageMinimum, _TRANSYTStageStart, _TRANSYTPrecedingInterstage, _TRANSYTStageMinimum}
    End Function
    ''' <summary>
    ''' Shared by all stages. The "@" prefix makes SelectSingleNode in WriteXml read the Index
    ''' attribute of the source node, and makes WriteText skip that entry in its element loop.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"@Index", "IsBaseStage", "LibraryStageID", "PhasesInThisStage", "StageStart", "StageEnd", "StageDuration", "SCATSSplitTime", "UserStageMinimum", "StageMinimum", "TRANSYTStageStart", "TRANSYTPrecedingInterstage", "TRANSYTStageMinimum"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            ' Each leaf's handler is removed before it is cast to IDisposable and disposed, so
            ' nothing it raises while disposing is passed on by this stage.
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            ' Clearing the parent makes Parent and HierarchyParent return Nothing from here on.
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
        ' DirectCast throws InvalidCastException when parentNode is not a StageGroup; Nothing
        ' passes through.
        Dim cloneObject As New ResultantStage(DirectCast(parentNode, TransytResults.StageGroup), Me)
        ' Values flow from this stage into the copy; this stage is left unchanged.
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ResultantStage, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As ResultantStage = DirectCast(dataNode, ResultantStage)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Both arrays come from the same class, so they have the same length and order.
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
            ' The name is a relative XPath, so only direct children of sourceNode are searched, or
            ' its attribute in the case of "@Index". With duplicate elements, only the first is
            ' read.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Stage element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When refused, not even the opening tag or the Index attribute is written.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<Stage")
        ' For an Index whose text is "3", this writes <Stage Index="3"> followed by a line break.
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Index was already written as an attribute, so it is left out here.
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' For StageEnd with text "42" this writes <StageEnd>42</StageEnd>, and for empty text
            ' <StageEnd/>. Write adds no line break, so all twelve elements share one line.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' The closing tag follows on the same line as the last element.
        writer.WriteLine("</Stage>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
