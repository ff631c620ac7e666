Namespace TransytResults
''' <summary>
''' The AIMSUN delay results that a run reads back, as named result items with multipliers.
''' </summary>
Public Class AimsunDelayResults
    Implements IDisposable, Core.IModelObject, IResultItemCollection

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As ResultsSection
    Public ReadOnly Property Parent As ResultsSection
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

    Private WithEvents _ResultItems As Core.DataCollection(Of AimsunDelayResultItem)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property ResultItems As Core.ISortableList(Of AimsunDelayResultItem)
        Get
            Return _ResultItems
        End Get
    End Property
    Private ReadOnly Property ResultItemInterface As Core.ISchemaEnumerable(Of IResultItemBasic) Implements IResultItemCollection.ResultItem
        Get
            Return _ResultItems
        End Get
    End Property

    Public Sub New(ByVal parentIn As ResultsSection)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "ADelayResults" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As ResultsSection, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("ADelayResults")
        _ResultItems = New Core.DataCollection(Of AimsunDelayResultItem)(Me, "ResultItem")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As ResultsSection, ByVal itemToClone As AimsunDelayResults)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _ResultItems = New Core.DataCollection(Of AimsunDelayResultItem)(Me, itemToClone._ResultItems.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As AimsunDelayResultItem In _ResultItems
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
        Dim cloneObject As New AimsunDelayResults(DirectCast(parentNode, ResultsSection), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a AimsunDelayResults, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As AimsunDelayResults = DirectCast(dataNode, AimsunDelayResults)
        ResultItems.Clear()
        For Each childItem As AimsunDelayResultItem In dataToClone._ResultItems
            _ResultItems.Add(DirectCast(childItem.Merge(Me), AimsunDelayResultItem))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ResultItems.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("ResultItem")
            Dim childItem As New AimsunDelayResultItem(Me, False)
            childItem.WriteXml(childNode)
            _ResultItems.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the ADelayResults element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<ADelayResults>")
        For Each childItem As AimsunDelayResultItem In _ResultItems
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</ADelayResults>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ResultItems.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
