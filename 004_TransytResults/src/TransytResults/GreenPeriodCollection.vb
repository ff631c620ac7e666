Namespace TransytResults
''' <summary>
''' The green periods of one signal phase, in file order.
''' </summary>
Public Class GreenPeriodCollection
    Implements IDisposable, Core.IModelObject, BendContracts.IGreenPeriods

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDataModel.TRANSYTData.SignalPhase
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.SignalPhase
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

    Private WithEvents _GreenPeriods As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.GreenPeriod)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property GreenPeriods As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.GreenPeriod)
        Get
            Return _GreenPeriods
        End Get
    End Property
    Private ReadOnly Property GreenPeriodInterface As Core.ISchemaEnumerable(Of BendContracts.IGreenPeriod) Implements BendContracts.IGreenPeriods.GreenPeriod
        Get
            Return _GreenPeriods
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SignalPhase)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "GreenPeriods" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SignalPhase, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("GreenPeriods")
        _GreenPeriods = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.GreenPeriod)(Me, "GreenPeriod")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SignalPhase, ByVal itemToClone As GreenPeriodCollection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _GreenPeriods = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.GreenPeriod)(Me, itemToClone._GreenPeriods.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.GreenPeriod In _GreenPeriods
                childItem.Dispose()
            Next
            GreenPeriods.Clear()
            _GreenPeriods = Nothing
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
        Dim cloneObject As New GreenPeriodCollection(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.SignalPhase), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a GreenPeriodCollection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As GreenPeriodCollection = DirectCast(dataNode, GreenPeriodCollection)
        GreenPeriods.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.GreenPeriod In dataToClone._GreenPeriods
            _GreenPeriods.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.GreenPeriod))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        GreenPeriods.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("GreenPeriod")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.GreenPeriod(Me, False)
            childItem.WriteXml(childNode)
            _GreenPeriods.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the GreenPeriods element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<GreenPeriods>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.GreenPeriod In _GreenPeriods
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</GreenPeriods>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _GreenPeriods.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
