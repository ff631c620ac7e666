Namespace TransytResults
''' <summary>
''' The outputs drawn on a sensitivity graph.
''' </summary>
Public Class GraphOutputs
    Implements IDisposable, Core.IModelObject, BendContracts.IGraphOutputs

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As DataGraph
    Public ReadOnly Property Parent As DataGraph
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

    Private WithEvents _Outputs As Core.DataCollection(Of GraphOutput)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Outputs As Core.ISortableList(Of GraphOutput)
        Get
            Return _Outputs
        End Get
    End Property
    Private ReadOnly Property OutputInterface As Core.ISchemaEnumerable(Of BendContracts.IGraphOutput) Implements BendContracts.IGraphOutputs.Output
        Get
            Return _Outputs
        End Get
    End Property

    Public Sub New(ByVal parentIn As DataGraph)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Outputs" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As DataGraph, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Outputs")
        _Outputs = New Core.DataCollection(Of GraphOutput)(Me, "Output")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As DataGraph, ByVal itemToClone As GraphOutputs)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Outputs = New Core.DataCollection(Of GraphOutput)(Me, itemToClone._Outputs.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As GraphOutput In _Outputs
                childItem.Dispose()
            Next
            Outputs.Clear()
            _Outputs = Nothing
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
        Dim cloneObject As New GraphOutputs(DirectCast(parentNode, DataGraph), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a GraphOutputs, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As GraphOutputs = DirectCast(dataNode, GraphOutputs)
        Outputs.Clear()
        For Each childItem As GraphOutput In dataToClone._Outputs
            _Outputs.Add(DirectCast(childItem.Merge(Me), GraphOutput))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Outputs.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Output")
            Dim childItem As New GraphOutput(Me, False)
            childItem.WriteXml(childNode)
            _Outputs.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Outputs element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Outputs>")
        For Each childItem As GraphOutput In _Outputs
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Outputs>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Outputs.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
