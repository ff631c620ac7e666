' Stores the thirteen queue and blocking result values of one entry link, each held as its own
' child field object. A new instance takes its schema from the parent's "QueuesAndBlocking" child
' and can give every field its default value. The cloning constructor instead reuses another
' instance's field schemas without copying values, and Merge pairs it with AddChild to produce a
' copied instance under a new parent. WriteXml fills fields from matching child XML elements,
' WriteText emits them as an XML fragment, and every field's DataChangedEvent is forwarded as this
' object's own event. Dispose releases all fields and the parent link, after which the field
' properties return Nothing.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports System.Xml

Namespace TransytResults
    ''' <summary>
    ''' Holds one group of queue and blocking results under a EntryLinkResults. There are thirteen
    ''' fields, and every per-field list below (construction, defaults, disposal, copying, reading,
    ''' writing and event handling) names all of them. A field added to one list must be added to
    ''' the others, or it will silently be skipped by that operation.
    ''' </summary>
    Public Class EntryLinkQueuesAndBlocking
        Implements IDisposable
        Implements IModelObject
        Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking

        ''' <summary>
        ''' Raised by OnDataChanged with the original field as Sender and that field's own
        ''' arguments, not with this object as sender.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Members, Constructors, Properties, Methods"
        ''' <summary>
        ''' Owning results object, set by both constructors and cleared by Dispose, so Parent and
        ''' the IHierarchyNode view both return Nothing afterwards.
        ''' </summary>
        Private mParent As EntryLinkResults

        Public ReadOnly Property Parent() As EntryLinkResults
            Get
                Return mParent
            End Get
        End Property
        ''' <summary>
        ''' Explicit interface implementation exposing the same parent typed as IModelObject; it is
        ''' Private, so callers using the class directly see only the typed Parent.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return mParent
            End Get
        End Property

        ''' <summary>
        ''' Defaulting constructor, the same as passing True, so every field starts at its
        ''' initialised value.
        ''' </summary>
        Public Sub New(ByVal ParentIn As EntryLinkResults)
            Me.New(ParentIn, True)
        End Sub
        ''' <summary>
        ''' ParentIn must not be Nothing, because its Schema is read before anything else. With
        ''' SetDefaults False the fields keep whatever state their own constructors give them.
        ''' </summary>
        Public Sub New(ByVal ParentIn As EntryLinkResults, ByVal SetDefaults As Boolean)
            mParent = ParentIn
            ' Assigned before any field is built, so a field constructor that reads Me.Schema
            ' finds it already set.
            Schema = mParent.Schema.Children("QueuesAndBlocking")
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
            ' Each field is initialised separately through the shared utility, in the same order
            ' as construction.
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
        ''' Cloning constructor: builds fresh fields that share itemToClone's field schemas but
        ''' copies no values and applies no defaults. itemToClone must not be disposed, since its
        ''' field properties return Nothing after Dispose.
        ''' </summary>
        Public Sub New(ByVal ParentIn As EntryLinkResults, ByVal itemToClone As EntryLinkQueuesAndBlocking)
            ' Calls Object's constructor directly instead of chaining to the other constructors,
            ' so the name-based field creation and defaulting are both skipped.
            MyBase.New()
            mParent = ParentIn
            ' The schema object is reused rather than looked up from ParentIn, so the clone keeps
            ' itemToClone's schema whatever ParentIn's schema tree holds.
            Schema = itemToClone.Schema
            _InitialQueue = New ScalarNode(Me, itemToClone.InitialQueue.Schema)
            _MeanMaxQueue = New ScalarNode(Me, itemToClone.MeanMaxQueue.Schema)
            _MaxQueueStorage = New ScalarNode(Me, itemToClone.MaxQueueStorage.Schema)
            _UtilisedStorage = New DoubleField(Me, itemToClone.UtilisedStorage.Schema)
            _AverageLinkExcessQueue = New ScalarNode(Me, itemToClone.AverageLinkExcessQueue.Schema)
            _AverageLimitExcessQueue = New ScalarNode(Me, itemToClone.AverageLimitExcessQueue.Schema)
            _ExcessQueuePenalty = New DoubleField(Me, itemToClone.ExcessQueuePenalty.Schema)
            _MaxEndOfGreenQueue = New ScalarNode(Me, itemToClone.MaxEndOfGreenQueue.Schema)
            _MaxEndOfRedQueue = New ScalarNode(Me, itemToClone.MaxEndOfRedQueue.Schema)
            _WastedTimeStarvation = New DoubleField(Me, itemToClone.WastedTimeStarvation.Schema)
            _WastedTimeBlockingBack = New DoubleField(Me, itemToClone.WastedTimeBlockingBack.Schema)
            _WastedTimeTotal = New DoubleField(Me, itemToClone.WastedTimeTotal.Schema)
            _EstimatedBlocking = New BoolDataItem(Me, itemToClone.EstimatedBlocking.Schema)
        End Sub
