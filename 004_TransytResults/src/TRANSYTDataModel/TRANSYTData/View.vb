Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' One saved camera view of the network diagram: where the camera stands, where it looks, and how
''' the view is used in reports.
''' </summary>
Public Class View
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Framework.DataModel.IHasIndex, Framework.FrameworkData.IFrameworkView

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As Views
    Public ReadOnly Property Parent As Views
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
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Framework.FrameworkData.IFrameworkView.Name
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property [Default] As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkView.Default
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseInReports As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkView.UseInReports
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Landscape As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkView.Landscape
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Position As Framework.DataModel.Types.MetaVector Implements Framework.FrameworkData.IFrameworkView.Position
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property LookAt As Framework.DataModel.Types.MetaVector Implements Framework.FrameworkData.IFrameworkView.LookAt
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Camera3D As DataTypes.BoolDataItem Implements Framework.FrameworkData.IFrameworkView.Camera3D

    Public Sub New(ByVal parentIn As Views)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "View" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As Views, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("View")
        _Index = New DataTypes.ResultIntField(Me, "Index")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Default = New DataTypes.BoolDataItem(Me, "Default")
        _UseInReports = New DataTypes.BoolDataItem(Me, "UseInReports")
        _Landscape = New DataTypes.BoolDataItem(Me, "Landscape")
        _Position = New Framework.DataModel.Types.MetaVector(Me, "Position")
        _LookAt = New Framework.DataModel.Types.MetaVector(Me, "LookAt")
        _Camera3D = New DataTypes.BoolDataItem(Me, "Camera3D")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Index)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Default)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseInReports)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Landscape)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LookAt)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Camera3D)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As Views, ByVal itemToClone As View)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Index = New DataTypes.ResultIntField(Me, itemToClone._Index.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Default = New DataTypes.BoolDataItem(Me, itemToClone._Default.Schema)
        _UseInReports = New DataTypes.BoolDataItem(Me, itemToClone._UseInReports.Schema)
        _Landscape = New DataTypes.BoolDataItem(Me, itemToClone._Landscape.Schema)
        _Position = New Framework.DataModel.Types.MetaVector(Me, itemToClone._Position.Schema)
        _LookAt = New Framework.DataModel.Types.MetaVector(Me, itemToClone._LookAt.Schema)
        _Camera3D = New DataTypes.BoolDataItem(Me, itemToClone._Camera3D.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_Index, _Name, _Default, _UseInReports, _Landscape, _Position, _LookAt, _Camera3D}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@Index", "Name", "Default", "UseInReports", "Landscape", "Position", "LookAt", "Camera3D"}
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
        Dim cloneObject As New View(DirectCast(parentNode, Views), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a View, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As View = DirectCast(dataNode, View)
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
    ''' Writes the View element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<View")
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
        writer.WriteLine("</View>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
