' Holds how a traffic stream source is drawn: five value items (the double UFS and four vectors
' for the Bezier start and end positions and projections) plus the Bends child section, all also
' exposed through ILinkGeometry. Every constructor creates these items against their schemas and
' then hooks each one's change event, so that any change is raised again from this node.
' Leaves/LeafNames and Nodes/NodeNames are parallel arrays, paired by index in AddChild, in
' WriteXml (which loads values from XML) and in WriteText. Merge builds an empty clone with the
' cloning constructor and then fills it through AddChild. Dispose unhooks and disposes every
' child.
Namespace TransytResults
''' <summary>
''' How a traffic stream source is drawn: its curve and bends.
''' </summary>
Public Class SourceNetcon
    Implements IDisposable, Core.IModelObject, ILinkGeometry

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource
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
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UFS As DataTypes.DoubleField Implements ILinkGeometry.UFS
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BezierStrPos As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrPos
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BezierStrProjection As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierStrProjection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BezierEndPos As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndPos
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BezierEndProjection As Framework.DataModel.Types.MetaVector Implements ILinkGeometry.BezierEndProjection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Bends As SourceNetconBends
    ''' <summary>
    ''' ILinkGeometry callers get the same SourceNetconBends instance as the public Bends property,
    ''' not a copy, so edits through either one are seen by both.
    ''' </summary>
    Private ReadOnly Property LinkGeometryBends As IBendCollection Implements ILinkGeometry.Bends
        Get
            Return _Bends
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Netcon" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Netcon")
        _UFS = New DataTypes.DoubleField(Me, "UFS")
        _BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, "BezierStrPos")
        _BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierStrProjection")
        _BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, "BezierEndPos")
        _BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, "BezierEndProjection")
        ' Bends gets SetDefaults passed on rather than going through InitializeFieldValue, because
        ' its constructor sets up its own defaults. With True it starts with two bends; with False
        ' it starts empty and waits for WriteXml.
        _Bends = New SourceNetconBends(Me, SetDefaults)
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UFS)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierStrPos)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierStrProjection)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierEndPos)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BezierEndProjection)
        End If
        ' Hooking runs last because Leaves and Nodes read the fields; called any earlier, it would
        ' meet fields that are still Nothing.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource, ByVal itemToClone As SourceNetcon)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _UFS = New DataTypes.DoubleField(Me, itemToClone._UFS.Schema)
        _BezierStrPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrPos.Schema)
        _BezierStrProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierStrProjection.Schema)
        _BezierEndPos = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndPos.Schema)
        _BezierEndProjection = New Framework.DataModel.Types.MetaVector(Me, itemToClone._BezierEndProjection.Schema)
        ' This gives a Bends list with the same schema but no bend items. The bends arrive only
        ' when AddChild later reaches this node through Nodes.
        _Bends = New SourceNetconBends(Me, itemToClone._Bends)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' A new array is built on each call. Its order must match LeafNames exactly, since every
        ' loop pairs the two by index; for example, index 2 is BezierStrProjection in both. A new
        ' field needs an entry at the same position in both arrays.
        Return New Core.IXmlTextSerializable() {_UFS, _BezierStrPos, _BezierStrProjection, _BezierEndPos, _BezierEndProjection}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"UFS", "BezierStrPos", "BezierStrProjection", "BezierEndPos", "BezierEndProjection"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_Bends}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"Bends"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Children are only released on the first call with disposing True. A call with False just
        ' sets the flag.
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' Each leaf is cast to IDisposable, so a leaf type that does not implement it
                ' would throw InvalidCastException here.
                DirectCast(child, IDisposable).Dispose()
            Next
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                child.Dispose()
            Next
            ' Clearing the parent means the disposed node no longer keeps its parent reachable.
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
        ' A parentNode of the wrong type throws InvalidCastException. Nothing passes the cast, and
        ' the cloning constructor never reads the parent, so the clone is then built with no
        ' parent.
        Dim cloneObject As New SourceNetcon(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a SourceNetcon, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Pairing by index works because both objects are SourceNetcon, so their Leaves and Nodes
        ' arrays have the same order and length.
        Dim dataToClone As SourceNetcon = DirectCast(dataNode, SourceNetcon)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            ' For Bends, AddChild clears its list and adds merged copies of the other node's
            ' bends. The list is therefore replaced, not appended to.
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
            ' SelectSingleNode with a plain name matches only direct child elements with that
            ' name, and takes the first if there are several.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            ' If no Bends element is found, the current bends are kept. If one is found, the list
            ' is rebuilt from its Bend elements.
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Netcon element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' The check comes before any output, so a section that is not permitted writes neither its
        ' own tags nor its Bends.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Netcon>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            ' For example, an empty UFS is written as <UFS/>, and a non-empty one as
            ' <UFS>text</UFS>. Write is used rather than WriteLine, so the leaf elements go on one
            ' line, and only the Netcon tags end with line breaks.
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        ' Bends is written after all the leaves, inside Netcon. It applies its own permitted check
        ' and may write nothing.
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        writer.WriteLine("</Netcon>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        ' The original child stays as sender, so listeners higher up can tell which item changed,
        ' not just that this section did.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
