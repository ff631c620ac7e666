' Holds the queue and blocking results of one exit link as thirteen typed values: seven
' ScalarNode, five DoubleField and one BoolDataItem, each tied to a child of the
' "QueuesAndBlocking" schema under an ExitLinkResults parent. The constructors either build fresh
' fields by element name or reuse another instance's field schemas. Merge pairs the cloning
' constructor with AddChild to produce a value copy. WriteXml loads the fields from child XML
' elements, and WriteText emits them in the same fixed order. Each field's change event is
' forwarded through this section's DataChangedEvent, and Dispose tears the fields down.
Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
''' <summary>
''' A results section in the model hierarchy. It owns its field objects and disposes them. It keeps
''' the same thirteen fields in step across construction, copying, loading, writing, event wiring
''' and disposal, so adding a field means touching every one of those places.
''' </summary>
Public Class ExitLinkQueuesAndBlocking
    Implements IDisposable, IModelObject, IResultsQueuesAndBlocking
    ''' <summary>
    ''' Assigned only by the constructors and cleared by Dispose(True), so Parent returns Nothing
    ''' after disposal.
    ''' </summary>
    Private Parent_ As ExitLinkResults
    Public ReadOnly Property Parent As ExitLinkResults
        Get
            Return Parent_
        End Get
    End Property
    ''' <summary>
    ''' Exposes the parent to IHierarchyNode callers as IModelObject. The public Parent property
    ''' gives the typed ExitLinkResults.
    ''' </summary>
    Private ReadOnly Property Parent_Interface As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Parent_
        End Get
    End Property
    ''' <summary>
    ''' ReadOnly, so it is fixed at construction. It is either looked up from the parent's schema or
    ''' shared with the instance being cloned. WriteText passes it to the permission check.
    ''' </summary>
    Private ReadOnly Schema_ As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Schema_
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so UpwardsDataChanged can handle this field's DataChangedEvent.
    ''' Assigning a new object or Nothing to the field rewires or drops that handler automatically.
    ''' </summary>
    Private WithEvents _InitialQueue As ScalarNode
    Private WithEvents _MeanMaxQueue As ScalarNode
    Private WithEvents _MaxQueueStorage As ScalarNode
    Private WithEvents _UtilisedStorage As DoubleField
    Private WithEvents _AverageLinkExcessQueue As ScalarNode
    Private WithEvents _AverageLimitExcessQueue As ScalarNode
    Private WithEvents _ExcessQueuePenalty As DoubleField
    Private WithEvents _MaxEndOfGreenQueue As ScalarNode
    Private WithEvents _MaxEndOfRedQueue As ScalarNode
    Private WithEvents _WastedTimeStarvation As DoubleField
    Private WithEvents _WastedTimeBlockingBack As DoubleField
    Private WithEvents _WastedTimeTotal As DoubleField
    Private WithEvents _EstimatedBlocking As BoolDataItem

    ''' <summary>
    ''' Each getter hands out the live field object, not a copy. A caller that changes its value
    ''' raises the event that this section forwards. After Dispose(True), every getter returns
    ''' Nothing.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property InitialQueue As ScalarNode Implements IResultsQueuesAndBlocking.InitialQueue
        Get
            Return _InitialQueue
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue As ScalarNode Implements IResultsQueuesAndBlocking.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property MaxQueueStorage As ScalarNode Implements IResultsQueuesAndBlocking.MaxQueueStorage
        Get
            Return _MaxQueueStorage
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property UtilisedStorage As DoubleField Implements IResultsQueuesAndBlocking.UtilisedStorage
        Get
            Return _UtilisedStorage
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property AverageLinkExcessQueue As ScalarNode Implements IResultsQueuesAndBlocking.AverageLinkExcessQueue
        Get
            Return _AverageLinkExcessQueue
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property AverageLimitExcessQueue As ScalarNode Implements IResultsQueuesAndBlocking.AverageLimitExcessQueue
        Get
            Return _AverageLimitExcessQueue
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property ExcessQueuePenalty As DoubleField Implements IResultsQueuesAndBlocking.ExcessQueuePenalty
        Get
            Return _ExcessQueuePenalty
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property MaxEndOfGreenQueue As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfGreenQueue
        Get
            Return _MaxEndOfGreenQueue
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property MaxEndOfRedQueue As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfRedQueue
        Get
            Return _MaxEndOfRedQueue
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property WastedTimeStarvation As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeStarvation
        Get
            Return _WastedTimeStarvation
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property WastedTimeBlockingBack As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeBlockingBack
        Get
            Return _WastedTimeBlockingBack
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property WastedTimeTotal As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeTotal
        Get
            Return _WastedTimeTotal
        End Get
    End Property
    <CollectionItem(True, False)> Public ReadOnly Property EstimatedBlocking As BoolDataItem Implements IResultsQueuesAndBlocking.EstimatedBlocking
        Get
            Return _EstimatedBlocking
        End Get
    End Property

    ''' <summary>
    ''' Delegates with SetDefaults set to True, so each field is passed to InitializeFieldValue.
    ''' </summary>
    Public Sub New(parentIn As ExitLinkResults)
        Me.New(parentIn, True)
    End Sub
    ' set up schema values.
    Public Sub New(parentIn As ExitLinkResults, SetDefaults As Boolean)
        ' Parent_ must be assigned first because the schema is found through it, by the child name
        ' "QueuesAndBlocking". A Nothing parentIn fails on this dereference.
        Parent_ = parentIn
        Schema_ = Parent_.Schema.Children("QueuesAndBlocking")

        ' Each field gets Me as its owner and its element name. The same name strings are the tags
        ' that WriteXml searches for and WriteText emits, so renaming one means renaming it in all
        ' three places.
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

        ' With False, no field is passed to InitializeFieldValue and each keeps only the state its
        ' own constructor gives it. With True, all thirteen fields are passed to it, in
        ' declaration order.
        If SetDefaults = True Then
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
    Public Sub New(parentIn As ExitLinkResults, itemToClone As ExitLinkQueuesAndBlocking)
        ' The cloning constructor copies structure only. Each new field is built from the matching
        ' field's schema in itemToClone, and no values are copied or defaulted here. Values arrive
        ' only when AddChild is called afterwards, as Merge does. The new parent can differ from
        ' itemToClone's parent.
        Parent_ = parentIn
        Schema_ = itemToClone.Schema
        _InitialQueue = New ScalarNode(Me, itemToClone._InitialQueue.Schema)
        _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _MaxQueueStorage = New ScalarNode(Me, itemToClone._MaxQueueStorage.Schema)
        _UtilisedStorage = New DoubleField(Me, itemToClone._UtilisedStorage.Schema)
        _AverageLinkExcessQueue = New ScalarNode(Me, itemToClone._AverageLinkExcessQueue.Schema)
        _AverageLimitExcessQueue = New ScalarNode(Me, itemToClone._AverageLimitExcessQueue.Schema)
        _ExcessQueuePenalty = New DoubleField(Me, itemToClone._ExcessQueuePenalty.Schema)
        _MaxEndOfGreenQueue = New ScalarNode(Me, itemToClone._MaxEndOfGreenQueue.Schema)
        _MaxEndOfRedQueue = New ScalarNode(Me, itemToClone._MaxEndOfRedQueue.Schema)
        _WastedTimeStarvation = New DoubleField(Me, itemToClone._WastedTimeStarvation.Schema)
        _WastedTimeBlockingBack = New DoubleField(Me, itemToClone._WastedTimeBlockingBack.Schema)
        _WastedTimeTotal = New DoubleField(Me, itemToClone._WastedTimeTotal.Schema)
        _EstimatedBlocking = New BoolDataItem(Me, itemToClone._EstimatedBlocking.Schema)
    End Sub
    ''' <summary>
    ''' Builds a copy of this section under prntThisItem. The clone constructor reuses the schemas
    ''' and AddChild then copies the values. prntThisItem must be a ExitLinkResults, or the CType
    ''' throws.
    ''' </summary>
    Public Function Merge(prntThisItem As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Merge relies on this order: construct against the new parent first, then copy values
        ' from Me. The copy writes through the new fields, so their change events fire on
        ' NewSection.
        Dim NewSection As New ExitLinkQueuesAndBlocking(CType(prntThisItem, ExitLinkResults), Me)
        NewSection.AddChild(Me)
        Return NewSection
    End Function
    ''' <summary>
    ''' Despite its name this copies values and adds no node. Each field of this section takes the
    ''' value of the matching field of itemToClone. The argument must be a ExitLinkQueuesAndBlocking, or
    ''' CType throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(itemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim sectionToClone As ExitLinkQueuesAndBlocking = CType(itemToClone, ExitLinkQueuesAndBlocking)
        ' Both sections are the same class, so each CopyFrom pairs fields of the same type and
        ' element name. How each field copies its value is left to that field type's CopyFrom.
        _InitialQueue.CopyFrom(sectionToClone._InitialQueue)
        _MeanMaxQueue.CopyFrom(sectionToClone._MeanMaxQueue)
        _MaxQueueStorage.CopyFrom(sectionToClone._MaxQueueStorage)
        _UtilisedStorage.CopyFrom(sectionToClone._UtilisedStorage)
        _AverageLinkExcessQueue.CopyFrom(sectionToClone._AverageLinkExcessQueue)
        _AverageLimitExcessQueue.CopyFrom(sectionToClone._AverageLimitExcessQueue)
        _ExcessQueuePenalty.CopyFrom(sectionToClone._ExcessQueuePenalty)
        _MaxEndOfGreenQueue.CopyFrom(sectionToClone._MaxEndOfGreenQueue)
        _MaxEndOfRedQueue.CopyFrom(sectionToClone._MaxEndOfRedQueue)
        _WastedTimeStarvation.CopyFrom(sectionToClone._WastedTimeStarvation)
        _WastedTimeBlockingBack.CopyFrom(sectionToClone._WastedTimeBlockingBack)
        _WastedTimeTotal.CopyFrom(sectionToClone._WastedTimeTotal)
        _EstimatedBlocking.CopyFrom(sectionToClone._EstimatedBlocking)
    End Sub
    ''' <summary>
    ''' Despite its name, this method reads. For each element name it takes the first child that
    ''' SelectSingleNode finds under xmlNode and loads that field from it. A missing child leaves
    ''' that field's current value untouched, so a partial node updates only the fields it contains.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim xmlChild As XmlNode = xmlNode.SelectSingleNode("InitialQueue")
        If Not xmlChild Is Nothing Then
            _InitialQueue.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("MeanMaxQueue")
        If Not xmlChild Is Nothing Then
            _MeanMaxQueue.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("MaxQueueStorage")
        If Not xmlChild Is Nothing Then
            _MaxQueueStorage.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("UtilisedStorage")
        If Not xmlChild Is Nothing Then
            _UtilisedStorage.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("AverageLinkExcessQueue")
        If Not xmlChild Is Nothing Then
            _AverageLinkExcessQueue.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("AverageLimitExcessQueue")
        If Not xmlChild Is Nothing Then
            _AverageLimitExcessQueue.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("ExcessQueuePenalty")
        If Not xmlChild Is Nothing Then
            _ExcessQueuePenalty.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("MaxEndOfGreenQueue")
        If Not xmlChild Is Nothing Then
            _MaxEndOfGreenQueue.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("MaxEndOfRedQueue")
        If Not xmlChild Is Nothing Then
            _MaxEndOfRedQueue.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("WastedTimeStarvation")
        If Not xmlChild Is Nothing Then
            _WastedTimeStarvation.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("WastedTimeBlockingBack")
        If Not xmlChild Is Nothing Then
            _WastedTimeBlockingBack.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("WastedTimeTotal")
        If Not xmlChild Is Nothing Then
            _WastedTimeTotal.LoadFromXml(xmlChild)
        End If
        xmlChild = xmlNode.SelectSingleNode("EstimatedBlocking")
        If Not xmlChild Is Nothing Then
            ' The boolean item is loaded through its ReadXml method rather than LoadFromXml,
            ' matching the reading method that BoolDataItem exposes.
            _EstimatedBlocking.ReadXml(xmlChild)
        End If
    End Sub
    Public Sub WriteText(streamWriter As IO.StreamWriter) Implements IModelObject.WriteText
        ' If the permission check rejects this schema, the whole section is skipped and nothing is
        ' written, not even the enclosing tags.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema_) = False Then Exit Sub
        ' Only the opening and closing tags end with a line break. The thirteen child elements are
        ' written back to back on one line, in the same order WriteXml reads them.
        streamWriter.WriteLine("<QueuesAndBlocking>")
        Dim ValueAsString As String = _InitialQueue.ToXmlValue()
        ' An empty string becomes a self-closing element; otherwise the text is placed between
        ' tags as is. For example, a value text of "12.5" gives
        ' "<InitialQueue>12.5</InitialQueue>", and "" gives "<InitialQueue/>".
        If ValueAsString = "" Then
            streamWriter.Write("<InitialQueue/>")
        Else
            streamWriter.Write("<InitialQueue>" & ValueAsString & "</InitialQueue>")
        End If
        ValueAsString = _MeanMaxQueue.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<MeanMaxQueue/>")
        Else
            streamWriter.Write("<MeanMaxQueue>" & ValueAsString & "</MeanMaxQueue>")
        End If
        ValueAsString = _MaxQueueStorage.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<MaxQueueStorage/>")
        Else
            streamWriter.Write("<MaxQueueStorage>" & ValueAsString & "</MaxQueueStorage>")
        End If
        ValueAsString = _UtilisedStorage.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<UtilisedStorage/>")
        Else
            streamWriter.Write("<UtilisedStorage>" & ValueAsString & "</UtilisedStorage>")
        End If
        ValueAsString = _AverageLinkExcessQueue.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<AverageLinkExcessQueue/>")
        Else
            streamWriter.Write("<AverageLinkExcessQueue>" & ValueAsString & "</AverageLinkExcessQueue>")
        End If
        ValueAsString = _AverageLimitExcessQueue.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<AverageLimitExcessQueue/>")
        Else
            streamWriter.Write("<AverageLimitExcessQueue>" & ValueAsString & "</AverageLimitExcessQueue>")
        End If
        ValueAsString = _ExcessQueuePenalty.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<ExcessQueuePenalty/>")
        Else
            streamWriter.Write("<ExcessQueuePenalty>" & ValueAsString & "</ExcessQueuePenalty>")
        End If
        ValueAsString = _MaxEndOfGreenQueue.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<MaxEndOfGreenQueue/>")
        Else
            streamWriter.Write("<MaxEndOfGreenQueue>" & ValueAsString & "</MaxEndOfGreenQueue>")
        End If
        ValueAsString = _MaxEndOfRedQueue.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<MaxEndOfRedQueue/>")
        Else
            streamWriter.Write("<MaxEndOfRedQueue>" & ValueAsString & "</MaxEndOfRedQueue>")
        End If
        ValueAsString = _WastedTimeStarvation.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<WastedTimeStarvation/>")
        Else
            streamWriter.Write("<WastedTimeStarvation>" & ValueAsString & "</WastedTimeStarvation>")
        End If
        ValueAsString = _WastedTimeBlockingBack.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<WastedTimeBlockingBack/>")
        Else
            streamWriter.Write("<WastedTimeBlockingBack>" & ValueAsString & "</WastedTimeBlockingBack>")
        End If
        ValueAsString = _WastedTimeTotal.ToXmlValue()
        If ValueAsString = "" Then
            streamWriter.Write("<WastedTimeTotal/>")
        Else
            streamWriter.Write("<WastedTimeTotal>" & ValueAsString & "</WastedTimeTotal>")
        End If
        ' The boolean item supplies its text through WriteXml() rather than ToXmlValue(). The
        ' empty and non-empty cases are then handled the same way as the other fields.
        ValueAsString = _EstimatedBlocking.WriteXml()
        If ValueAsString = "" Then
            streamWriter.Write("<EstimatedBlocking/>")
        Else
            streamWriter.Write("<EstimatedBlocking>" & ValueAsString & "</EstimatedBlocking>")
        End If
        streamWriter.WriteLine("</QueuesAndBlocking>")
    End Sub
    ''' <summary>
    ''' Listeners attach here to hear about changes in any of the thirteen fields without
    ''' subscribing to each one.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    Private Sub UpwardsDataChanged(DataItem As IHierarchyNode, ChangeType As IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _
        _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _
        _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _
        _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent
        ' The arguments are passed on unchanged, so a listener sees the originating field as
        ' DataItem, not this section. Listeners on the parent can hook this event the same way
        ' this section hooks its fields.
        RaiseEvent DataChangedEvent(DataItem, ChangeType)
    End Sub
    ''' <summary>
    ''' Becomes True on the first Dispose call, whatever the disposing argument, and is reported
    ''' through IsDisposed.
    ''' </summary>
    Private DisposedValue As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return DisposedValue
        End Get
    End Property
    ''' <summary>
    ''' Field teardown runs only once, and only when disposing is True. After it, every field is
    ''' Nothing, so any later call to AddChild, WriteXml or WriteText, or any copy made from this
    ''' instance, fails with a NullReferenceException when it reaches a field.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If DisposedValue = False Then
            If disposing = True Then
                ' Dispose managed resources here :
                _InitialQueue.Dispose()
                ' Setting the WithEvents field to Nothing also detaches UpwardsDataChanged from
                ' the disposed field. That field can no longer raise events through this section.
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
                ' Dropping the parent reference leaves no link back to the ExitLinkResults.
                ' Schema_ is ReadOnly and stays set.
                Parent_ = Nothing
            End If
        End If
        ' Set outside both checks, so a repeated Dispose call skips the field work instead of
        ' calling Dispose on fields that are already Nothing.
        DisposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The public Dispose always takes the managed path, so the fields are disposed and the
        ' parent link is cleared. SuppressFinalize then tells the garbage collector not to run a
        ' finalizer for this object.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
