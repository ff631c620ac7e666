Namespace TransytResults
''' <summary>
''' The VISSIM network performance result file: its name, whether it was found, and the result items
''' read from it.
''' </summary>
Public Class VissimNetworkResults
    Implements IDisposable, Core.IModelObject, IResultsFile

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As ErrorResultsContainer
    Public ReadOnly Property Parent As ErrorResultsContainer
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
    Public ReadOnly Property ResultsFilename As Framework.DataModel.Types.MetaString Implements IResultsFile.ResultsFilename
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FilePresent As DataTypes.BoolDataItem Implements IResultsFile.FilePresent
    Private WithEvents _ResultItems As Core.DataCollection(Of VissimNetworkResultItem)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property ResultItems As Core.ISortableList(Of VissimNetworkResultItem)
        Get
            Return _ResultItems
        End Get
    End Property
    Private ReadOnly Property ResultItemInterface As Core.ISchemaEnumerable(Of IResultItem) Implements IResultsFile.ResultItem
        Get
            Return _ResultItems
        End Get
    End Property

    Public Sub New(ByVal parentIn As ErrorResultsContainer)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "VNetworkResults" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As ErrorResultsContainer, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("VNetworkResults")
        _ResultsFilename = New Framework.DataModel.Types.MetaString(Me, "ResultsFilename")
        _FilePresent = New DataTypes.BoolDataItem(Me, "FilePresent")
        _ResultItems = New Core.DataCollection(Of VissimNetworkResultItem)(Me, "ResultItem")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ResultsFilename)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FilePresent)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As ErrorResultsContainer, ByVal itemToClone As VissimNetworkResults)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _ResultsFilename = New Framework.DataModel.Types.MetaString(Me, itemToClone._ResultsFilename.Schema)
        _FilePresent = New DataTypes.BoolDataItem(Me, itemToClone._FilePresent.Schema)
        _ResultItems = New Core.DataCollection(Of VissimNetworkResultItem)(Me, itemToClone._ResultItems.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_ResultsFilename, _FilePresent}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"ResultsFilename", "FilePresent"}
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
            For Each childItem As VissimNetworkResultItem In _ResultItems
                childItem.Dispose()
            Next
            ResultItems.Clear()
            _ResultItems = Nothing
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
        Dim cloneObject As New VissimNetworkResults(DirectCast(parentNode, ErrorResultsContainer), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a VissimNetworkResults, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As VissimNetworkResults = DirectCast(dataNode, VissimNetworkResults)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
        ResultItems.Clear()
        For Each childItem As VissimNetworkResultItem In dataToClone._ResultItems
            _ResultItems.Add(DirectCast(childItem.Merge(Me), VissimNetworkResultItem))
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
        ResultItems.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("ResultItem")
            Dim childItem As New VissimNetworkResultItem(Me, False)
            childItem.WriteXml(childNode)
            _ResultItems.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the VNetworkResults element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<VNetworkResults>")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        For Each childItem As VissimNetworkResultItem In _ResultItems
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</VNetworkResults>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ResultItems.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
