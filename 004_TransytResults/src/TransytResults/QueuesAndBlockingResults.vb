' Holds one set of queue and blocking results for a parent BusResults, as thirteen named value
' fields whose schemas come from the parent's "QueuesAndBlocking" schema element. Values enter
' through the constructors, through AddChild copying from another instance, or through WriteXml
' reading child nodes of an XML element. WriteText writes them back out as a "QueuesAndBlocking"
' element when the permitted-traffic check passes. Merge pairs the clone constructor with AddChild
' to copy the whole set under a new parent, and every field's change event is forwarded through
' this object's own DataChangedEvent. Dispose releases all fields and the parent link, so it must
' be the last call, since later calls reach Nothing fields.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults

''' <summary>
''' QueuesAndBlockingResults represents the data for the element "QueuesAndBlocking"
''' </summary>
''' <remarks></remarks>
Public Class QueuesAndBlockingResults
    Implements IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking

    ''' <summary>
    ''' Raised by OnDataChanged whenever any of the thirteen fields raises its own change event; the
    ''' sender passed on is the field, not this object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Owning results object; set once by a constructor and cleared to Nothing by Dispose, so
    ''' Parent returns Nothing afterwards.
    ''' </summary>
    Private _Parent As BusResults
    Public ReadOnly Property Parent() As BusResults
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent to the hierarchy interface, widened to IModelObject; being private,
    ''' users of the class itself see only the typed Parent property.
    ''' </summary>
    Private ReadOnly Property ParentInterface() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Schema element for this node; the two main constructors obtain it differently, by name
    ''' lookup under the parent's schema or by sharing the cloned item's schema.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Each field is declared WithEvents so the Handles clause on OnDataChanged subscribes to
    ''' whatever instance is assigned, and unsubscribes from the old one when the field is
    ''' reassigned or set to Nothing.
    ''' </summary>
    Private WithEvents _InitialQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property InitialQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.InitialQueue
        Get
            Return _InitialQueue
        End Get
    End Property
    Private WithEvents _MeanMaxQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property
    Private WithEvents _MaxQueueStorage As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MaxQueueStorage() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxQueueStorage
        Get
            Return _MaxQueueStorage
        End Get
    End Property
    ''' <summary>
    ''' UtilisedStorage, ExcessQueuePenalty and the three wasted-time values are DoubleField rather
    ''' than ScalarNode, so they are built, loaded and written through that type's members.
    ''' </summary>
    Private WithEvents _UtilisedStorage As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property UtilisedStorage() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.UtilisedStorage
        Get
            Return _UtilisedStorage
        End Get
    End Property
    Private WithEvents _AverageLinkExcessQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property AverageLinkExcessQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLinkExcessQueue
        Get
            Return _AverageLinkExcessQueue
        End Get
    End Property
    Private WithEvents _AverageLimitExcessQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property AverageLimitExcessQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLimitExcessQueue
        Get
            Return _AverageLimitExcessQueue
        End Get
    End Property
    Private WithEvents _ExcessQueuePenalty As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property ExcessQueuePenalty() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.ExcessQueuePenalty
        Get
            Return _ExcessQueuePenalty
        End Get
    End Property
    Private WithEvents _MaxEndOfGreenQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MaxEndOfGreenQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfGreenQueue
        Get
            Return _MaxEndOfGreenQueue
        End Get
    End Property
    Private WithEvents _MaxEndOfRedQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MaxEndOfRedQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfRedQueue
        Get
            Return _MaxEndOfRedQueue
        End Get
    End Property
    Private WithEvents _WastedTimeStarvation As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property WastedTimeStarvation() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeStarvation
        Get
            Return _WastedTimeStarvation
        End Get
    End Property
    Private WithEvents _WastedTimeBlockingBack As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property WastedTimeBlockingBack() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeBlockingBack
        Get
            Return _WastedTimeBlockingBack
        End Get
    End Property
    Private WithEvents _WastedTimeTotal As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property WastedTimeTotal() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeTotal
        Get
            Return _WastedTimeTotal
        End Get
    End Property
    ''' <summary>
    ''' The only BoolDataItem here; it is read with ReadXml and written with WriteXml instead of the
    ''' LoadFromXml and ToXmlValue used by the other twelve fields.
    ''' </summary>
    Private WithEvents _EstimatedBlocking As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property EstimatedBlocking() As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.EstimatedBlocking
        Get
            Return _EstimatedBlocking
        End Get
    End Property

    ''' <summary>
    ''' Delegates to the two-argument constructor with SetDefaults True, so every field receives its
    ''' InitializeFieldValue default.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults)

        Me.New(parentIn, True)

    End Sub
    Public Sub New(ByVal parentIn As BusResults, ByVal SetDefaults As Boolean)
        MyBase.New()

        _Parent = parentIn
        ' Looks up this node's schema by the fixed name "QueuesAndBlocking" among the parent
        ' schema's children; parentIn must not be Nothing, or a NullReferenceException is raised
        ' here before any field exists.
        _Schema = _Parent.Schema.Children("QueuesAndBlocking")

        ' Each field is created from its element name; these same strings are the tag names
        ' WriteXml looks for and WriteText emits, so renaming one means changing all three places.
        _InitialQueue = New ScalarNode(Me, "InitialQueue")
        _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        _MaxQueueStorage = New ScalarNode(Me, "MaxQueueStorage")
        _UtilisedStorage = New DoubleField(Me, "UtilisedStorage")
        _AverageLinkExcessQueue = New ScalarNode(Me, "AverageLinkExcessQueue")
        _AverageLimitExcessQueue = New ScalarNode(Me, "AverageLimitExcessQueue")
        _ExcessQueuePenalty = New DoubleField(Me, "ExcessQueuePenalty")
        _MaxEndOfGreenQueue = New ScalarNode(Me, "MaxEndOfGreenQueue")
        _MaxEndOfRedQueue = New ScalarNode(Me, "MaxEndOfRedQueue")
        _WastedTimeStarvation = New DoubleField(Me, "WastedTimeStarvation")
        _WastedTimeBlockingBack = New DoubleField(Me, "WastedTimeBlockingBack")
        _WastedTimeTotal = New DoubleField(Me, "WastedTimeTotal")
        _EstimatedBlocking = New BoolDataItem(Me, "EstimatedBlocking")

        ' With SetDefaults False no InitializeFieldValue call is made, so the fields keep whatever
        ' state their own constructors give them.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_InitialQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxQueueStorage)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLinkExcessQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLimitExcessQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessQueuePenalty)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfGreenQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfRedQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeStarvation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeBlockingBack)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeTotal)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EstimatedBlocking)
        End If

    End Sub
    ''' <summary>
    ''' Clone constructor: builds fresh fields from the schemas of ItemToClone's fields but copies
    ''' no values; Merge follows it with AddChild to copy the values. ItemToClone must not be
    ''' Nothing or disposed, because its fields are read here.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults, ByVal ItemToClone As QueuesAndBlockingResults)
        MyBase.New()

        _Parent = parentIn
        ' parentIn is not dereferenced in this constructor, so the schema stays that of the source
        ' item even if the new parent's schema would name a different child.
        _Schema = ItemToClone.Schema

        ' Passing the source field's Schema object, rather than a name, gives each new field the
        ' same schema instance as its counterpart in ItemToClone.
        _InitialQueue = New ScalarNode(Me, ItemToClone._InitialQueue.Schema)
        _MeanMaxQueue = New ScalarNode(Me, ItemToClone._MeanMaxQueue.Schema)
        _MaxQueueStorage = New ScalarNode(Me, ItemToClone._MaxQueueStorage.Schema)
        _UtilisedStorage = New DoubleField(Me, ItemToClone._UtilisedStorage.Schema)
        _AverageLinkExcessQueue = New ScalarNode(Me, ItemToClone._AverageLinkExcessQueue.Schema)
        _AverageLimitExcessQueue = New ScalarNode(Me, ItemToClone._AverageLimitExcessQueue.Schema)
        _ExcessQueuePenalty = New DoubleField(Me, ItemToClone._ExcessQueuePenalty.Schema)
        _MaxEndOfGreenQueue = New ScalarNode(Me, ItemToClone._MaxEndOfGreenQueue.Schema)
        _MaxEndOfRedQueue = New ScalarNode(Me, ItemToClone._MaxEndOfRedQueue.Schema)
        _WastedTimeStarvation = New DoubleField(Me, ItemToClone._WastedTimeStarvation.Schema)
        _WastedTimeBlockingBack = New DoubleField(Me, ItemToClone._WastedTimeBlockingBack.Schema)
        _WastedTimeTotal = New DoubleField(Me, ItemToClone._WastedTimeTotal.Schema)
        _EstimatedBlocking = New BoolDataItem(Me, ItemToClone._EstimatedBlocking.Schema)

    End Sub

    ''' <summary>
    ''' Set by Dispose(Boolean) on its first call; later calls see it and skip the release work.
    ''' </summary>
    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' The guard makes repeated Dispose calls harmless: a second call finds _IsDisposed True
        ' and only sets it True again.
        If Not _IsDisposed Then
            ' Fields are released only when disposing is True; with False just the flag is set and
            ' the fields stay referenced.
            If disposing Then

                _InitialQueue.Dispose()
                ' Setting each WithEvents field to Nothing also detaches OnDataChanged from the
                ' disposed field, so it can no longer raise this object's DataChangedEvent.
                _InitialQueue = Nothing
                _MeanMaxQueue.Dispose()
                _MeanMaxQueue = Nothing
                _MaxQueueStorage.Dispose()
                _MaxQueueStorage = Nothing
                _UtilisedStorage.Dispose()
                _UtilisedStorage = Nothing
                _AverageLinkExcessQueue.Dispose()
                _AverageLinkExcessQueue = Nothing
                _AverageLimitExcessQueue.Dispose()
                _AverageLimitExcessQueue = Nothing
                _ExcessQueuePenalty.Dispose()
                _ExcessQueuePenalty = Nothing
                _MaxEndOfGreenQueue.Dispose()
                _MaxEndOfGreenQueue = Nothing
                _MaxEndOfRedQueue.Dispose()
                _MaxEndOfRedQueue = Nothing
                _WastedTimeStarvation.Dispose()
                _WastedTimeStarvation = Nothing
                _WastedTimeBlockingBack.Dispose()
                _WastedTimeBlockingBack = Nothing
                _WastedTimeTotal.Dispose()
                _WastedTimeTotal = Nothing
                _EstimatedBlocking.Dispose()
                _EstimatedBlocking = Nothing
                ' Dropping the parent link makes both Parent and the IHierarchyNode.Parent view
                ' return Nothing after disposal.
                _Parent = Nothing
            End If
        End If
        _IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Take yourself off the Finalization queue 
        ' to prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Produces a copy of this node under parentIn: the clone constructor gives a new node with
    ''' matching schemas but no copied values, then AddChild(Me) copies every field value from this
    ''' node into it. parentIn must be a BusResults, otherwise DirectCast throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newQueuesAndBlocking As QueuesAndBlockingResults = New QueuesAndBlockingResults(DirectCast(parentIn, BusResults), Me)
        newQueuesAndBlocking.AddChild(Me)
        Return newQueuesAndBlocking
    End Function
    Public Sub AddChild(ByVal otherItem As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' DirectCast requires otherItem to be a QueuesAndBlockingResults; any other node type
        ' throws InvalidCastException, and Nothing leads to a NullReferenceException on the first
        ' field access below.
        Dim otherQueuesAndBlocking As QueuesAndBlockingResults = DirectCast(otherItem, QueuesAndBlockingResults)

        ' Copies field by field into this node's existing field objects, so the field instances
        ' and their event subscriptions here stay the same.
        _InitialQueue.CopyFrom(otherQueuesAndBlocking._InitialQueue)
        _MeanMaxQueue.CopyFrom(otherQueuesAndBlocking._MeanMaxQueue)
        _MaxQueueStorage.CopyFrom(otherQueuesAndBlocking._MaxQueueStorage)
        _UtilisedStorage.CopyFrom(otherQueuesAndBlocking._UtilisedStorage)
        _AverageLinkExcessQueue.CopyFrom(otherQueuesAndBlocking._AverageLinkExcessQueue)
        _AverageLimitExcessQueue.CopyFrom(otherQueuesAndBlocking._AverageLimitExcessQueue)
        _ExcessQueuePenalty.CopyFrom(otherQueuesAndBlocking._ExcessQueuePenalty)
        _MaxEndOfGreenQueue.CopyFrom(otherQueuesAndBlocking._MaxEndOfGreenQueue)
        _MaxEndOfRedQueue.CopyFrom(otherQueuesAndBlocking._MaxEndOfRedQueue)
        _WastedTimeStarvation.CopyFrom(otherQueuesAndBlocking._WastedTimeStarvation)
        _WastedTimeBlockingBack.CopyFrom(otherQueuesAndBlocking._WastedTimeBlockingBack)
        _WastedTimeTotal.CopyFrom(otherQueuesAndBlocking._WastedTimeTotal)
        _EstimatedBlocking.CopyFrom(otherQueuesAndBlocking._EstimatedBlocking)

    End Sub
    ''' <summary>
    ''' Reads rather than writes: for each field it selects the child element with the same name
    ''' under InstanceXmlNode and loads the field from it. A missing child leaves that field
    ''' unchanged, so a partial element updates only the fields it contains; InstanceXmlNode itself
    ''' must not be Nothing.
    ''' </summary>
    Public Sub WriteXml(ByVal InstanceXmlNode As XmlNode) Implements IModelObject.WriteXml

        ' SelectSingleNode takes an XPath expression; a bare name matches only direct children,
        ' and the first match is used if the name appears more than once.
        Dim xmlNode_InitialQueue As XmlNode = InstanceXmlNode.SelectSingleNode("InitialQueue")
        If (xmlNode_InitialQueue IsNot Nothing) Then
            _InitialQueue.LoadFromXml(xmlNode_InitialQueue)
        End If
        Dim xmlNode_MeanMaxQueue As XmlNode = InstanceXmlNode.SelectSingleNode("MeanMaxQueue")
        If (xmlNode_MeanMaxQueue IsNot Nothing) Then
            _MeanMaxQueue.LoadFromXml(xmlNode_MeanMaxQueue)
        End If
        Dim xmlNode_MaxQueueStorage As XmlNode = InstanceXmlNode.SelectSingleNode("MaxQueueStorage")
        If (xmlNode_MaxQueueStorage IsNot Nothing) Then
            _MaxQueueStorage.LoadFromXml(xmlNode_MaxQueueStorage)
        End If
        Dim xmlNode_UtilisedStorage As XmlNode = InstanceXmlNode.SelectSingleNode("UtilisedStorage")
        If (xmlNode_UtilisedStorage IsNot Nothing) Then
            _UtilisedStorage.LoadFromXml(xmlNode_UtilisedStorage)
        End If
        Dim xmlNode_AverageLinkExcessQueue As XmlNode = InstanceXmlNode.SelectSingleNode("AverageLinkExcessQueue")
        If (xmlNode_AverageLinkExcessQueue IsNot Nothing) Then
            _AverageLinkExcessQueue.LoadFromXml(xmlNode_AverageLinkExcessQueue)
        End If
        Dim xmlNode_AverageLimitExcessQueue As XmlNode = InstanceXmlNode.SelectSingleNode("AverageLimitExcessQueue")
        If (xmlNode_AverageLimitExcessQueue IsNot Nothing) Then
            _AverageLimitExcessQueue.LoadFromXml(xmlNode_AverageLimitExcessQueue)
        End If
        Dim xmlNode_ExcessQueuePenalty As XmlNode = InstanceXmlNode.SelectSingleNode("ExcessQueuePenalty")
        If (xmlNode_ExcessQueuePenalty IsNot Nothing) Then
            _ExcessQueuePenalty.LoadFromXml(xmlNode_ExcessQueuePenalty)
        End If
        Dim xmlNode_MaxEndOfGreenQueue As XmlNode = InstanceXmlNode.SelectSingleNode("MaxEndOfGreenQueue")
        If (xmlNode_MaxEndOfGreenQueue IsNot Nothing) Then
            _MaxEndOfGreenQueue.LoadFromXml(xmlNode_MaxEndOfGreenQueue)
        End If
        Dim xmlNode_MaxEndOfRedQueue As XmlNode = InstanceXmlNode.SelectSingleNode("MaxEndOfRedQueue")
        If (xmlNode_MaxEndOfRedQueue IsNot Nothing) Then
            _MaxEndOfRedQueue.LoadFromXml(xmlNode_MaxEndOfRedQueue)
        End If
        Dim xmlNode_WastedTimeStarvation As XmlNode = InstanceXmlNode.SelectSingleNode("WastedTimeStarvation")
        If (xmlNode_WastedTimeStarvation IsNot Nothing) Then
            _WastedTimeStarvation.LoadFromXml(xmlNode_WastedTimeStarvation)
        End If
        Dim xmlNode_WastedTimeBlockingBack As XmlNode = InstanceXmlNode.SelectSingleNode("WastedTimeBlockingBack")
        If (xmlNode_WastedTimeBlockingBack IsNot Nothing) Then
            _WastedTimeBlockingBack.LoadFromXml(xmlNode_WastedTimeBlockingBack)
        End If
        Dim xmlNode_WastedTimeTotal As XmlNode = InstanceXmlNode.SelectSingleNode("WastedTimeTotal")
        If (xmlNode_WastedTimeTotal IsNot Nothing) Then
            _WastedTimeTotal.LoadFromXml(xmlNode_WastedTimeTotal)
        End If
        Dim xmlNode_EstimatedBlocking As XmlNode = InstanceXmlNode.SelectSingleNode("EstimatedBlocking")
        If (xmlNode_EstimatedBlocking IsNot Nothing) Then
            _EstimatedBlocking.ReadXml(xmlNode_EstimatedBlocking)
        End If

    End Sub
    ''' <summary>
    ''' Writes this node as XML text: nothing at all when PermittedTrafficChecker rejects this
    ''' schema, otherwise the opening tag on its own line, then all thirteen fields on one line in
    ''' the order listed below, then the closing tag and a line break.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

        If (PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = False) Then Return

        streamWriter.WriteLine("<QueuesAndBlocking>")

        ' An empty value string produces a self-closing tag; for example a value text of "4.2" is
        ' written as <InitialQueue>4.2</InitialQueue>, while "" is written as <InitialQueue/>. The
        ' text is inserted exactly as ToXmlValue returns it.
        Dim dataStr As String = _InitialQueue.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<InitialQueue/>")
        Else
            streamWriter.Write("<InitialQueue>" + dataStr + "</InitialQueue>")
        End If
        dataStr = _MeanMaxQueue.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<MeanMaxQueue/>")
        Else
            streamWriter.Write("<MeanMaxQueue>" + dataStr + "</MeanMaxQueue>")
        End If
        dataStr = _MaxQueueStorage.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<MaxQueueStorage/>")
        Else
            streamWriter.Write("<MaxQueueStorage>" + dataStr + "</MaxQueueStorage>")
        End If
        dataStr = _UtilisedStorage.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<UtilisedStorage/>")
        Else
            streamWriter.Write("<UtilisedStorage>" + dataStr + "</UtilisedStorage>")
        End If
        dataStr = _AverageLinkExcessQueue.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<AverageLinkExcessQueue/>")
        Else
            streamWriter.Write("<AverageLinkExcessQueue>" + dataStr + "</AverageLinkExcessQueue>")
        End If
        dataStr = _AverageLimitExcessQueue.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<AverageLimitExcessQueue/>")
        Else
            streamWriter.Write("<AverageLimitExcessQueue>" + dataStr + "</AverageLimitExcessQueue>")
        End If
        dataStr = _ExcessQueuePenalty.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<ExcessQueuePenalty/>")
        Else
            streamWriter.Write("<ExcessQueuePenalty>" + dataStr + "</ExcessQueuePenalty>")
        End If
        dataStr = _MaxEndOfGreenQueue.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<MaxEndOfGreenQueue/>")
        Else
            streamWriter.Write("<MaxEndOfGreenQueue>" + dataStr + "</MaxEndOfGreenQueue>")
        End If
        dataStr = _MaxEndOfRedQueue.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<MaxEndOfRedQueue/>")
        Else
            streamWriter.Write("<MaxEndOfRedQueue>" + dataStr + "</MaxEndOfRedQueue>")
        End If
        dataStr = _WastedTimeStarvation.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<WastedTimeStarvation/>")
        Else
            streamWriter.Write("<WastedTimeStarvation>" + dataStr + "</WastedTimeStarvation>")
        End If
        dataStr = _WastedTimeBlockingBack.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<WastedTimeBlockingBack/>")
        Else
            streamWriter.Write("<WastedTimeBlockingBack>" + dataStr + "</WastedTimeBlockingBack>")
        End If
        dataStr = _WastedTimeTotal.ToXmlValue
        If (dataStr = "") Then
            streamWriter.Write("<WastedTimeTotal/>")
        Else
            streamWriter.Write("<WastedTimeTotal>" + dataStr + "</WastedTimeTotal>")
        End If
        ' The boolean field supplies its text through WriteXml, which returns a string, and then
        ' goes through the same empty-or-wrapped choice as the other fields.
        dataStr = _EstimatedBlocking.WriteXml
        If (dataStr = "") Then
            streamWriter.Write("<EstimatedBlocking/>")
        Else
            streamWriter.Write("<EstimatedBlocking>" + dataStr + "</EstimatedBlocking>")
        End If
        ' WriteLine ends the element with a line break, so whatever the caller writes next starts
        ' on a fresh line.
        streamWriter.WriteLine("</QueuesAndBlocking>")

    End Sub
    ''' <summary>
    ''' Single handler for every field's DataChangedEvent through the Handles clause; it re-raises
    ''' with the original sender and arguments, so a listener on this node can tell which field
    ''' changed from sender. A new field must be added to this list or its changes will not reach
    ''' listeners.
    ''' </summary>
    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal dataChangeArgs As IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent

        RaiseEvent DataChangedEvent(sender, dataChangeArgs)

    End Sub

End Class
End Namespace
