Namespace TransytResults
''' <summary>
''' The cyclic flow profile graphs to report, in order.
''' </summary>
Public Class CfpGraphCollection
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As ReportingOptions
    Public ReadOnly Property Parent As ReportingOptions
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

    Private WithEvents _CFPGraphs As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.CFPGraph)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property CFPGraphs As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.CFPGraph)
        Get
            Return _CFPGraphs
        End Get
    End Property

    Public Sub New(ByVal parentIn As ReportingOptions)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "CFPGraphs" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportingOptions, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("CFPGraphs")
        _CFPGraphs = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.CFPGraph)(Me, "CFPGraph")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportingOptions, ByVal itemToClone As CfpGraphCollection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _CFPGraphs = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.CFPGraph)(Me, itemToClone._CFPGraphs.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.CFPGraph In _CFPGraphs
                childItem.Dispose()
            Next
            CFPGraphs.Clear()
            _CFPGraphs = Nothing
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
        Dim cloneObject As New CfpGraphCollection(DirectCast(parentNode, ReportingOptions), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a CfpGraphCollection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As CfpGraphCollection = DirectCast(dataNode, CfpGraphCollection)
        CFPGraphs.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.CFPGraph In dataToClone._CFPGraphs
            _CFPGraphs.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.CFPGraph))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        CFPGraphs.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("CFPGraph")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.CFPGraph(Me, False)
            childItem.WriteXml(childNode)
            _CFPGraphs.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the CFPGraphs element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<CFPGraphs>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.CFPGraph In _CFPGraphs
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</CFPGraphs>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _CFPGraphs.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>The graph whose Index is graphIndex, or Nothing.</summary>
    Public Function GetGraph(ByVal graphIndex As Integer) As TRANSYTDataModel.TRANSYTData.CFPGraph
        Return CFPGraphs.FirstOrDefault(Function(graph) DirectCast(graph, Framework.DataModel.IHasIndex).Index.Value = graphIndex)
    End Function
End Class
End Namespace
