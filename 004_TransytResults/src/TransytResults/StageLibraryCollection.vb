Namespace TransytResults
''' <summary>
''' The library stages of one controller stream, indexed by unique ID.
''' </summary>
Public Class StageLibraryCollection
    Implements IDisposable, Core.IModelObject, BendContracts.ILibraryStages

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

    Private WithEvents _LibraryStages As Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.LibraryStage)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property LibraryStages As Core.IUniqueIndexed(Of TRANSYTDataModel.TRANSYTData.LibraryStage)
        Get
            Return _LibraryStages
        End Get
    End Property
    Private ReadOnly Property LibraryStageInterface As Core.ISchemaEnumerable(Of BendContracts.ILibraryStage) Implements BendContracts.ILibraryStages.LibraryStage
        Get
            Return _LibraryStages
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "StageLibrary" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("StageLibrary")
        _LibraryStages = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.LibraryStage)(Me, "LibraryStage")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal itemToClone As StageLibraryCollection)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _LibraryStages = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.LibraryStage)(Me, itemToClone._LibraryStages.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.LibraryStage In _LibraryStages
                childItem.Dispose()
            Next
            LibraryStages.Clear()
            _LibraryStages = Nothing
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
        Dim cloneObject As New StageLibraryCollection(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.ControllerStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a StageLibraryCollection, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As StageLibraryCollection = DirectCast(dataNode, StageLibraryCollection)
        LibraryStages.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.LibraryStage In dataToClone._LibraryStages
            _LibraryStages.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.LibraryStage))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        LibraryStages.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("LibraryStage")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.LibraryStage(Me, False)
            childItem.WriteXml(childNode)
            _LibraryStages.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the StageLibrary element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<StageLibrary>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.LibraryStage In _LibraryStages
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</StageLibrary>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _LibraryStages.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
