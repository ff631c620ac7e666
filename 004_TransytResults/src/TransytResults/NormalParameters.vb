Namespace TransytResults
''' <summary>
''' The advanced parameters of normal traffic: its platoon dispersal and the traffic types it is
''' made of.
''' </summary>
Public Class NormalParameters
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As AdvancedParameters
    Public ReadOnly Property Parent As AdvancedParameters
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
    Public ReadOnly Property DispersalType As DispersionSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DispersalCoefficient As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TravelTimeCoefficient As DataTypes.IntNode
    Private WithEvents _TrafficTypes As Core.DataCollection(Of TrafficTypeItem)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property TrafficTypes As Core.ISortableList(Of TrafficTypeItem)
        Get
            Return _TrafficTypes
        End Get
    End Property

    Public Sub New(ByVal parentIn As AdvancedParameters)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "NormalParameters" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As AdvancedParameters, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("NormalParameters")
        _DispersalType = New DispersionSetting(Me, "DispersalType")
        _DispersalCoefficient = New DataTypes.IntNode(Me, "DispersalCoefficient")
        _TravelTimeCoefficient = New DataTypes.IntNode(Me, "TravelTimeCoefficient")
        _TrafficTypes = New Core.DataCollection(Of TrafficTypeItem)(Me, "TrafficType")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersalType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersalCoefficient)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TravelTimeCoefficient)
            _TrafficTypes.Add(New TrafficTypeItem(Me, SetDefaults))
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As AdvancedParameters, ByVal itemToClone As NormalParameters)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _DispersalType = New DispersionSetting(Me, itemToClone._DispersalType.Schema)
        _DispersalCoefficient = New DataTypes.IntNode(Me, itemToClone._DispersalCoefficient.Schema)
        _TravelTimeCoefficient = New DataTypes.IntNode(Me, itemToClone._TravelTimeCoefficient.Schema)
        _TrafficTypes = New Core.DataCollection(Of TrafficTypeItem)(Me, itemToClone._TrafficTypes.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_DispersalType, _DispersalCoefficient, _TravelTimeCoefficient}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"DispersalType", "DispersalCoefficient", "TravelTimeCoefficient"}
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
            For Each childItem As TrafficTypeItem In _TrafficTypes
                childItem.Dispose()
            Next
            TrafficTypes.Clear()
            _TrafficTypes = Nothing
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
        Dim cloneObject As New NormalParameters(DirectCast(parentNode, AdvancedParameters), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a NormalParameters, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As NormalParameters = DirectCast(dataNode, NormalParameters)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        TrafficTypes.Clear()
        For Each childItem As TrafficTypeItem In dataToClone._TrafficTypes
            _TrafficTypes.Add(DirectCast(childItem.Merge(Me), TrafficTypeItem))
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
        TrafficTypes.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("TrafficType")
            Dim childItem As New TrafficTypeItem(Me, False)
            childItem.WriteXml(childNode)
            _TrafficTypes.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the NormalParameters element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<NormalParameters>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        For Each childItem As TrafficTypeItem In _TrafficTypes
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</NormalParameters>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _TrafficTypes.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
