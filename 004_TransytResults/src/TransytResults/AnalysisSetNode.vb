Namespace TransytResults
''' <summary>
''' The analysis sets of the data file; CurrentAnalysisSet on the root names the one in use.
''' </summary>
Public Class AnalysisSetNode
    Implements IDisposable, Core.IModelObject, BendContracts.IAnalysisSets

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

    Private WithEvents _AnalysisSets As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.AnalysisSet)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property AnalysisSets As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.AnalysisSet)
        Get
            Return _AnalysisSets
        End Get
    End Property
    Private ReadOnly Property AnalysisSetInterface As Core.ISchemaEnumerable(Of Framework.FrameworkData.IFrameworkAnalysisSet) Implements BendContracts.IAnalysisSets.AnalysisSet
        Get
            Return _AnalysisSets
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "AnalysisSets" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("AnalysisSets")
        _AnalysisSets = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.AnalysisSet)(Me, "AnalysisSet")
        If SetDefaults Then
            _AnalysisSets.Add(New TRANSYTDataModel.TRANSYTData.AnalysisSet(Me, SetDefaults))
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal itemToClone As AnalysisSetNode)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _AnalysisSets = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.AnalysisSet)(Me, itemToClone._AnalysisSets.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.AnalysisSet In _AnalysisSets
                childItem.Dispose()
            Next
            AnalysisSets.Clear()
            _AnalysisSets = Nothing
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
        Dim cloneObject As New AnalysisSetNode(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.TRANSYTDATA), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a AnalysisSetNode, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As AnalysisSetNode = DirectCast(dataNode, AnalysisSetNode)
        AnalysisSets.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.AnalysisSet In dataToClone._AnalysisSets
            _AnalysisSets.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.AnalysisSet))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        AnalysisSets.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("AnalysisSet")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.AnalysisSet(Me, False)
            childItem.WriteXml(childNode)
            _AnalysisSets.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the AnalysisSets element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<AnalysisSets>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.AnalysisSet In _AnalysisSets
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</AnalysisSets>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AnalysisSets.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