#Region "IDisposable Support "
        ''' <summary>
        ''' Set by either Dispose overload; it guards the release block, so a second Dispose does
        ''' not call Dispose on fields that are already Nothing.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls
        ''' <summary>
        ''' True once either Dispose overload has run, including Dispose(False).
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property
        ''' <summary>
        ''' With disposing False nothing is released and the object is only marked disposed. With
        ''' True each field is disposed and its variable set to Nothing, and because the variables
        ''' are WithEvents this also detaches OnDataChanged from each one.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    _InitialQueue.Dispose()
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
                    ' The parent link is dropped after all fields, so a disposed object no longer
                    ' refers to its owner.
                    mParent = Nothing
                End If
            End If
            ' Set even when disposing is False, so a later Dispose(True) releases nothing.
            disposedValue = True
        End Sub
        ''' <summary>
        ''' Runs the full release, then GC.SuppressFinalize removes this object from the
        ''' finalisation queue.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
        ''' <summary>
        ''' Returns a new object owned by parentIn and leaves this object unchanged. parentIn must
        ''' be a EntryLinkResults, or the DirectCast throws InvalidCastException.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentObject As EntryLinkResults = DirectCast(parentIn, EntryLinkResults)
            ' The new object has this object's field schemas but none of its values; AddChild(Me)
            ' then copies all thirteen values across. The result matches this object in content
            ' but owns separate field objects.
            Dim out As EntryLinkQueuesAndBlocking = New EntryLinkQueuesAndBlocking(parentObject, Me)
            out.AddChild(Me)
            Return out
        End Function
        ''' <summary>
        ''' Despite the name, this adds no child. It overwrites all thirteen values with those of
        ''' UpdateObject, which must be a EntryLinkQueuesAndBlocking, or the DirectCast throws. Each
        ''' copied field may raise DataChanged, which is passed up through OnDataChanged.
        ''' </summary>
        Public Sub AddChild(ByVal UpdateObject As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Fields are copied in declaration order, so a listener reacting to an early field's
            ' DataChanged still sees the later fields holding their old values.
            Dim updateObjectin As EntryLinkQueuesAndBlocking = DirectCast(UpdateObject, EntryLinkQueuesAndBlocking)
            InitialQueue.CopyFrom(updateObjectin.InitialQueue)
            MeanMaxQueue.CopyFrom(updateObjectin.MeanMaxQueue)
            MaxQueueStorage.CopyFrom(updateObjectin.MaxQueueStorage)
            UtilisedStorage.CopyFrom(updateObjectin.UtilisedStorage)
            AverageLinkExcessQueue.CopyFrom(updateObjectin.AverageLinkExcessQueue)
            AverageLimitExcessQueue.CopyFrom(updateObjectin.AverageLimitExcessQueue)
            ExcessQueuePenalty.CopyFrom(updateObjectin.ExcessQueuePenalty)
            MaxEndOfGreenQueue.CopyFrom(updateObjectin.MaxEndOfGreenQueue)
            MaxEndOfRedQueue.CopyFrom(updateObjectin.MaxEndOfRedQueue)
            WastedTimeStarvation.CopyFrom(updateObjectin.WastedTimeStarvation)
            WastedTimeBlockingBack.CopyFrom(updateObjectin.WastedTimeBlockingBack)
            WastedTimeTotal.CopyFrom(updateObjectin.WastedTimeTotal)
            EstimatedBlocking.CopyFrom(updateObjectin.EstimatedBlocking)
        End Sub
        ''' <summary>
        ''' Despite its name this reads into the object. For each field it looks for a child element
        ''' with the field's name and loads it, and a missing element leaves that field unchanged,
        ''' so a partial node updates only the fields it names.
        ''' </summary>
        Public Sub WriteXml(ByVal NodeIN As XmlNode) Implements IModelObject.WriteXml
            Dim vChildNode As XmlNode
            ' SelectSingleNode with a bare name matches only direct children, and only the first
            ' of any duplicates is used.
            vChildNode = NodeIN.SelectSingleNode("InitialQueue")
            If Not vChildNode Is Nothing Then InitialQueue.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("MeanMaxQueue")
            If Not vChildNode Is Nothing Then MeanMaxQueue.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("MaxQueueStorage")
            If Not vChildNode Is Nothing Then MaxQueueStorage.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("UtilisedStorage")
            If Not vChildNode Is Nothing Then UtilisedStorage.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("AverageLinkExcessQueue")
            If Not vChildNode Is Nothing Then AverageLinkExcessQueue.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("AverageLimitExcessQueue")
            If Not vChildNode Is Nothing Then AverageLimitExcessQueue.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("ExcessQueuePenalty")
            If Not vChildNode Is Nothing Then ExcessQueuePenalty.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("MaxEndOfGreenQueue")
            If Not vChildNode Is Nothing Then MaxEndOfGreenQueue.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("MaxEndOfRedQueue")
            If Not vChildNode Is Nothing Then MaxEndOfRedQueue.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("WastedTimeStarvation")
            If Not vChildNode Is Nothing Then WastedTimeStarvation.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("WastedTimeBlockingBack")
            If Not vChildNode Is Nothing Then WastedTimeBlockingBack.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("WastedTimeTotal")
            If Not vChildNode Is Nothing Then WastedTimeTotal.LoadFromXml(vChildNode)
            vChildNode = NodeIN.SelectSingleNode("EstimatedBlocking")
            If Not vChildNode Is Nothing Then EstimatedBlocking.ReadXml(vChildNode)
        End Sub
        ''' <summary>
        ''' Writes nothing at all when PermittedTrafficChecker rejects this schema. Otherwise it
        ''' emits &lt;QueuesAndBlocking&gt; on its own line, then the thirteen elements back to back
        ''' with no separators, then the closing tag.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then
                streamWriter.WriteLine("<QueuesAndBlocking>")
                ' The ToXmlValue text is inserted exactly as returned, and an empty result becomes
                ' a self-closing tag. For example, a value text of 12.5 yields
                ' <InitialQueue>12.5</InitialQueue>.
                Dim vString As String = InitialQueue.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<InitialQueue/>")
                Else
                    streamWriter.Write("<InitialQueue>" & vString & "</InitialQueue>")
                End If

                vString = MeanMaxQueue.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<MeanMaxQueue/>")
                Else
                    streamWriter.Write("<MeanMaxQueue>" & vString & "</MeanMaxQueue>")
                End If

                vString = MaxQueueStorage.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<MaxQueueStorage/>")
                Else
                    streamWriter.Write("<MaxQueueStorage>" & vString & "</MaxQueueStorage>")
                End If

                vString = UtilisedStorage.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<UtilisedStorage/>")
                Else
                    streamWriter.Write("<UtilisedStorage>" & vString & "</UtilisedStorage>")
                End If

                vString = AverageLinkExcessQueue.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<AverageLinkExcessQueue/>")
                Else
                    streamWriter.Write("<AverageLinkExcessQueue>" & vString & "</AverageLinkExcessQueue>")
                End If

                vString = AverageLimitExcessQueue.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<AverageLimitExcessQueue/>")
                Else
                    streamWriter.Write("<AverageLimitExcessQueue>" & vString & "</AverageLimitExcessQueue>")
                End If

                vString = ExcessQueuePenalty.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<ExcessQueuePenalty/>")
                Else
                    streamWriter.Write("<ExcessQueuePenalty>" & vString & "</ExcessQueuePenalty>")
                End If

                vString = MaxEndOfGreenQueue.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<MaxEndOfGreenQueue/>")
                Else
                    streamWriter.Write("<MaxEndOfGreenQueue>" & vString & "</MaxEndOfGreenQueue>")
                End If

                vString = MaxEndOfRedQueue.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<MaxEndOfRedQueue/>")
                Else
                    streamWriter.Write("<MaxEndOfRedQueue>" & vString & "</MaxEndOfRedQueue>")
                End If

                vString = WastedTimeStarvation.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<WastedTimeStarvation/>")
                Else
                    streamWriter.Write("<WastedTimeStarvation>" & vString & "</WastedTimeStarvation>")
                End If

                vString = WastedTimeBlockingBack.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<WastedTimeBlockingBack/>")
                Else
                    streamWriter.Write("<WastedTimeBlockingBack>" & vString & "</WastedTimeBlockingBack>")
                End If

                vString = WastedTimeTotal.ToXmlValue()
                If vString = "" Then
                    streamWriter.Write("<WastedTimeTotal/>")
                Else
                    streamWriter.Write("<WastedTimeTotal>" & vString & "</WastedTimeTotal>")
                End If

                ' For the boolean field the text comes from WriteXml rather than ToXmlValue, and
                ' the same rule turns an empty result into a self-closing tag.
                vString = EstimatedBlocking.WriteXml()
                If vString = "" Then
                    streamWriter.Write("<EstimatedBlocking/>")
                Else
                    streamWriter.Write("<EstimatedBlocking>" & vString & "</EstimatedBlocking>")
                End If

                ' WriteLine ends the fragment with a line break, so anything written to the stream
                ' next starts on a new line.
                streamWriter.WriteLine("</QueuesAndBlocking>")
            End If
        End Sub
        ''' <summary>
        ''' Forwards Sender and arguments unchanged. The Handles binding follows whatever object
        ''' each WithEvents variable currently holds, so reassigning a field variable rewires the
        ''' handler to the new object.
        ''' </summary>
        Private Sub OnDataChanged(ByVal Sender As IHierarchyNode, ByVal [Event] As IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent
            RaiseEvent DataChangedEvent(Sender, [Event])
        End Sub
        ''' <summary>
        ''' Read-only auto-property, assignable only inside the constructors; AddChild and WriteXml
        ''' leave it unchanged, and WriteText passes it to the permission check.
        ''' </summary>
        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        ''' <summary>
        ''' The field variables are WithEvents so that OnDataChanged's Handles clause can subscribe
        ''' to them. Each property below returns the current variable, which is Nothing after
        ''' Dispose.
        ''' </summary>
        Private WithEvents _InitialQueue As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property InitialQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.InitialQueue
            Get
                Return _InitialQueue
            End Get
        End Property
        Private WithEvents _MeanMaxQueue As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property
        Private WithEvents _MaxQueueStorage As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaxQueueStorage() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxQueueStorage
            Get
                Return _MaxQueueStorage
            End Get
        End Property
        ''' <summary>
        ''' UtilisedStorage is a DoubleField while its neighbours are ScalarNode, so the CopyFrom,
        ''' LoadFromXml and ToXmlValue that run for it are DoubleField's own.
        ''' </summary>
        Private WithEvents _UtilisedStorage As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property UtilisedStorage() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.UtilisedStorage
            Get
                Return _UtilisedStorage
            End Get
        End Property
        Private WithEvents _AverageLinkExcessQueue As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property AverageLinkExcessQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLinkExcessQueue
            Get
                Return _AverageLinkExcessQueue
            End Get
        End Property
        Private WithEvents _AverageLimitExcessQueue As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property AverageLimitExcessQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.AverageLimitExcessQueue
            Get
                Return _AverageLimitExcessQueue
            End Get
        End Property
        Private WithEvents _ExcessQueuePenalty As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property ExcessQueuePenalty() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.ExcessQueuePenalty
            Get
                Return _ExcessQueuePenalty
            End Get
        End Property
        Private WithEvents _MaxEndOfGreenQueue As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfGreenQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfGreenQueue
            Get
                Return _MaxEndOfGreenQueue
            End Get
        End Property
        Private WithEvents _MaxEndOfRedQueue As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaxEndOfRedQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.MaxEndOfRedQueue
            Get
                Return _MaxEndOfRedQueue
            End Get
        End Property
        Private WithEvents _WastedTimeStarvation As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property WastedTimeStarvation() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeStarvation
            Get
                Return _WastedTimeStarvation
            End Get
        End Property
        Private WithEvents _WastedTimeBlockingBack As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property WastedTimeBlockingBack() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeBlockingBack
            Get
                Return _WastedTimeBlockingBack
            End Get
        End Property
        Private WithEvents _WastedTimeTotal As DoubleField
        <CollectionItem(True, False)>
        Public ReadOnly Property WastedTimeTotal() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.WastedTimeTotal
            Get
                Return _WastedTimeTotal
            End Get
        End Property
        ''' <summary>
        ''' The only BoolDataItem field. Reading and writing call its ReadXml and WriteXml rather
        ''' than the LoadFromXml and ToXmlValue used for the other twelve fields.
        ''' </summary>
        Private WithEvents _EstimatedBlocking As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property EstimatedBlocking() As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking.EstimatedBlocking
            Get
                Return _EstimatedBlocking
            End Get
        End Property

#End Region
    End Class
End Namespace
