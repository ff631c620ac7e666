Namespace TransytResults
''' <summary>
''' The locations of an assignment matrix, indexed by unique ID, and where they are drawn.
''' </summary>
Public Class LocationListHolder
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDataModel.TRANSYTData.AssignmentMatrix
    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.AssignmentMatrix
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

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Netcon As NetconItem
    Private WithEvents _Locations As Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Locations As Core.IUniqueIndexed(Of TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation)
        Get
            Return _Locations
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrix)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Locations" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrix, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Locations")
        _Netcon = New NetconItem(Me, SetDefaults)
        _Locations = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation)(Me, "Location")
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrix, ByVal itemToClone As LocationListHolder)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _Netcon = New NetconItem(Me, itemToClone._Netcon)
        _Locations = New Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation)(Me, itemToClone._Locations.Schema)
        HookChildren()
    End Sub

    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_Netcon}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"Netcon"}
    Private Sub HookChildren()
        For Each child In Nodes()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Nodes()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                child.Dispose()
            Next
            For Each childItem As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation In _Locations
                childItem.Dispose()
            Next
            Locations.Clear()
            _Locations = Nothing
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
        Dim cloneObject As New LocationListHolder(DirectCast(parentNode, TRANSYTDataModel.TRANSYTData.AssignmentMatrix), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a LocationListHolder, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As LocationListHolder = DirectCast(dataNode, LocationListHolder)
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
        Next
        Locations.Clear()
        For Each childItem As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation In dataToClone._Locations
            _Locations.Add(DirectCast(childItem.Merge(Me), TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            xmlNode = sourceNode.SelectSingleNode(NodeNames(index))
            If xmlNode IsNot Nothing Then myNodes(index).WriteXml(xmlNode)
        Next
        Locations.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("Location")
            Dim childItem As New TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation(Me, False)
            childItem.WriteXml(childNode)
            _Locations.Add(childItem)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Locations element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<Locations>")
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        For Each childItem As TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation In _Locations
            childItem.WriteText(writer)
        Next
        writer.WriteLine("</Locations>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Locations.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
