Namespace TransytResults
''' <summary>
''' The phase delays of one controller stream, in file order.
''' </summary>
Public Class PhaseDelayCollection
    Implements IDisposable, Core.IModelObject, BendContracts.IDelays

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDataModel.TRANSYTData.ControllerStream
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.ControllerStream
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

    Private WithEvents _Delays As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Delays As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)
        Get
            Return _Delays
        End Get
    End Property
    Private ReadOnly Property DelayInterface As Core.ISchemaEnumerable(Of BendContracts.IDelay) Implements BendContracts.IDelays.Delay
        Get
            Return _Delays
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Delays" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Delays")
        _Delays = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)(Me, "Delay")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal itemToClone As PhaseDelayCollection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Delays = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)(Me, itemToClone._Delays.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.PhaseDelay In _Delays
                childItem.Dispose()
            Next
            Delays.Clear()
            _Delays = Nothing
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
        Dim cloneObject As New PhaseDelayCollection(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.ControllerStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a PhaseDelayCollection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As PhaseDelayCollection = DirectCast(dataNode, PhaseDelayCollection)
        Delays.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.PhaseDelay In dataToClone._Delays
            _Delays.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.PhaseDelay))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Delays.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Delay")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.PhaseDelay(Me, False)
            childItem.WriteXml(childNode)
            _Delays.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Delays element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Delays>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.PhaseDelay In _Delays
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Delays>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Delays.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
