' Holds one controller phase's timing values as leaf items plus its green-period collection, and
' exposes them through the IPhase contract. Leaves and LeafNames, and Nodes and NodeNames, are
' parallel arrays that AddChild, WriteXml and WriteText walk by index, so their orders must stay
' in step. Merge builds a value-less twin with the cloning constructor and then fills it with
' AddChild. WriteXml loads from an XML node, while WriteText emits a Phase element for the
' permitted schema. HookChildren subscribes to every leaf and to the green periods, so any change
' inside the phase surfaces through its single DataChangedEvent.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One signal phase of a controller stream: its type, green and displacement times and green
''' periods.
''' </summary>
Public Class SignalPhase
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.IUniquelyIdentified, BendContracts.IPhase

    ''' <summary>
    ''' A listener here sees changes from all twelve leaves and from the green-period collection,
    ''' because HookChildren subscribes to each of them.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TransytResults.ControllerPhases
    Public ReadOnly Property Parent As TransytResults.ControllerPhases
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' This is the explicit IHierarchyNode.Parent implementation. It returns the same object as
    ''' Parent, typed as IModelObject, so the public Parent can keep its ControllerPhases type.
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
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements BendContracts.IPhase.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Type As Framework.FrameworkData.MetaEnumerationPhaseTypes Implements BendContracts.IPhase.Type
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MinimumGreen As DataTypes.IntNode Implements BendContracts.IPhase.MinimumGreen
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllerMinimumGreen As DataTypes.IntNode Implements BendContracts.IPhase.ControllerMinimumGreen
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaximumGreen As DataTypes.IntNode Implements BendContracts.IPhase.MaximumGreen
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RelativeStartDisplacement As DataTypes.IntNode Implements BendContracts.IPhase.RelativeStartDisplacement
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RelativeEndDisplacement As DataTypes.IntNode Implements BendContracts.IPhase.RelativeEndDisplacement
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BlackoutTime As DataTypes.IntNode Implements BendContracts.IPhase.BlackoutTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StartingRedWithAmber As DataTypes.IntNode Implements BendContracts.IPhase.StartingRedWithAmber
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AmberTime As DataTypes.IntNode Implements BendContracts.IPhase.AmberTime
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements BendContracts.IPhase.AnalysisSetDataGroup
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property GreenPeriods As TransytResults.GreenPeriodCollection
    ''' <summary>
    ''' This is the explicit IPhase.GreenPeriods implementation. It returns the same object as
    ''' GreenPeriods, seen as IGreenPeriods, so the public property stays the concrete
    ''' GreenPeriodCollection.
    ''' </summary>
    Private ReadOnly Property GreenPeriodsInterface As BendContracts.IGreenPeriods Implements BendContracts.IPhase.GreenPeriods
        Get
            Return _GreenPeriods
        End Get
    End Property

    Public Sub New(ByVal parentIn As TransytResults.ControllerPhases)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Phase" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.ControllerPhases, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' The schema element is named "Phase", matching the element that WriteText writes and that
        ' the parent's schema holds, even though the class is named SignalPhase.
        _Schema = parentIn.Schema.Children("Phase")
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Type = New Framework.FrameworkData.MetaEnumerationPhaseTypes(Me, "Type")
        _MinimumGreen = New DataTypes.IntNode(Me, "MinimumGreen")
        _ControllerMinimumGreen = New DataTypes.IntNode(Me, "ControllerMinimumGreen")
        _MaximumGreen = New DataTypes.IntNode(Me, "MaximumGreen")
        _RelativeStartDisplacement = New DataTypes.IntNode(Me, "RelativeStartDisplacement")
        _RelativeEndDisplacement = New DataTypes.IntNode(Me, "RelativeEndDisplacement")
        _BlackoutTime = New DataTypes.IntNode(Me, "BlackoutTime")
        _StartingRedWithAmber = New DataTypes.IntNode(Me, "StartingRedWithAmber")
        _AmberTime = New DataTypes.IntNode(Me, "AmberTime")
        ' AnalysisSetDataGroup is not among the fields initialized below, so with SetDefaults True
        ' it keeps whatever value its own constructor gives it.
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        ' SetDefaults is handed on so that the collection decides its own starting contents.
        _GreenPeriods = New TransytResults.GreenPeriodCollection(Me, SetDefaults)
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UniqueID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Type)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MinimumGreen)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerMinimumGreen)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaximumGreen)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RelativeStartDisplacement)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RelativeEndDisplacement)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BlackoutTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StartingRedWithAmber)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AmberTime)
        End If
        ' This must come after every field is assigned, because Leaves and Nodes read the fields
        ' and AddHandler on a child that is still Nothing would throw.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TransytResults.ControllerPhases, ByVal itemToClone As SignalPhase)
        _Parent = parentIn
        ' All schemas here come from itemToClone, not from parentIn, so the clone's structure
        ' matches its source.
        _Schema = itemToClone.Schema
        _UniqueID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._UniqueID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Type = New Framework.FrameworkData.MetaEnumerationPhaseTypes(Me, itemToClone._Type.Schema)
        _MinimumGreen = New DataTypes.IntNode(Me, itemToClone._MinimumGreen.Schema)
        _ControllerMinimumGreen = New DataTypes.IntNode(Me, itemToClone._ControllerMinimumGreen.Schema)
        _MaximumGreen = New DataTypes.IntNode(Me, itemToClone._MaximumGreen.Schema)
        _RelativeStartDisplacement = New DataTypes.IntNode(Me, itemToClone._RelativeStartDisplacement.Schema)
        _RelativeEndDisplacement = New DataTypes.IntNode(Me, itemToClone._RelativeEndDisplacement.Schema)
        _BlackoutTime = New DataTypes.IntNode(Me, itemToClone._BlackoutTime.Schema)
        _StartingRedWithAmber = New DataTypes.IntNode(Me, itemToClone._StartingRedWithAmber.Schema)
        _AmberTime = New DataTypes.IntNode(Me, itemToClone._AmberTime.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _GreenPeriods = New TransytResults.GreenPeriodCollection(Me, itemToClone._GreenPeriods)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' Each position pairs with the same position in LeafNames. For example, index 3 is
        ' _MinimumGreen and "MinimumGreen". A new field must go into both arrays at the same
        ' index, or loading, saving and copying will mismatch values and names.
        Return New Core.IXmlTextSerializable() {_UniqueID, _Name, _Type, _MinimumGreen, _ControllerMinimumGreen, _MaximumGreen, _RelativeStartDisplacement, _RelativeEndDisplacement, _BlackoutTime, _StartingRedWithAmber, _AmberTime, _AnalysisSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"ID", "Name", "Type", "MinimumGreen", "ControllerMinimumGreen", "MaximumGreen", "RelativeStartDisplacement", "RelativeEndDisplacement", "BlackoutTime", "StartingRedWithAmber", "AmberTime", "AnalysisSetDataGroup"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        ' There is only one child section, so NodeNames must also hold a single name.
        Return New Core.IModelObject() {_GreenPeriods}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"GreenPeriods"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' With disposing False nothing is released and only the flag below is set.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            ' Disposing the nodes also disposes the green periods. Handlers are removed first, so
            ' a change raised during disposal is not forwarded.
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
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' parentNode must be a ControllerPhases, or DirectCast throws InvalidCastException before
    ''' anything is built. The clone gets new child objects, and AddChild then fills them from Me.
    ''' </summary>
    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneObject As New SignalPhase(DirectCast(parentNode, TransytResults.ControllerPhases), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a SignalPhase, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Any IHierarchyNode other than a SignalPhase throws InvalidCastException here, before any
        ' value is touched.
        Dim dataToClone As SignalPhase = DirectCast(dataNode, SignalPhase)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Both arrays come from the same Leaves function, so their lengths and orders agree. Each
        ' leaf copies from its counterpart at the same position.
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            ' How the green-period list is copied is left to the collection's own AddChild.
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
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            ' An element that is missing leaves its value as it is. For example, a source holding
            ' only <Name>x</Name> changes Name, and the other eleven leaves keep their current
            ' values.
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            ' The whole GreenPeriods element is passed to the collection, which reads its own
            ' entries from it.
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Phase element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' The check runs before anything is written, so a phase whose schema is not permitted
        ' leaves no trace in the output, not even an empty element.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        ' Opening and closing tags use WriteLine, but the leaves use Write, so all leaf elements
        ' end up on one line after the opening tag.
        writer.WriteLine("<Phase>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' For example, a blank Name gives <Name/>, while a Name of "P1" gives <Name>P1</Name>.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' The green periods follow all the leaves, in the order their own WriteText produces.
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        writer.WriteLine("</Phase>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>The green period whose Index is greenPeriodIndex, or Nothing.</summary>
    Default Public ReadOnly Property GreenPeriod(ByVal greenPeriodIndex As Integer) As GreenPeriod
        Get
            ' As the default property, phase(2) returns the first green period whose Index value
            ' is 2. If two periods share an index, only the first one in the collection is ever
            ' returned.
            Return GreenPeriods.GreenPeriods.FirstOrDefault(Function(period) period.Index.Value = greenPeriodIndex)
        End Get
    End Property
End Class
End Namespace
