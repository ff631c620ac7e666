' Holds one pedestrian-crossing conflict as fifteen value items and moves it between XML, text
' output and copies. Its Index is stored as an attribute of the Conflict element rather than as a
' child element. The value constructors build each item against this object and optionally
' initialise them. The cloning constructor rebuilds them with the source's schemas for Merge to
' fill through AddChild. Leaves and LeafNames pair each item with its element or attribute name by
' position, and loading, copying, writing and disposing all follow that pairing; changes in any
' item are raised again from this object's DataChangedEvent.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One conflict of a pedestrian crossing: what controls it and how strongly it opposes.
''' </summary>
Public Class ConflictsConflict
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Framework.DataModel.IHasIndex

    ''' <summary>
    ''' Fed only by the value items hooked in HookChildren; this class has no child list of its own.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Cleared by Dispose; both Parent and the hierarchy parent read Nothing afterwards.
    ''' </summary>
    Private _Parent As TransytResults.PedestrianCrossingConflicts
    Public ReadOnly Property Parent As TransytResults.PedestrianCrossingConflicts
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Returns the same object as Parent, typed as IModelObject, and is reachable only through
    ''' IHierarchyNode because it is private.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    ''' <summary>
    ''' Settable from outside; not read or written in this class.
    ''' </summary>
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    ''' <summary>
    ''' Backed by _IsDisposed, which becomes True after any Dispose call, including Dispose(False).
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    ''' <summary>
    ''' Implements IHasIndex. It is written as the Index attribute in the Conflict start tag, not as
    ''' a child element.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingType As TransytResults.ControllingTypeSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingLink As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianTrafficDirection As TransytResults.FirstVehicleDirectionSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VehicleSaturationFlow As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingFromTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllingToTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PercentageOpposing As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SlopeCoefficient As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UpstreamSignalsVisible As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConflictShift As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ConflictDuration As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem

    ''' <summary>
    ''' Equivalent to passing True for SetDefaults.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.PedestrianCrossingConflicts)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Conflict" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.PedestrianCrossingConflicts, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Conflict")
        ' Each item is named after its element. The one exception is Index: its name "Index"
        ' differs from its LeafNames entry "@Index", which addresses the attribute.
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _ControllingType = New TransytResults.ControllingTypeSetting(Me, "ControllingType")
        _ControllingLink = New Framework.DataModel.Types.MetaString(Me, "ControllingLink")
        _ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingTrafficStream")
        _PedestrianTrafficDirection = New TransytResults.FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
        _VehicleSaturationFlow = New DataTypes.FlowPcuNode(Me, "VehicleSaturationFlow")
        _ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingFromTrafficStream")
        _ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingToTrafficStream")
        _PercentageOpposing = New DataTypes.IntNode(Me, "PercentageOpposing")
        _SlopeCoefficient = New DataTypes.DoubleField(Me, "SlopeCoefficient")
        _UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, "UpstreamSignalsVisible")
        _ConflictShift = New DataTypes.IntNode(Me, "ConflictShift")
        _ConflictDuration = New DataTypes.IntNode(Me, "ConflictDuration")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        If SetDefaults Then
            ' Fourteen of the fifteen items are initialised; AnalysisSetDataGroup keeps whatever
            ' its constructor set.
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingLink)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingTrafficStream)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianTrafficDirection)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleSaturationFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingFromTrafficStream)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingToTrafficStream)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOpposing)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SlopeCoefficient)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UpstreamSignalsVisible)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConflictShift)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConflictDuration)
        End If
        ' Hooked after initialisation, so setting the defaults is not forwarded as a change of
        ' this conflict.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.PedestrianCrossingConflicts, ByVal itemToClone As ConflictsConflict)
        _Parent = parentIn
        ' The schema comes from itemToClone, so parentIn is only stored and may be Nothing.
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _ControllingType = New TransytResults.ControllingTypeSetting(Me, itemToClone._ControllingType.Schema)
        _ControllingLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingLink.Schema)
        _ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
        _PedestrianTrafficDirection = New TransytResults.FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
        _VehicleSaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._VehicleSaturationFlow.Schema)
        _ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingFromTrafficStream.Schema)
        _ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingToTrafficStream.Schema)
        _PercentageOpposing = New DataTypes.IntNode(Me, itemToClone._PercentageOpposing.Schema)
        _SlopeCoefficient = New DataTypes.DoubleField(Me, itemToClone._SlopeCoefficient.Schema)
        _UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, itemToClone._UpstreamSignalsVisible.Schema)
        _ConflictShift = New DataTypes.IntNode(Me, itemToClone._ConflictShift.Schema)
        _ConflictDuration = New DataTypes.IntNode(Me, itemToClone._ConflictDuration.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' A fresh array on each call. Position i must hold the item named by LeafNames(i), because
        ' loading, copying and writing pair them by index.
        Return New Core.IXmlTextSerializable() {_Index, _Description, _ControllingType, _ControllingLink, _ControllingTrafficStream, _PedestrianTrafficDirection, _VehicleSaturationFlow, _ControllingFromTrafficStream, _ControllingToTrafficStream, _PercentageOpposing, _SlopeCoefficient, _UpstreamSignalsVisible, _ConflictShift, _ConflictDuration, _AnalysisSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@Index", "Description", "ControllingType", "ControllingLink", "ControllingTrafficStream", "PedestrianTrafficDirection", "VehicleSaturationFlow", "ControllingFromTrafficStream", "ControllingToTrafficStream", "PercentageOpposing", "SlopeCoefficient", "UpstreamSignalsVisible", "ConflictShift", "ConflictDuration", "AnalysisSetDataGroup"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Each item is unhooked before it is disposed, so its final events are not forwarded; only
        ' the items and the parent reference are released.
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
        ' DirectCast throws InvalidCastException unless parentNode is a
        ' PedestrianCrossingConflicts; Nothing passes and yields a copy with no parent.
        Dim cloneObject As New ConflictsConflict(DirectCast(parentNode, TransytResults.PedestrianCrossingConflicts), Me)
        ' The copy's items were built fresh in the cloning constructor, so it shares no item
        ' objects with this conflict, only values.
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ConflictsConflict, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Throws InvalidCastException for any other node type.
        Dim dataToClone As ConflictsConflict = DirectCast(dataNode, ConflictsConflict)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Same-class arrays line up by index. For example, index 0 copies Index into Index, and
        ' index 14 copies AnalysisSetDataGroup into AnalysisSetDataGroup.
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
            ' For index 0, the selector "@Index" returns the Index attribute node of sourceNode.
            ' For the rest, it returns the first child element of that name, and a missing one
            ' returns Nothing and is skipped.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Conflict element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        ' Index goes into the start tag, so an Index of 3 gives <Conflict Index="3"> on its own
        ' line; its text is not escaped here.
        writer.Write("<Conflict")
        ' The cast calls GetXmlText through the IXmlTextSerializable interface, the same way the
        ' Leaves loop does for the other items.
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Skips the attribute entry already written in the start tag; without this, the loop
            ' would also emit it as an <@Index> element.
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' Elements are written back to back on the line after the start tag, for example
            ' <PercentageOpposing>50</PercentageOpposing><ControllingLink/>.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Conflict>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
