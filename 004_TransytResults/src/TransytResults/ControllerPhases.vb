Namespace TransytResults
''' <summary>
''' The signal phases of one controller stream, indexed by unique ID.
''' </summary>
Public Class ControllerPhases
    Implements IDisposable, Core.IModelObject, BendContracts.IPhases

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

    Private WithEvents _Phases As Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.SignalPhase)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Phases As Core.IUniqueIndexed(Of TRANSYTDataModel.TRANSYTData.SignalPhase)
        Get
            Return _Phases
        End Get
    End Property
    Private ReadOnly Property PhaseInterface As Core.ISchemaEnumerable(Of BendContracts.IPhase) Implements BendContracts.IPhases.Phase
        Get
            Return _Phases
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Phases" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Phases")
        _Phases = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.SignalPhase)(Me, "Phase")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal itemToClone As ControllerPhases)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Phases = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.SignalPhase)(Me, itemToClone._Phases.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.SignalPhase In _Phases
                childItem.Dispose()
            Next
            Phases.Clear()
            _Phases = Nothing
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
        Dim cloneObject As New ControllerPhases(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.ControllerStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ControllerPhases, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As ControllerPhases = DirectCast(dataNode, ControllerPhases)
        Phases.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.SignalPhase In dataToClone._Phases
            _Phases.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.SignalPhase))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Phases.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Phase")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.SignalPhase(Me, False)
            childItem.WriteXml(childNode)
            _Phases.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Phases element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Phases>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.SignalPhase In _Phases
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Phases>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Phases.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
