Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' The traffic network of a data file: options, collections, controller streams, traffic nodes,
''' arms, links, crossings, priority junctions, matrices, results per time segment and the audit
''' trail. Besides the usual load, save, copy and change relaying it answers the lookups by ID that
''' the rest of the program uses.
''' </summary>
Public Class Network
    Implements IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As TRANSYTDATA
    Public ReadOnly Property Parent As TRANSYTDATA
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
    Public ReadOnly Property NetworkOptions As TransytResults.NetworkOptionsSection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Collections As TransytResults.NetworkCollections
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ControllerStreams As TransytResults.ControllerStreamContainer
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficNodes As TransytResults.TrafficNodeCopier
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Arms As TransytResults.Approach
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Links As TransytResults.LinkCollection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianCrossings As TransytResults.NetworkPedestrianCrossings
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianCrossingConnectors As TransytResults.CrossingContainer
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Priority As TransytResults.JunctionBase
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ODMatrices As TransytResults.NetworkOdMatrices
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AssignmentMatrices As TransytResults.NetworkAssignmentMatrices
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AuditTrail As TransytResults.NetworkAuditTrail
    Private WithEvents _NetworkResultss As Core.TimeSegmentCollection(Of NetworkResults)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property NetworkResultss As Core.ITimeSegmentList(Of NetworkResults)
        Get
            Return _NetworkResultss
        End Get
    End Property
    ' The network results of the other pairs of sets, as a stream's are kept.
    Private WithEvents _ResultSetDataGroup As DataTypes.ResultSetField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ResultSetDataGroup As DataTypes.ResultSetField
        Get
            Return _ResultSetDataGroup
        End Get
    End Property

    Public Sub New(ByVal parentIn As TRANSYTDATA)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "TRANSYTNetwork" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDATA, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("TRANSYTNetwork")
        _NetworkOptions = New TransytResults.NetworkOptionsSection(Me, SetDefaults)
        _Collections = New TransytResults.NetworkCollections(Me, SetDefaults)
        _ControllerStreams = New TransytResults.ControllerStreamContainer(Me, SetDefaults)
        _TrafficNodes = New TransytResults.TrafficNodeCopier(Me, SetDefaults)
        _Arms = New TransytResults.Approach(Me, SetDefaults)
        _Links = New TransytResults.LinkCollection(Me, SetDefaults)
        _PedestrianCrossings = New TransytResults.NetworkPedestrianCrossings(Me, SetDefaults)
        _PedestrianCrossingConnectors = New TransytResults.CrossingContainer(Me, SetDefaults)
        _Priority = New TransytResults.JunctionBase(Me, SetDefaults)
        _ODMatrices = New TransytResults.NetworkOdMatrices(Me, SetDefaults)
        _AssignmentMatrices = New TransytResults.NetworkAssignmentMatrices(Me, SetDefaults)
        _AuditTrail = New TransytResults.NetworkAuditTrail(Me, SetDefaults)
        _NetworkResultss = New Core.TimeSegmentCollection(Of NetworkResults)(Me, "NetworkResults")
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, "ResultSetDataGroup")
        ' With defaults the network holds one results entry, as its streams and links do.
        If SetDefaults Then
            _NetworkResultss.Add(New NetworkResults(Me, SetDefaults))
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDATA, ByVal itemToClone As Network)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _NetworkOptions = New TransytResults.NetworkOptionsSection(Me, itemToClone._NetworkOptions)
        _Collections = New TransytResults.NetworkCollections(Me, itemToClone._Collections)
        _ControllerStreams = New TransytResults.ControllerStreamContainer(Me, itemToClone._ControllerStreams)
        _TrafficNodes = New TransytResults.TrafficNodeCopier(Me, itemToClone._TrafficNodes)
        _Arms = New TransytResults.Approach(Me, itemToClone._Arms)
        _Links = New TransytResults.LinkCollection(Me, itemToClone._Links)
        _PedestrianCrossings = New TransytResults.NetworkPedestrianCrossings(Me, itemToClone._PedestrianCrossings)
        _PedestrianCrossingConnectors = New TransytResults.CrossingContainer(Me, itemToClone._PedestrianCrossingConnectors)
        _Priority = New TransytResults.JunctionBase(Me, itemToClone._Priority)
        _ODMatrices = New TransytResults.NetworkOdMatrices(Me, itemToClone._ODMatrices)
        _AssignmentMatrices = New TransytResults.NetworkAssignmentMatrices(Me, itemToClone._AssignmentMatrices)
        _AuditTrail = New TransytResults.NetworkAuditTrail(Me, itemToClone._AuditTrail)
        _NetworkResultss = New Core.TimeSegmentCollection(Of NetworkResults)(Me, itemToClone._NetworkResultss.Schema)
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
        HookChildren()
    End Sub

    ''' <summary>The child sections, in the order of NodeNames.</summary>
    Private Function Nodes() As Core.IModelObject()
        Return New Core.IModelObject() {_NetworkOptions, _Collections, _ControllerStreams, _TrafficNodes, _Arms, _Links, _PedestrianCrossings, _PedestrianCrossingConnectors, _Priority, _ODMatrices, _AssignmentMatrices, _AuditTrail}
    End Function
    Private Shared ReadOnly NodeNames As String() = {"NetworkOptions", "Collections", "ControllerStreams", "TrafficNodes", "Arms", "Links", "PedestrianCrossings", "PedestrianCrossingConnectors", "Priority", "ODMatrices", "AssignmentMatrices", "AuditTrail"}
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
            For Each childItem As NetworkResults In _NetworkResultss
                childItem.Dispose()
            Next
            NetworkResultss.Clear()
            _NetworkResultss = Nothing
            _ResultSetDataGroup.Dispose()
            _ResultSetDataGroup = Nothing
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
        Dim cloneObject As New Network(DirectCast(parentNode, TRANSYTDATA), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a Network, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As Network = DirectCast(dataNode, Network)
        Dim theirNodes = dataToClone.Nodes()
        Dim myNodes = Nodes()
        For index As Integer = 0 To myNodes.Length - 1
            myNodes(index).AddChild(theirNodes(index))
        Next
        NetworkResultss.Clear()
        For Each childItem As NetworkResults In dataToClone._NetworkResultss
            _NetworkResultss.Add(DirectCast(childItem.Merge(Me), NetworkResults))
        Next
        _ResultSetDataGroup.AddChild(dataToClone._ResultSetDataGroup)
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
        NetworkResultss.Clear()
        For Each childNode As System.Xml.XmlNode In sourceNode.SelectNodes("NetworkResults")
            Dim childItem As New NetworkResults(Me, False)
            childItem.WriteXml(childNode)
            _NetworkResultss.Add(childItem)
        Next
        xmlNode = sourceNode.SelectSingleNode("ResultSetDataGroup")
        If xmlNode IsNot Nothing Then _ResultSetDataGroup.ReadXml(xmlNode)
    End Sub
    ''' <summary>
    ''' Writes the TRANSYTNetwork element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.WriteLine("<TRANSYTNetwork>")
        For Each child In Nodes()
            child.WriteText(writer)
        Next
        For Each childItem As NetworkResults In _NetworkResultss
            childItem.WriteText(writer)
        Next
        Dim text As String = _ResultSetDataGroup.GetXmlText()
        If text = "" Then
            writer.Write("<ResultSetDataGroup/>")
        Else
            writer.Write("<ResultSetDataGroup>" & text & "</ResultSetDataGroup>")
        End If
        writer.WriteLine("</TRANSYTNetwork>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _NetworkResultss.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>The controller stream with this ID, or Nothing.</summary>
    Public Function GetControllerStream(ByVal id As String) As ControllerStream
        Return ControllerStreams.ControllerStreams(id)
    End Function

    ''' <summary>The link with this ID, or Nothing.</summary>
    Public Function FindLink(ByVal id As String) As Link
        Return Links.Links(id)
    End Function

    ''' <summary>The traffic node with this ID, or Nothing.</summary>
    Public Function GetTrafficNode(ByVal id As String) As TrafficNode
        Return TrafficNodes.TrafficNodes(id)
    End Function

    ''' <summary>The traffic stream named by arm and stream ID, or Nothing when either is missing.</summary>
    Public Function FindTrafficStream(ByVal id As App.TransytHelpers.ArmTrafficStreamId) As TrafficStream
        Dim arm As Arm = Arms.Arms(id.Arm)
        If arm Is Nothing Then Return Nothing
        Return arm.TrafficStreams.TrafficStreams(id.TrafficStream)
    End Function

    ''' <summary>The traffic stream with an "arm/stream" ID, or Nothing.</summary>
    Public Function FindTrafficStream(ByVal id As String) As TrafficStream
        Return FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(id))
    End Function

    ''' <summary>The crossing named by the pedestrian part of the ID, or Nothing.</summary>
    Public Function FindPedestrianCrossing(ByVal id As App.TransytHelpers.PedestrianSideId) As PedestrianCrossing
        Return PedestrianCrossings.PedestrianCrossings(id.PedestrianId)
    End Function

    ''' <summary>The crossing side named by the pedestrian and side parts of the ID, or Nothing when either is missing.</summary>
    Public Function FindPedestrianCrossingSide(ByVal id As App.TransytHelpers.PedestrianSideId) As Side
        Dim crossing As PedestrianCrossing = FindPedestrianCrossing(id)
        If crossing Is Nothing Then Return Nothing
        Return crossing.Sides.FirstOrDefault(Function(side) side.UniqueID.Value = id.SideId)
    End Function

    Public Function GetAllArms() As List(Of Arm)
        Return Arms.Arms.ToList()
    End Function

    ''' <summary>Every traffic stream of every arm, in arm order.</summary>
    Public Function GetAllTrafficStreams() As List(Of TrafficStream)
        Return (From arm In Arms.Arms, stream In arm.TrafficStreams.TrafficStreams Select stream).ToList()
    End Function

    ''' <summary>The links controlled by the controller stream with this ID.</summary>
    Public Function GetLinksFromControllerStreamID(ByVal controllerStreamId As String) As List(Of Link)
        Return Links.Links.Where(Function(link) link.Signals.ControllerStream.Value = controllerStreamId).ToList()
    End Function

    ''' <summary>The traffic streams controlled by the controller stream with this ID.</summary>
    Public Function GetTrafficStreams(ByVal controllerStreamId As String) As List(Of TrafficStream)
        Return GetAllTrafficStreams().Where(Function(stream) stream.Signals.ControllerStream.Value = controllerStreamId).ToList()
    End Function

    ''' <summary>The crossings controlled by the controller stream with this ID.</summary>
    Public Function GetPedestrianCrossings(ByVal controllerStreamId As String) As List(Of PedestrianCrossing)
        Return PedestrianCrossings.PedestrianCrossings.Where(Function(crossing) crossing.Signals.ControllerStream.Value = controllerStreamId).ToList()
    End Function

    ''' <summary>The links of this controller stream whose first or enabled second phase is phaseId.</summary>
    Public Function GetLinksForPhase(ByVal controllerStreamId As String, ByVal phaseId As String) As List(Of Link)
        Return GetLinksFromControllerStreamID(controllerStreamId).Where(Function(link) link.Signals.Phase.Value = phaseId OrElse (link.Signals.Phase2Enabled.Value AndAlso link.Signals.Phase2.Value = phaseId)).ToList()
    End Function

    ''' <summary>The traffic streams of this controller stream whose first or enabled second phase is phaseId.</summary>
    Public Function GetTrafficStreamsForPhase(ByVal controllerStreamId As String, ByVal phaseId As String) As List(Of TrafficStream)
        Return GetTrafficStreams(controllerStreamId).Where(Function(stream) stream.Signals.Phase.Value = phaseId OrElse (stream.Signals.Phase2Enabled.Value AndAlso stream.Signals.Phase2.Value = phaseId)).ToList()
    End Function

    ''' <summary>Every link whose name is the SCOOT ID; one SCOOT ID can name several links.</summary>
    Public Function GetAllTransytLinksForSCOOTId(ByVal scootId As String) As List(Of Link)
        Return Links.Links.Where(Function(link) link.Name.Value = scootId).ToList()
    End Function

    ''' <summary>The link whose ID is the given text, or Nothing.</summary>
    Public Function GetTransytLinkFromIdString(ByVal idText As String) As Link
        Return FindLink(idText)
    End Function
End Class
End Namespace
