Namespace TransytResults
''' <summary>
''' How VISSIM is run from the program (period, resolution, speed, seeds, visualisation) and the
''' VISSIM result files read back after a run.
''' </summary>
Public Class RunSettings
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As LinkSourceNode
    Public ReadOnly Property Parent As LinkSourceNode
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
    Public ReadOnly Property TimePeriod As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Resolution As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Speed As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Seeds As Framework.DataModel.Types.MetaCSV
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Visualisation As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VResults As ErrorResultsContainer

    Public Sub New(ByVal parentIn As LinkSourceNode)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "RunSettings" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkSourceNode, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("RunSettings")
        _TimePeriod = New DataTypes.IntNode(Me, "TimePeriod")
        _Resolution = New DataTypes.IntNode(Me, "Resolution")
        _Speed = New DataTypes.IntNode(Me, "Speed")
        _Seeds = New Framework.DataModel.Types.MetaCSV(Me, "Seeds")
        _Visualisation = New DataTypes.BoolDataItem(Me, "Visualisation")
        _VResults = New ErrorResultsContainer(Me, SetDefaults)
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TimePeriod)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Resolution)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Speed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Seeds)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Visualisation)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkSourceNode, ByVal itemToClone As RunSettings)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _TimePeriod = New DataTypes.IntNode(Me, itemToClone._TimePeriod.Schema)
        _Resolution = New DataTypes.IntNode(Me, itemToClone._Resolution.Schema)
        _Speed = New DataTypes.IntNode(Me, itemToClone._Speed.Schema)
        _Seeds = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Seeds.Schema)
        _Visualisation = New DataTypes.BoolDataItem(Me, itemToClone._Visualisation.Schema)
        _VResults = New ErrorResultsContainer(Me, itemToClone._VResults)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_TimePeriod, _Resolution, _Speed, _Seeds, _Visualisation}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"TimePeriod", "Resolution", "Speed", "Seeds", "Visualisation"}
    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_VResults}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"VResults"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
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

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneObject As New RunSettings(DirectCast(parentNode, LinkSourceNode), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a RunSettings, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As RunSettings = DirectCast(dataNode, RunSettings)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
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
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the RunSettings element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<RunSettings>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        writer.WriteLine("</RunSettings>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
