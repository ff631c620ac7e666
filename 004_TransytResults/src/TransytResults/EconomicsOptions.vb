Namespace TransytResults
''' <summary>
''' The money values given to vehicle delay and stops.
''' </summary>
Public Class EconomicsOptions
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As NetworkOptionsSection
    Public ReadOnly Property Parent As NetworkOptionsSection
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
    Public ReadOnly Property VehicleMonetaryValueOfDelay As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianMonetaryValueOfDelay As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VehicleMonetaryValueOfStops As DataTypes.DoubleField

    Public Sub New(ByVal parentIn As NetworkOptionsSection)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Economics" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Economics")
        _VehicleMonetaryValueOfDelay = New DataTypes.DoubleField(Me, "VehicleMonetaryValueOfDelay")
        _PedestrianMonetaryValueOfDelay = New DataTypes.DoubleField(Me, "PedestrianMonetaryValueOfDelay")
        _VehicleMonetaryValueOfStops = New DataTypes.DoubleField(Me, "VehicleMonetaryValueOfStops")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleMonetaryValueOfDelay)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianMonetaryValueOfDelay)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleMonetaryValueOfStops)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal itemToClone As EconomicsOptions)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _VehicleMonetaryValueOfDelay = New DataTypes.DoubleField(Me, itemToClone._VehicleMonetaryValueOfDelay.Schema)
        _PedestrianMonetaryValueOfDelay = New DataTypes.DoubleField(Me, itemToClone._PedestrianMonetaryValueOfDelay.Schema)
        _VehicleMonetaryValueOfStops = New DataTypes.DoubleField(Me, itemToClone._VehicleMonetaryValueOfStops.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_VehicleMonetaryValueOfDelay, _PedestrianMonetaryValueOfDelay, _VehicleMonetaryValueOfStops}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"VehicleMonetaryValueOfDelay", "PedestrianMonetaryValueOfDelay", "VehicleMonetaryValueOfStops"}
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
        Dim cloneObject As New EconomicsOptions(DirectCast(parentNode, NetworkOptionsSection), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a EconomicsOptions, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As EconomicsOptions = DirectCast(dataNode, EconomicsOptions)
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
    ''' Writes the Economics element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Economics>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Economics>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
