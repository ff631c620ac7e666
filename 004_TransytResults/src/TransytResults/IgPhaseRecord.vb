Namespace TransytResults
''' <summary>
''' The intergreen matrix of one controller stream: one element per pair of phases.
''' </summary>
Public Class IgPhaseRecord
    Implements IDisposable, Core.IModelObject, BendContracts.IIntergreenMatrix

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

    Private WithEvents _IGelements As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.IGelement)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property IGelements As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.IGelement)
        Get
            Return _IGelements
        End Get
    End Property
    Private ReadOnly Property IGelementInterface As Core.ISchemaEnumerable(Of BendContracts.IIntergreen) Implements BendContracts.IIntergreenMatrix.IGelement
        Get
            Return _IGelements
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "IntergreenMatrix" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("IntergreenMatrix")
        _IGelements = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.IGelement)(Me, "IGelement")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal itemToClone As IgPhaseRecord)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _IGelements = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.IGelement)(Me, itemToClone._IGelements.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.IGelement In _IGelements
                childItem.Dispose()
            Next
            IGelements.Clear()
            _IGelements = Nothing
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
        Dim cloneObject As New IgPhaseRecord(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.ControllerStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a IgPhaseRecord, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As IgPhaseRecord = DirectCast(dataNode, IgPhaseRecord)
        IGelements.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.IGelement In dataToClone._IGelements
            _IGelements.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.IGelement))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        IGelements.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("IGelement")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.IGelement(Me, False)
            childItem.WriteXml(childNode)
            _IGelements.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the IntergreenMatrix element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<IntergreenMatrix>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.IGelement In _IGelements
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</IntergreenMatrix>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _IGelements.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>The intergreen element from one phase to another, or Nothing.</summary>
    Public Function FromToElement(ByVal fromPhaseId As String, ByVal toPhaseId As String) As TRANSYTDataModel.TRANSYTData.IGelement
        Return IGelements.FirstOrDefault(Function(element) element.FromPhase.Value = fromPhaseId AndAlso element.ToPhase.Value = toPhaseId)
    End Function
End Class
End Namespace
