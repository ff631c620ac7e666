Namespace TransytResults
''' <summary>
''' The sensitivity graphs of the data file.
''' </summary>
Public Class GraphsSection
    Implements IDisposable, Core.IModelObject, BendContracts.IGraphs

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDataModel.TRANSYTData.TRANSYTDATA
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.TRANSYTDATA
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

    Private WithEvents _Graphs As Core.DataCollection(Of DataGraph)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Graphs As Core.ISortableList(Of DataGraph)
        Get
            Return _Graphs
        End Get
    End Property
    Private ReadOnly Property GraphInterface As Core.ISchemaEnumerable(Of BendContracts.IGraph) Implements BendContracts.IGraphs.Graph
        Get
            Return _Graphs
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Graphs" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Graphs")
        _Graphs = New Core.DataCollection(Of DataGraph)(Me, "Graph")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal itemToClone As GraphsSection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Graphs = New Core.DataCollection(Of DataGraph)(Me, itemToClone._Graphs.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As DataGraph In _Graphs
                childItem.Dispose()
            Next
            Graphs.Clear()
            _Graphs = Nothing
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
        Dim cloneObject As New GraphsSection(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.TRANSYTDATA), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a GraphsSection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As GraphsSection = DirectCast(dataNode, GraphsSection)
        Graphs.Clear()
        For Each childItem As DataGraph In dataToClone._Graphs
            _Graphs.Add(DirectCast(childItem.Merge(Me), DataGraph))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Graphs.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Graph")
            Dim childItem As New DataGraph(Me, False)
            childItem.WriteXml(childNode)
            _Graphs.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Graphs element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Graphs>")
        For Each childItem As DataGraph In _Graphs
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Graphs>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Graphs.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
