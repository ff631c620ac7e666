Namespace TransytResults
''' <summary>
''' The connectors between pedestrian crossings, keyed by their Index.
''' </summary>
Public Class CrossingContainer
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDataModel.TRANSYTData.Network
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.Network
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

    Private WithEvents _PedestrianCrossingConnectors As Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property PedestrianCrossingConnectors As Core.ISortableList(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)
        Get
            Return _PedestrianCrossingConnectors
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Network)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "PedestrianCrossingConnectors" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Network, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("PedestrianCrossingConnectors")
        _PedestrianCrossingConnectors = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)(Me, "PedestrianCrossingConnector")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.Network, ByVal itemToClone As CrossingContainer)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _PedestrianCrossingConnectors = New Core.DataCollection(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector)(Me, itemToClone._PedestrianCrossingConnectors.Schema)
        HookChildren()
    End Sub

    Private Sub HookChildren()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each childItem As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector In _PedestrianCrossingConnectors
                childItem.Dispose()
            Next
            PedestrianCrossingConnectors.Clear()
            _PedestrianCrossingConnectors = Nothing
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
        Dim cloneObject As New CrossingContainer(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.Network), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a CrossingContainer, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As CrossingContainer = DirectCast(dataNode, CrossingContainer)
        PedestrianCrossingConnectors.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector In dataToClone._PedestrianCrossingConnectors
            _PedestrianCrossingConnectors.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        PedestrianCrossingConnectors.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("PedestrianCrossingConnector")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector(Me, False)
            childItem.WriteXml(childNode)
            _PedestrianCrossingConnectors.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the PedestrianCrossingConnectors element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<PedestrianCrossingConnectors>")
        For Each childItem As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector In _PedestrianCrossingConnectors
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</PedestrianCrossingConnectors>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _PedestrianCrossingConnectors.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
