' Holds a tram stream's dispersion type, four integer coefficients, a network-default-acceleration
' flag and an acceleration value under a Trams parent. Leaves() and LeafNames pair each value item
' with its element name by position, and AddChild, WriteXml and WriteText all walk the two arrays
' by the same index, so they must keep the same order and length. Merge builds an empty copy with
' the cloning constructor, then fills it through AddChild. A change in any item is raised again as
' this object's DataChangedEvent, and Dispose unhooks and disposes every item.
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' The tram dispersion and acceleration settings of a traffic stream.
''' </summary>
Public Class TramsAdvanced
    Implements IDisposable, Core.IModelObject, TransytResults.IDispersionAdvanced

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by both constructors and cleared by Dispose, so Parent returns Nothing once the object
    ''' is disposed.
    ''' </summary>
    Private _Parent As Trams
    Public ReadOnly Property Parent As Trams
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Gives IHierarchyNode.Parent the same object as the public Parent, which keeps the narrower
    ''' Trams type for callers in this model.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    ''' <summary>
    ''' Backed by _IsDisposed, which only Dispose(Boolean) sets.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DispersalType As TransytResults.DispersionTypeNode Implements TransytResults.IDispersionAdvanced.DispersalType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DispersionCoefficient1 As DataTypes.IntNode Implements TransytResults.IDispersionAdvanced.DispersionCoefficient1
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DispersionCoefficient2 As DataTypes.IntNode Implements TransytResults.IDispersionAdvanced.DispersionCoefficient2
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TravelTimeCoefficient1 As DataTypes.IntNode Implements TransytResults.IDispersionAdvanced.TravelTimeCoefficient1
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TravelTimeCoefficient2 As DataTypes.IntNode Implements TransytResults.IDispersionAdvanced.TravelTimeCoefficient2
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseNetworkDefaultAcceleration As DataTypes.BoolDataItem Implements TransytResults.IDispersionAdvanced.UseNetworkDefaultAcceleration
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Acceleration As DataTypes.DoubleField Implements TransytResults.IDispersionAdvanced.Acceleration

    Public Sub New(ByVal parentIn As Trams)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Advanced" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As Trams, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Advanced")
        ' Each item gets this object as owner and its element name; the cloning constructor passes
        ' the source item's schema instead of a name.
        _DispersalType = New TransytResults.DispersionTypeNode(Me, "DispersalType")
        _DispersionCoefficient1 = New DataTypes.IntNode(Me, "DispersionCoefficient1")
        _DispersionCoefficient2 = New DataTypes.IntNode(Me, "DispersionCoefficient2")
        _TravelTimeCoefficient1 = New DataTypes.IntNode(Me, "TravelTimeCoefficient1")
        _TravelTimeCoefficient2 = New DataTypes.IntNode(Me, "TravelTimeCoefficient2")
        _UseNetworkDefaultAcceleration = New DataTypes.BoolDataItem(Me, "UseNetworkDefaultAcceleration")
        _Acceleration = New DataTypes.DoubleField(Me, "Acceleration")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersalType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersionCoefficient1)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersionCoefficient2)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TravelTimeCoefficient1)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TravelTimeCoefficient2)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseNetworkDefaultAcceleration)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Acceleration)
        End If
        ' Runs last because Leaves() reads the item fields, which are still Nothing before the
        ' lines above assign them.
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As Trams, ByVal itemToClone As TramsAdvanced)
        _Parent = parentIn
        ' The schema comes from itemToClone, not from parentIn, so this constructor never reads
        ' parentIn.
        _Schema = itemToClone.Schema
        _DispersalType = New TransytResults.DispersionTypeNode(Me, itemToClone._DispersalType.Schema)
        _DispersionCoefficient1 = New DataTypes.IntNode(Me, itemToClone._DispersionCoefficient1.Schema)
        _DispersionCoefficient2 = New DataTypes.IntNode(Me, itemToClone._DispersionCoefficient2.Schema)
        _TravelTimeCoefficient1 = New DataTypes.IntNode(Me, itemToClone._TravelTimeCoefficient1.Schema)
        _TravelTimeCoefficient2 = New DataTypes.IntNode(Me, itemToClone._TravelTimeCoefficient2.Schema)
        _UseNetworkDefaultAcceleration = New DataTypes.BoolDataItem(Me, itemToClone._UseNetworkDefaultAcceleration.Schema)
        _Acceleration = New DataTypes.DoubleField(Me, itemToClone._Acceleration.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        ' A new array is built on each call. Position matters: index 5 is
        ' _UseNetworkDefaultAcceleration, matched with "UseNetworkDefaultAcceleration" in
        ' LeafNames.
        Return New Core.IXmlTextSerializable() {_DispersalType, _DispersionCoefficient1, _DispersionCoefficient2, _TravelTimeCoefficient1, _TravelTimeCoefficient2, _UseNetworkDefaultAcceleration, _Acceleration}
    End Function
    ''' <summary>
    ''' No name starts with "@", so WriteText writes every item as a child element and the Advanced
    ''' tag carries no attributes.
    ''' </summary>
    Private Shared ReadOnly LeafNames As String() = {"DispersalType", "DispersionCoefficient1", "DispersionCoefficient2", "TravelTimeCoefficient1", "TravelTimeCoefficient2", "UseNetworkDefaultAcceleration", "Acceleration"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    ''' <summary>
    ''' A call with disposing False skips the item cleanup and only sets the flag.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                ' The handler is removed before the item is disposed, so nothing the item raises
                ' while being disposed is passed on.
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
        ' DirectCast throws InvalidCastException when parentNode is not a Trams; a Nothing
        ' parentNode gives a copy whose Parent is Nothing.
        Dim cloneObject As New TramsAdvanced(DirectCast(parentNode, Trams), Me)
        ' Without this step the copy would keep only its structure and schemas, with no values.
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a TramsAdvanced, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Throws InvalidCastException for any other node type, so a merge between different types
        ' fails instead of mixing values.
        Dim dataToClone As TramsAdvanced = DirectCast(dataNode, TramsAdvanced)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        ' Both arrays come from the same class, so they have equal lengths and index i in one is
        ' the same item as index i in the other.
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
            ' The name is used as a relative XPath, so only direct children match, for example
            ' "Acceleration"; when there are several, SelectSingleNode takes the first.
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Advanced element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' When the check fails, nothing is written, not even empty Advanced tags.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Advanced>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            ' For example, an acceleration whose text is "2.5" becomes
            ' <Acceleration>2.5</Acceleration>, and an empty text becomes <Acceleration/>.
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                ' The items use Write, not WriteLine, so they all end up on one line between the
                ' opening and closing Advanced tags.
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Advanced>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        ' The item itself is the sender, so listeners further up can tell which value changed.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
