Namespace TransytResults
''' <summary>
''' The demand sets of the data file; CurrentDemandSet on the root names the one in use.
''' </summary>
Public Class DemandSetNode
    Implements IDisposable, Core.IModelObject, BendContracts.IDemandSets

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

    Private WithEvents _DemandSets As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.DemandSet)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property DemandSets As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.DemandSet)
        Get
            Return _DemandSets
        End Get
    End Property
    Private ReadOnly Property DemandSetInterface As Core.ISchemaEnumerable(Of Framework.FrameworkData.IFrameworkDemandSet) Implements BendContracts.IDemandSets.DemandSet
        Get
            Return _DemandSets
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "DemandSets" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("DemandSets")
        _DemandSets = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.DemandSet)(Me, "DemandSet")
        If SetDefaults Then
            _DemandSets.Add(New TRANSYTDataModel.TRANSYTData.DemandSet(Me, SetDefaults))
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal itemToClone As DemandSetNode)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _DemandSets = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.DemandSet)(Me, itemToClone._DemandSets.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.DemandSet In _DemandSets
                childItem.Dispose()
            Next
            DemandSets.Clear()
            _DemandSets = Nothing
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
        Dim cloneObject As New DemandSetNode(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.TRANSYTDATA), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a DemandSetNode, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As DemandSetNode = DirectCast(dataNode, DemandSetNode)
        DemandSets.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.DemandSet In dataToClone._DemandSets
            _DemandSets.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.DemandSet))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        DemandSets.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("DemandSet")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.DemandSet(Me, False)
            childItem.WriteXml(childNode)
            _DemandSets.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the DemandSets element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<DemandSets>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.DemandSet In _DemandSets
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</DemandSets>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _DemandSets.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
