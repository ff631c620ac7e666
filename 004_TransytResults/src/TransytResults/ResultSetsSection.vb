Namespace TransytResults
''' <summary>
''' One result set for each pair of analysis set and demand set, telling whether its results are up
''' to date.
''' </summary>
Public Class ResultSetsSection
    Implements IDisposable, Core.IModelObject, BendContracts.IResultSets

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

    Private WithEvents _ResultSets As Core.DataCollection(Of ResultSet)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property ResultSets As Core.ISortableList(Of ResultSet)
        Get
            Return _ResultSets
        End Get
    End Property
    Private ReadOnly Property ResultSetInterface As Core.ISchemaEnumerable(Of Framework.FrameworkData.IFrameworkResultSet) Implements BendContracts.IResultSets.ResultSet
        Get
            Return _ResultSets
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "ResultSets" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("ResultSets")
        _ResultSets = New Core.DataCollection(Of ResultSet)(Me, "ResultSet")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal itemToClone As ResultSetsSection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _ResultSets = New Core.DataCollection(Of ResultSet)(Me, itemToClone._ResultSets.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As ResultSet In _ResultSets
                childItem.Dispose()
            Next
            ResultSets.Clear()
            _ResultSets = Nothing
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
        Dim cloneObject As New ResultSetsSection(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.TRANSYTDATA), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ResultSetsSection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As ResultSetsSection = DirectCast(dataNode, ResultSetsSection)
        ResultSets.Clear()
        For Each childItem As ResultSet In dataToClone._ResultSets
            _ResultSets.Add(DirectCast(childItem.Merge(Me), ResultSet))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ResultSets.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("ResultSet")
            Dim childItem As New ResultSet(Me, False)
            childItem.WriteXml(childNode)
            _ResultSets.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the ResultSets element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<ResultSets>")
        For Each childItem As ResultSet In _ResultSets
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</ResultSets>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ResultSets.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
