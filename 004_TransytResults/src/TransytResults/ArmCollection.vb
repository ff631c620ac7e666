' Holds thirteen arm display settings under a DiagramSettings parent as child value items: three
' sizes, three colours and seven on/off flags. Leaves and LeafNames pair each item with its XML
' tag by position. Event hooking, disposal, copying, loading and saving all walk these two arrays
' together, so both must keep the same order and length. Merge builds a copy with schemas only
' through the cloning constructor, then fills in the values through AddChild. Changes in any item
' reach DataChangedEvent through handlers that HookChildren attaches and Dispose removes.
Namespace TransytResults
''' <summary>
''' How arms and their lanes, labels and arrows are drawn on the diagram.
''' </summary>
Public Class ArmCollection
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Dispose clears _Parent, so Parent and HierarchyParent return Nothing afterwards.
    ''' </summary>
    Private _Parent As DiagramSettings
    Public ReadOnly Property Parent As DiagramSettings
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
    ''' Set only in the constructors, either looked up by name under the parent or taken from the
    ''' item being cloned.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmWidth As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmIDSize As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmArrowSize As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmColourID As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmColourStdLinkArrows As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmColourPedLinkArrows As DataTypes.ColourDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmIDShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmTextNameShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmArrowsShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmUserArrowsShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmSignalPhaseTextShow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmLaneOpaque As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ArmLaneColourWhite As DataTypes.BoolDataItem

    Public Sub New(ByVal parentIn As DiagramSettings)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Arms" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As DiagramSettings, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Arms")
        ' Each item is named with the same string that LeafNames uses as its XML tag, so renaming
        ' one means renaming the other.
        _ArmWidth = New DataTypes.DoubleField(Me, "Arm_Width")
        _ArmIDSize = New DataTypes.DoubleField(Me, "Arm_IDSize")
        _ArmArrowSize = New DataTypes.DoubleField(Me, "Arm_ArrowSize")
        _ArmColourID = New DataTypes.ColourDataItem(Me, "Arm_Colour_ID")
        _ArmColourStdLinkArrows = New DataTypes.ColourDataItem(Me, "Arm_Colour_StdLinkArrows")
        _ArmColourPedLinkArrows = New DataTypes.ColourDataItem(Me, "Arm_Colour_PedLinkArrows")
        _ArmIDShow = New DataTypes.BoolDataItem(Me, "Arm_IDShow")
        _ArmTextNameShow = New DataTypes.BoolDataItem(Me, "Arm_TextNameShow")
        _ArmArrowsShow = New DataTypes.BoolDataItem(Me, "Arm_ArrowsShow")
        _ArmUserArrowsShow = New DataTypes.BoolDataItem(Me, "Arm_UserArrowsShow")
        _ArmSignalPhaseTextShow = New DataTypes.BoolDataItem(Me, "Arm_SignalPhaseTextShow")
        _ArmLaneOpaque = New DataTypes.BoolDataItem(Me, "Arm_LaneOpaque")
        _ArmLaneColourWhite = New DataTypes.BoolDataItem(Me, "Arm_LaneColourWhite")
        ' These calls follow the creation order above; an item added there must also be
        ' initialized here, listed in Leaves and named in LeafNames.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmWidth)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmIDSize)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmArrowSize)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmColourID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmColourStdLinkArrows)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmColourPedLinkArrows)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmIDShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextNameShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmArrowsShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmUserArrowsShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmSignalPhaseTextShow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmLaneOpaque)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmLaneColourWhite)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As DiagramSettings, ByVal itemToClone As ArmCollection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        ' parentIn is only stored here, never read. Each item takes the schema object of the
        ' matching item in itemToClone rather than looking one up by name.
        _ArmWidth = New DataTypes.DoubleField(Me, itemToClone._ArmWidth.Schema)
        _ArmIDSize = New DataTypes.DoubleField(Me, itemToClone._ArmIDSize.Schema)
        _ArmArrowSize = New DataTypes.DoubleField(Me, itemToClone._ArmArrowSize.Schema)
        _ArmColourID = New DataTypes.ColourDataItem(Me, itemToClone._ArmColourID.Schema)
        _ArmColourStdLinkArrows = New DataTypes.ColourDataItem(Me, itemToClone._ArmColourStdLinkArrows.Schema)
        _ArmColourPedLinkArrows = New DataTypes.ColourDataItem(Me, itemToClone._ArmColourPedLinkArrows.Schema)
        _ArmIDShow = New DataTypes.BoolDataItem(Me, itemToClone._ArmIDShow.Schema)
        _ArmTextNameShow = New DataTypes.BoolDataItem(Me, itemToClone._ArmTextNameShow.Schema)
        _ArmArrowsShow = New DataTypes.BoolDataItem(Me, itemToClone._ArmArrowsShow.Schema)
        _ArmUserArrowsShow = New DataTypes.BoolDataItem(Me, itemToClone._ArmUserArrowsShow.Schema)
        _ArmSignalPhaseTextShow = New DataTypes.BoolDataItem(Me, itemToClone._ArmSignalPhaseTextShow.Schema)
        _ArmLaneOpaque = New DataTypes.BoolDataItem(Me, itemToClone._ArmLaneOpaque.Schema)
        _ArmLaneColourWhite = New DataTypes.BoolDataItem(Me, itemToClone._ArmLaneColourWhite.Schema)
        ' Without this, edits to the new items would not reach this object's DataChangedEvent.
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' A new array is built from the current fields on each call, so after Dispose it still
        ' holds the disposed items.
        Return New Core.IXmlTextSerializable() {_ArmWidth, _ArmIDSize, _ArmArrowSize, _ArmColourID, _ArmColourStdLinkArrows, _ArmColourPedLinkArrows, _ArmIDShow, _ArmTextNameShow, _ArmArrowsShow, _ArmUserArrowsShow, _ArmSignalPhaseTextShow, _ArmLaneOpaque, _ArmLaneColourWhite}
    End Function
    ''' <summary>
    ''' Shared by all instances. Entry i is the tag for Leaves()(i): index 0 pairs "Arm_Width" with
    ''' _ArmWidth, and index 12 pairs "Arm_LaneColourWhite" with _ArmLaneColourWhite.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"Arm_Width", "Arm_IDSize", "Arm_ArrowSize", "Arm_Colour_ID", "Arm_Colour_StdLinkArrows", "Arm_Colour_PedLinkArrows", "Arm_IDShow", "Arm_TextNameShow", "Arm_ArrowsShow", "Arm_UserArrowsShow", "Arm_SignalPhaseTextShow", "Arm_LaneOpaque", "Arm_LaneColourWhite"}
    Private Sub HookChildren()
        For Each child In Leaves()
            ' The items are not WithEvents fields, so AddHandler is the only link to
            ' OnChildDataChanged, and Dispose removes the same handlers.
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' With disposing False nothing is released; the object is only marked as disposed.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' Every item type must implement IDisposable, or the DirectCast throws
                ' InvalidCastException.
                DirectCast(child, IDisposable).Dispose()
            Next
            ' The item fields themselves are kept, not set to Nothing.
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
        ' parentNode must be a DiagramSettings or Nothing; any other type makes the DirectCast
        ' throw.
        Dim cloneObject As New ArmCollection(DirectCast(parentNode, DiagramSettings), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ArmCollection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As ArmCollection = DirectCast(dataNode, ArmCollection)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Items are paired by position. Index 2, for example, passes the source's ArmArrowSize to
        ' this ArmArrowSize, because both arrays come from the same Leaves order.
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
            ' The relative name matches only direct children, and if a tag repeats, only the first
            ' one is read.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Arms element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Arms>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' The text is inserted exactly as returned; no escaping is done here.
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' In VB a Nothing string also equals "", so it too gives a self-closing tag. Text
            ' "3.5" for ArmWidth is written as <Arm_Width>3.5</Arm_Width>.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' The item tags are written with Write, so they all share one line, which this WriteLine
        ' ends with the closing tag.
        writer.WriteLine("</Arms>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        ' Reached through the AddHandler calls in HookChildren, since there is no Handles clause.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
