Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' The entry settings of a traffic stream: the traffic type, the normal cruise time and speed,
''' the bus and tram free running speeds and the TxC flag of traffic entering it.
''' </summary>
Public Class TrafficStreamSourcesEntry
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TrafficStreamSources
    Public ReadOnly Property Parent As TrafficStreamSources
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
    Public ReadOnly Property SourceTrafficType As TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalCruiseTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalCruiseSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusFreeRunningSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramFreeRunningSpeed As DataTypes.SpeedNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IncludeInTxC As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StationaryTime As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem

    Public Sub New(ByVal parentIn As TrafficStreamSources)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Entry" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStreamSources, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Entry")
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, "SourceTrafficType")
        _NormalCruiseTime = New DataTypes.DoubleField(Me, "NormalCruiseTime")
        _NormalCruiseSpeed = New DataTypes.SpeedNode(Me, "NormalCruiseSpeed")
        _BusFreeRunningSpeed = New DataTypes.SpeedNode(Me, "BusFreeRunningSpeed")
        _TramFreeRunningSpeed = New DataTypes.SpeedNode(Me, "TramFreeRunningSpeed")
        _IncludeInTxC = New DataTypes.BoolDataItem(Me, "IncludeInTxC")
        _StationaryTime = New DataTypes.DoubleField(Me, "StationaryTime")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SourceTrafficType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalCruiseTime)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NormalCruiseSpeed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_BusFreeRunningSpeed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TramFreeRunningSpeed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IncludeInTxC)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StationaryTime)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficStreamSources, ByVal itemToClone As TrafficStreamSourcesEntry)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _SourceTrafficType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType(Me, itemToClone._SourceTrafficType.Schema)
        _NormalCruiseTime = New DataTypes.DoubleField(Me, itemToClone._NormalCruiseTime.Schema)
        _NormalCruiseSpeed = New DataTypes.SpeedNode(Me, itemToClone._NormalCruiseSpeed.Schema)
        _BusFreeRunningSpeed = New DataTypes.SpeedNode(Me, itemToClone._BusFreeRunningSpeed.Schema)
        _TramFreeRunningSpeed = New DataTypes.SpeedNode(Me, itemToClone._TramFreeRunningSpeed.Schema)
        _IncludeInTxC = New DataTypes.BoolDataItem(Me, itemToClone._IncludeInTxC.Schema)
        _StationaryTime = New DataTypes.DoubleField(Me, itemToClone._StationaryTime.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_SourceTrafficType, _NormalCruiseTime, _NormalCruiseSpeed, _BusFreeRunningSpeed, _TramFreeRunningSpeed, _IncludeInTxC, _StationaryTime, _AnalysisSetDataGroup}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"SourceTrafficType", "NormalCruiseTime", "NormalCruiseSpeed", "BusFreeRunningSpeed", "TramFreeRunningSpeed", "IncludeInTxC", "StationaryTime", "AnalysisSetDataGroup"}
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
        Dim cloneObject As New TrafficStreamSourcesEntry(DirectCast(parentNode, TrafficStreamSources), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a TrafficStreamSourcesEntry, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As TrafficStreamSourcesEntry = DirectCast(dataNode, TrafficStreamSourcesEntry)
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
    ''' Writes the Entry element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Entry>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Entry>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
