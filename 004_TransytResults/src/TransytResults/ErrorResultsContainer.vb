Namespace TransytResults
''' <summary>
''' The VISSIM result files read after a run: network, journey time, error, queue and delay results,
''' each with its result items.
''' </summary>
Public Class ErrorResultsContainer
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As RunSettings
    Public ReadOnly Property Parent As RunSettings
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
    Public ReadOnly Property VNetworkResults As VissimNetworkResults
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VJourneyTimeResults As JourneyTimeResults
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VErrorResults As ErrorResultSet
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VQueueResults As QueueResults
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property VDelayResults As DelayResults

    Public Sub New(ByVal parentIn As RunSettings)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "VResults" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As RunSettings, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("VResults")
        _VNetworkResults = New VissimNetworkResults(Me, SetDefaults)
        _VJourneyTimeResults = New JourneyTimeResults(Me, SetDefaults)
        _VErrorResults = New ErrorResultSet(Me, SetDefaults)
        _VQueueResults = New QueueResults(Me, SetDefaults)
        _VDelayResults = New DelayResults(Me, SetDefaults)
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As RunSettings, ByVal itemToClone As ErrorResultsContainer)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _VNetworkResults = New VissimNetworkResults(Me, itemToClone._VNetworkResults)
        _VJourneyTimeResults = New JourneyTimeResults(Me, itemToClone._VJourneyTimeResults)
        _VErrorResults = New ErrorResultSet(Me, itemToClone._VErrorResults)
        _VQueueResults = New QueueResults(Me, itemToClone._VQueueResults)
        _VDelayResults = New DelayResults(Me, itemToClone._VDelayResults)
        HookChildren()
    End Sub

    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_VNetworkResults, _VJourneyTimeResults, _VErrorResults, _VQueueResults, _VDelayResults}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"VNetworkResults", "VJourneyTimeResults", "VErrorResults", "VQueueResults", "VDelayResults"}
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
        Dim cloneObject As New ErrorResultsContainer(DirectCast(parentNode, RunSettings), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ErrorResultsContainer, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As ErrorResultsContainer = DirectCast(dataNode, ErrorResultsContainer)
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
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
    End Sub
    ''' <summary>
    ''' Writes the VResults element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<VResults>")
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        writer.WriteLine("</VResults>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
