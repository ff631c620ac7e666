' Holds one background image of the network diagram as eight separate value items created under
' the parent list's Background schema: an index, a description, an image string, start and end
' vectors, a width, a height and a colour. The items sit in Leaves with their names in LeafNames,
' and loading, copying and saving all walk those two arrays by position. The index is the
' exception: its name starts with @, so it is read and written as an attribute of the Background
' element, not as a child element. Merge builds an empty twin and fills it through AddChild. Child
' changes are relayed through DataChangedEvent until Dispose unhooks them.
Namespace TransytResults
''' <summary>
''' One background image, placed on the diagram between its start and end points.
''' </summary>
Public Class NetconBackground
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, BendContracts.IBackground

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As BackgroundList
    Public ReadOnly Property Parent As BackgroundList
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
    ''' <summary>
    ''' A plain settable flag; nothing in this class reads or sets it.
    ''' </summary>
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    ''' <summary>
    ''' Each value item is an auto-property with no setter; its backing field, such as _Index or
    ''' _BackgroundColour, is set once in a constructor.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString Implements BendContracts.IBackground.Description
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Image As Framework.DataModel.Types.MetaString Implements BendContracts.IBackground.Image
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Start As Framework.DataModel.Types.MetaVector Implements BendContracts.IBackground.Start
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property [End] As Framework.DataModel.Types.MetaVector Implements BendContracts.IBackground.End
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property width As DataTypes.DoubleField Implements BendContracts.IBackground.width
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property height As DataTypes.DoubleField Implements BendContracts.IBackground.height
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BackgroundColour As DataTypes.ColourDataItem Implements BendContracts.IBackground.BackgroundColour

    ''' <summary>
    ''' Creates the background with default values.
    ''' </summary>
    Public Sub New(ByVal parentIn As BackgroundList)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Background" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As BackgroundList, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Background")
        ' The Index item uses the schema name Index. The @ prefix appears only in LeafNames, where
        ' it marks the XML attribute.
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _Image = New Framework.DataModel.Types.MetaString(Me, "Image")
        _Start = New Framework.DataModel.Types.MetaVector(Me, "Start")
        _End = New Framework.DataModel.Types.MetaVector(Me, "End")
        _width = New DataTypes.DoubleField(Me, "width")
        _height = New DataTypes.DoubleField(Me, "height")
        ' The schema name has an underscore, matching the element name in LeafNames rather than
        ' the property name BackgroundColour.
        _BackgroundColour = New DataTypes.ColourDataItem(Me, "Background_Colour")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Image)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Start)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_End)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_width)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_height)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BackgroundColour)
        End If
        ' Runs after all eight items exist; called earlier, it would try to hook a Nothing field.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As BackgroundList, ByVal itemToClone As NetconBackground)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _Image = New Framework.DataModel.Types.MetaString(Me, itemToClone._Image.Schema)
        _Start = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Start.Schema)
        _End = New Framework.DataModel.Types.MetaVector(Me, itemToClone._End.Schema)
        _width = New DataTypes.DoubleField(Me, itemToClone._width.Schema)
        _height = New DataTypes.DoubleField(Me, itemToClone._height.Schema)
        _BackgroundColour = New DataTypes.ColourDataItem(Me, itemToClone._BackgroundColour.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' The eight entries must stay in the same order as LeafNames, because loading, copying and
        ' saving pair them by index.
        Return New Core.IXmlTextSerializable() {_Index, _Description, _Image, _Start, _End, _width, _height, _BackgroundColour}
    End Function
    ''' <summary>
    ''' Index 0 is the attribute and indexes 1 to 7 are child elements. The @ makes SelectSingleNode
    ''' read the Index attribute of the source node, and makes WriteText skip that entry in its
    ''' element loop.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"@Index", "Description", "Image", "Start", "End", "width", "height", "Background_Colour"}
    ''' <summary>
    ''' Only leaves are hooked, because this class has no child sections.
    ''' </summary>
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                ' The DirectCast needs each leaf to implement IDisposable, or InvalidCastException
                ' is raised here.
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
        ' The DirectCast throws InvalidCastException unless parentNode is a BackgroundList; the
        ' twin hangs under parentNode and is filled from Me.
        Dim cloneObject As New NetconBackground(DirectCast(parentNode, BackgroundList), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a NetconBackground, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As NetconBackground = DirectCast(dataNode, NetconBackground)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Both arrays come from NetconBackground.Leaves, so positions always line up, index 0 with
        ' index 0 and so on.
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
            ' For index 0 the path @Index selects the attribute node; every other name selects the
            ' first child element of that name.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Background element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' The check comes before any output, so a background that is not permitted writes nothing
        ' at all.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<Background")
        ' The index goes into the opening tag whatever its value. With index text 3 the tag
        ' carries Index="3"; with empty text the attribute is still written, with empty quotes.
        writer.Write(" Index=""" & DirectCast(_Index, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' Skips index 0, already written as an attribute; without this the index would also
            ' appear as a child element.
            If LeafNames(index).StartsWith("@") Then Continue For
            ' The seven child elements are written with Write, so they share one line, ending with
            ' the closing Background tag.
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Background>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
