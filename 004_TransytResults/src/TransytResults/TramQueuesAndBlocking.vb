' Holds one tram result's queue and blocking figures as thirteen child data nodes: seven
' ScalarNode, five DoubleField and one BoolDataItem, each built in a constructor. Change events
' from every child pass through one handler and are raised again from this object. WriteXml reads
' values in from matching XML child elements. WriteText writes them out as a hand-built XML
' fragment using the same element names, so the two round-trip. Merge builds a twin under another
' parent in two steps: the cloning constructor copies schema references, then AddChild copies
' values. Dispose releases every child and the parent reference.
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

''' <summary>
''' The IResultsQueuesAndBlocking interface is met by the Schema property and the thirteen read-only
''' properties below. Each property hands out the live child node, not a copy, so callers change
''' this object's data through it.
''' </summary>
Public Class TramQueuesAndBlocking
    Implements IDisposable, Core.IModelObject, IResultsQueuesAndBlocking

    ''' <summary>
    ''' The owning TramResults, returned by both Parent and the interface-only Parent1. It is
    ''' cleared in Dispose, so both return Nothing afterwards.
    ''' </summary>
    Private f_Parent As TramResults

    ''' <summary>
    ''' Fixed at construction because it is ReadOnly. WriteText passes it to the permission check to
    ''' decide whether this section is written at all.
    ''' </summary>
    Private ReadOnly f_Schema As SchemaModel.SchemaElement

    ''' <summary>
    ''' Shortcut that always asks for default values to be set on the new children.
    ''' </summary>
    Sub New(ByVal parentIn As TramResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' f_Parent must be assigned first, because the next line reads f_Parent.Schema. A Nothing
    ''' parent therefore fails here with NullReferenceException.
    ''' </summary>
    Sub New(ByVal parentIn As TramResults, ByVal SetDefaults As Boolean)
        f_Parent = parentIn
        f_Schema = f_Parent.Schema.Children.Item("QueuesAndBlocking")

        'instantiate the member objects
        _InitialQueue = New DataTypes.ScalarNode(Me, "InitialQueue")
        _MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
        _MaxQueueStorage = New DataTypes.ScalarNode(Me, "MaxQueueStorage")
        _UtilisedStorage = New DataTypes.DoubleField(Me, "UtilisedStorage")
        _AverageLinkExcessQueue = New DataTypes.ScalarNode(Me, "AverageLinkExcessQueue")
        _AverageLimitExcessQueue = New DataTypes.ScalarNode(Me, "AverageLimitExcessQueue")
        _ExcessQueuePenalty = New DataTypes.DoubleField(Me, "ExcessQueuePenalty")
        _MaxEndOfGreenQueue = New DataTypes.ScalarNode(Me, "MaxEndOfGreenQueue")
        _MaxEndOfRedQueue = New DataTypes.ScalarNode(Me, "MaxEndOfRedQueue")
        _WastedTimeStarvation = New DataTypes.DoubleField(Me, "WastedTimeStarvation")
        _WastedTimeBlockingBack = New DataTypes.DoubleField(Me, "WastedTimeBlockingBack")
        _WastedTimeTotal = New DataTypes.DoubleField(Me, "WastedTimeTotal")
        _EstimatedBlocking = New DataTypes.BoolDataItem(Me, "EstimatedBlocking")

        ' With False, InitializeFieldValue is skipped, and each child keeps whatever state its own
        ' constructor gave it.
        If (SetDefaults) Then
            'set defaults as appropriate
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_InitialQueue)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxQueueStorage)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLinkExcessQueue)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLimitExcessQueue)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessQueuePenalty)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfGreenQueue)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfRedQueue)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeStarvation)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeBlockingBack)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeTotal)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EstimatedBlocking)
        End If
    End Sub

    ''' <summary>
    ''' Copies only structure: each child gets the source child's schema element, and the new object
    ''' shares the source's f_Schema. No values are copied and no defaults are set. Values arrive
    ''' later through AddChild, as Merge does. parentIn is never dereferenced here, so a Nothing
    ''' parent is accepted.
    ''' </summary>
    Sub New(ByVal parentIn As TramResults, ByVal itemToClone As TramQueuesAndBlocking)
        f_Parent = parentIn
        f_Schema = itemToClone.Schema

        'instantiate the member objects
        _InitialQueue = New DataTypes.ScalarNode(Me, itemToClone._InitialQueue.Schema)
        _MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _MaxQueueStorage = New DataTypes.ScalarNode(Me, itemToClone._MaxQueueStorage.Schema)
        _UtilisedStorage = New DataTypes.DoubleField(Me, itemToClone._UtilisedStorage.Schema)
        _AverageLinkExcessQueue = New DataTypes.ScalarNode(Me, itemToClone._AverageLinkExcessQueue.Schema)
        _AverageLimitExcessQueue = New DataTypes.ScalarNode(Me, itemToClone._AverageLimitExcessQueue.Schema)
        _ExcessQueuePenalty = New DataTypes.DoubleField(Me, itemToClone._ExcessQueuePenalty.Schema)
        _MaxEndOfGreenQueue = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfGreenQueue.Schema)
        _MaxEndOfRedQueue = New DataTypes.ScalarNode(Me, itemToClone._MaxEndOfRedQueue.Schema)
        _WastedTimeStarvation = New DataTypes.DoubleField(Me, itemToClone._WastedTimeStarvation.Schema)
        _WastedTimeBlockingBack = New DataTypes.DoubleField(Me, itemToClone._WastedTimeBlockingBack.Schema)
        _WastedTimeTotal = New DataTypes.DoubleField(Me, itemToClone._WastedTimeTotal.Schema)
        _EstimatedBlocking = New DataTypes.BoolDataItem(Me, itemToClone._EstimatedBlocking.Schema)
    End Sub

    ''' <summary>
    ''' CType throws InvalidCastException when parentIn is neither a TramResults nor Nothing. Me is
    ''' left unchanged, and the result is a separate object placed under ParentToUse.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim ParentToUse As TramResults = CType(parentIn, TramResults)

        ' This builds the same thirteen children with the same schemas but no values yet.
        Dim NewObject As TramQueuesAndBlocking = New TramQueuesAndBlocking(ParentToUse, Me)

        ' This fills the new children with this object's values, so the returned object holds the
        ' same data under the new parent.
        NewObject.AddChild(Me)

        Return NewObject
    End Function

    ''' <summary>
    ''' Copies every field value from another TramQueuesAndBlocking. Any other type throws
    ''' InvalidCastException. A disposed source has Nothing fields and fails with
    ''' NullReferenceException.
    ''' </summary>
    Public Sub AddChild(ByVal objectToCloneFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim itemToCloneFrom As TramQueuesAndBlocking = CType(objectToCloneFrom, TramQueuesAndBlocking)

        ' Each child copies from the matching child of the source. The pairing is by field, so a
        ' newly added field must be added to this list, to both constructors, to WriteXml,
        ' WriteText and Dispose.
        _InitialQueue.CopyFrom(itemToCloneFrom._InitialQueue)
        _MeanMaxQueue.CopyFrom(itemToCloneFrom._MeanMaxQueue)
        _MaxQueueStorage.CopyFrom(itemToCloneFrom._MaxQueueStorage)
        _UtilisedStorage.CopyFrom(itemToCloneFrom._UtilisedStorage)
        _AverageLinkExcessQueue.CopyFrom(itemToCloneFrom._AverageLinkExcessQueue)
        _AverageLimitExcessQueue.CopyFrom(itemToCloneFrom._AverageLimitExcessQueue)
        _ExcessQueuePenalty.CopyFrom(itemToCloneFrom._ExcessQueuePenalty)
        _MaxEndOfGreenQueue.CopyFrom(itemToCloneFrom._MaxEndOfGreenQueue)
        _MaxEndOfRedQueue.CopyFrom(itemToCloneFrom._MaxEndOfRedQueue)
        _WastedTimeStarvation.CopyFrom(itemToCloneFrom._WastedTimeStarvation)
        _WastedTimeBlockingBack.CopyFrom(itemToCloneFrom._WastedTimeBlockingBack)
        _WastedTimeTotal.CopyFrom(itemToCloneFrom._WastedTimeTotal)
        _EstimatedBlocking.CopyFrom(itemToCloneFrom._EstimatedBlocking)
    End Sub

    ''' <summary>
    ''' This reads values in, despite its name. For each of the thirteen element names it loads the
    ''' child only when that element exists. Missing elements leave current values untouched, so a
    ''' partial XML node updates only the fields it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements Core.IModelObject.WriteXml
        ' SelectSingleNode with a bare name matches the first direct child element of that name
        ' only. Deeper descendants, and a name in another namespace, are not found.
        Dim Node As XmlNode = parentNode.SelectSingleNode("InitialQueue")
        If (Not Node Is Nothing) Then
            _InitialQueue.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("MeanMaxQueue")
        If (Not Node Is Nothing) Then
            _MeanMaxQueue.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("MaxQueueStorage")
        If (Not Node Is Nothing) Then
            _MaxQueueStorage.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("UtilisedStorage")
        If (Not Node Is Nothing) Then
            _UtilisedStorage.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("AverageLinkExcessQueue")
        If (Not Node Is Nothing) Then
            _AverageLinkExcessQueue.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("AverageLimitExcessQueue")
        If (Not Node Is Nothing) Then
            _AverageLimitExcessQueue.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("ExcessQueuePenalty")
        If (Not Node Is Nothing) Then
            _ExcessQueuePenalty.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("MaxEndOfGreenQueue")
        If (Not Node Is Nothing) Then
            _MaxEndOfGreenQueue.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("MaxEndOfRedQueue")
        If (Not Node Is Nothing) Then
            _MaxEndOfRedQueue.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("WastedTimeStarvation")
        If (Not Node Is Nothing) Then
            _WastedTimeStarvation.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("WastedTimeBlockingBack")
        If (Not Node Is Nothing) Then
            _WastedTimeBlockingBack.LoadFromXml(Node)
        End If
        Node = parentNode.SelectSingleNode("WastedTimeTotal")
        If (Not Node Is Nothing) Then
            _WastedTimeTotal.LoadFromXml(Node)
        End If
        ' The boolean child is read with ReadXml, unlike the scalar and double children, which use
        ' LoadFromXml.
        Node = parentNode.SelectSingleNode("EstimatedBlocking")
        If (Not Node Is Nothing) Then
            _EstimatedBlocking.ReadXml(Node)
        End If
    End Sub

    ''' <summary>
    ''' If the schema is not permitted for this object, nothing is written, not even an empty
    ''' QueuesAndBlocking element. Otherwise each child becomes one element. For example, a
    ''' ToXmlValue of "12.5" gives &lt;InitialQueue&gt;12.5&lt;/InitialQueue&gt;, while an empty
    ''' string gives &lt;InitialQueue/&gt;.
    ''' </summary>
    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
        If (PermittedTrafficChecker.IsSchemaPermitted(Me, f_Schema) = False) Then Exit Sub

        ' Only the opening and closing tags use WriteLine. All thirteen child elements go on one
        ' line, and the closing tag follows directly on that same line.
        writer.WriteLine("<QueuesAndBlocking>")

        ' This holds each child's text in turn, so an empty result can be told apart and written
        ' as a self-closing tag.
        Dim Str As String

        Str = _InitialQueue.ToXmlValue
        If (Str = "") Then
            writer.Write("<InitialQueue/>")
        Else
            writer.Write("<InitialQueue>" & Str & "</InitialQueue>")
        End If
        Str = _MeanMaxQueue.ToXmlValue
        If (Str = "") Then
            writer.Write("<MeanMaxQueue/>")
        Else
            writer.Write("<MeanMaxQueue>" & Str & "</MeanMaxQueue>")
        End If
        Str = _MaxQueueStorage.ToXmlValue
        If (Str = "") Then
            writer.Write("<MaxQueueStorage/>")
        Else
            writer.Write("<MaxQueueStorage>" & Str & "</MaxQueueStorage>")
        End If
        Str = _UtilisedStorage.ToXmlValue
        If (Str = "") Then
            writer.Write("<UtilisedStorage/>")
        Else
            writer.Write("<UtilisedStorage>" & Str & "</UtilisedStorage>")
        End If
        Str = _AverageLinkExcessQueue.ToXmlValue
        If (Str = "") Then
            writer.Write("<AverageLinkExcessQueue/>")
        Else
            writer.Write("<AverageLinkExcessQueue>" & Str & "</AverageLinkExcessQueue>")
        End If
        Str = _AverageLimitExcessQueue.ToXmlValue
        If (Str = "") Then
            writer.Write("<AverageLimitExcessQueue/>")
        Else
            writer.Write("<AverageLimitExcessQueue>" & Str & "</AverageLimitExcessQueue>")
        End If
        Str = _ExcessQueuePenalty.ToXmlValue
        If (Str = "") Then
            writer.Write("<ExcessQueuePenalty/>")
        Else
            writer.Write("<ExcessQueuePenalty>" & Str & "</ExcessQueuePenalty>")
        End If
        Str = _MaxEndOfGreenQueue.ToXmlValue
        If (Str = "") Then
            writer.Write("<MaxEndOfGreenQueue/>")
        Else
            writer.Write("<MaxEndOfGreenQueue>" & Str & "</MaxEndOfGreenQueue>")
        End If
        Str = _MaxEndOfRedQueue.ToXmlValue
        If (Str = "") Then
            writer.Write("<MaxEndOfRedQueue/>")
        Else
            writer.Write("<MaxEndOfRedQueue>" & Str & "</MaxEndOfRedQueue>")
        End If
        Str = _WastedTimeStarvation.ToXmlValue
        If (Str = "") Then
            writer.Write("<WastedTimeStarvation/>")
        Else
            writer.Write("<WastedTimeStarvation>" & Str & "</WastedTimeStarvation>")
        End If
        Str = _WastedTimeBlockingBack.ToXmlValue
        If (Str = "") Then
            writer.Write("<WastedTimeBlockingBack/>")
        Else
            writer.Write("<WastedTimeBlockingBack>" & Str & "</WastedTimeBlockingBack>")
        End If
        Str = _WastedTimeTotal.ToXmlValue
        If (Str = "") Then
            writer.Write("<WastedTimeTotal/>")
        Else
            writer.Write("<WastedTimeTotal>" & Str & "</WastedTimeTotal>")
        End If
        ' The boolean child gives its text through WriteXml, not ToXmlValue. An empty string is
        ' still written as <EstimatedBlocking/>.
        Str = _EstimatedBlocking.WriteXml
        If (Str = "") Then
            writer.Write("<EstimatedBlocking/>")
        Else
            writer.Write("<EstimatedBlocking>" & Str & "</EstimatedBlocking>")
        End If

        ' The closing tag matches the element name read back from the parent node's children
        ' elsewhere. The child names here must stay identical to those in WriteXml for
        ' round-tripping.
        writer.WriteLine("</QueuesAndBlocking>")
    End Sub

    ''' <summary>
    ''' Raised whenever any of the thirteen children reports a change. The sender is the child, not
    ''' this object.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    '   this function does not do any real work - it simply acts to pass on events automatically
    Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent
        ' The child's sender and arguments are passed on unchanged, so a listener can tell which
        ' field changed. Because the fields are WithEvents, this handler is detached from a child
        ' as soon as its field is set to Nothing in Dispose.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>
    ''' The same reference as Parent1, but typed as TramResults for callers inside the results
    ''' model.
    ''' </summary>
    Public ReadOnly Property Parent() As TramResults
        Get
            Return f_Parent
        End Get
    End Property

    ''' <summary>
    ''' Private so the interface's IModelObject-typed Parent does not clash with the public
    ''' TramResults-typed Parent.
    ''' </summary>
    Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return f_Parent
        End Get
    End Property

    ''' <summary>
    ''' In the name-based constructor this is the parent schema's "QueuesAndBlocking" child. In the
    ''' cloning constructor it is the source's element.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IResultsQueuesAndBlocking.Schema
        Get
            Return f_Schema
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clause on OnDataChanged attach to whichever node this field
    ''' currently holds.
    ''' </summary>
    Private WithEvents _InitialQueue As DataTypes.ScalarNode

    ''' <summary>
    ''' The initial queue at the start of the green(s) at this stopline at the beginning of the simulation
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property InitialQueue() As DataTypes.ScalarNode Implements IResultsQueuesAndBlocking.InitialQueue
        Get
            Return _InitialQueue
        End Get
    End Property

    Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode

    ''' <summary>
    ''' The mean maximum queue per cycle, averaged over all cycles and multiple simulations 
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements IResultsQueuesAndBlocking.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    Private WithEvents _MaxQueueStorage As DataTypes.ScalarNode

    ''' <summary>
    ''' The maximum queue storage available in the lane, up to which the queue will tail back beyond the entrance to this lane
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaxQueueStorage() As DataTypes.ScalarNode Implements IResultsQueuesAndBlocking.MaxQueueStorage
        Get
            Return _MaxQueueStorage
        End Get
    End Property

    Private WithEvents _UtilisedStorage As DataTypes.DoubleField

    ''' <summary>
    ''' The proportion of the available queue storage that is utilised
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UtilisedStorage() As DataTypes.DoubleField Implements IResultsQueuesAndBlocking.UtilisedStorage
        Get
            Return _UtilisedStorage
        End Get
    End Property

    Private WithEvents _AverageLinkExcessQueue As DataTypes.ScalarNode

    ''' <summary>
    ''' The average length of the excess queue held on this link at the beginning of the simulation
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AverageLinkExcessQueue() As DataTypes.ScalarNode Implements IResultsQueuesAndBlocking.AverageLinkExcessQueue
        Get
            Return _AverageLinkExcessQueue
        End Get
    End Property

    Private WithEvents _AverageLimitExcessQueue As DataTypes.ScalarNode

    ''' <summary>
    ''' The average length of the limit excess queue held on this link at the beginning of the simulation
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AverageLimitExcessQueue() As DataTypes.ScalarNode Implements IResultsQueuesAndBlocking.AverageLimitExcessQueue
        Get
            Return _AverageLimitExcessQueue
        End Get
    End Property

    Private WithEvents _ExcessQueuePenalty As DataTypes.DoubleField

    ''' <summary>
    ''' The Excess Queue Penalty
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ExcessQueuePenalty() As DataTypes.DoubleField Implements IResultsQueuesAndBlocking.ExcessQueuePenalty
        Get
            Return _ExcessQueuePenalty
        End Get
    End Property

    Private WithEvents _MaxEndOfGreenQueue As DataTypes.ScalarNode

    ''' <summary>
    ''' The maximum end of green queue, as observed in the last cycle of the simulation
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaxEndOfGreenQueue() As DataTypes.ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfGreenQueue
        Get
            Return _MaxEndOfGreenQueue
        End Get
    End Property

    Private WithEvents _MaxEndOfRedQueue As DataTypes.ScalarNode

    ''' <summary>
    ''' The maximum end of red queue, as observed in the last cycle of the simulation
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MaxEndOfRedQueue() As DataTypes.ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfRedQueue
        Get
            Return _MaxEndOfRedQueue
        End Get
    End Property

    Private WithEvents _WastedTimeStarvation As DataTypes.DoubleField

    ''' <summary>
    ''' The average time the critical lane was delayed due to starvation, i.e. it had to stop at the stopline because there were no queued cars to discharge
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WastedTimeStarvation() As DataTypes.DoubleField Implements IResultsQueuesAndBlocking.WastedTimeStarvation
        Get
            Return _WastedTimeStarvation
        End Get
    End Property

    Private WithEvents _WastedTimeBlockingBack As DataTypes.DoubleField

    ''' <summary>
    ''' The average time the critical lane was delayed because it could not discharge due to downstream queue tailback beyond the available queue storage
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WastedTimeBlockingBack() As DataTypes.DoubleField Implements IResultsQueuesAndBlocking.WastedTimeBlockingBack
        Get
            Return _WastedTimeBlockingBack
        End Get
    End Property

    Private WithEvents _WastedTimeTotal As DataTypes.DoubleField

    ''' <summary>
    ''' The total wasted time experienced by the critical lane, sum of that due to starvation plus that due to blocking back
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WastedTimeTotal() As DataTypes.DoubleField Implements IResultsQueuesAndBlocking.WastedTimeTotal
        Get
            Return _WastedTimeTotal
        End Get
    End Property

    ''' <summary>
    ''' The only boolean child. It is read and written through ReadXml/WriteXml rather than the
    ''' LoadFromXml/ToXmlValue pair used by the other twelve.
    ''' </summary>
    Private WithEvents _EstimatedBlocking As DataTypes.BoolDataItem

    ''' <summary>
    ''' Returns Nothing after Dispose, like every other child property.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EstimatedBlocking() As DataTypes.BoolDataItem Implements IResultsQueuesAndBlocking.EstimatedBlocking
        Get
            Return _EstimatedBlocking
        End Get
    End Property

    ''' <summary>
    ''' True once Dispose has run, whether or not disposing was True.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return f_IsDisposed
        End Get
    End Property

    Private f_IsDisposed As Boolean

    ''' <summary>
    ''' A second call exits at once, so each child is disposed only once. With disposing False, only
    ''' the flag is set and no child is touched. After a True dispose, every child property returns
    ''' Nothing. AddChild, WriteXml and WriteText would then throw NullReferenceException.
    ''' </summary>
    Protected Overloads Overridable Sub Dispose(ByVal disposing As Boolean)
        If f_IsDisposed Then Exit Sub

        ' Each child is disposed and then set to Nothing. Clearing the WithEvents field also
        ' unhooks OnDataChanged from it.
        If disposing Then
            '   free other state (managed objects)
            _InitialQueue.Dispose() : _InitialQueue = Nothing
            _MeanMaxQueue.Dispose() : _MeanMaxQueue = Nothing
            _MaxQueueStorage.Dispose() : _MaxQueueStorage = Nothing
            _UtilisedStorage.Dispose() : _UtilisedStorage = Nothing
            _AverageLinkExcessQueue.Dispose() : _AverageLinkExcessQueue = Nothing
            _AverageLimitExcessQueue.Dispose() : _AverageLimitExcessQueue = Nothing
            _ExcessQueuePenalty.Dispose() : _ExcessQueuePenalty = Nothing
            _MaxEndOfGreenQueue.Dispose() : _MaxEndOfGreenQueue = Nothing
            _MaxEndOfRedQueue.Dispose() : _MaxEndOfRedQueue = Nothing
            _WastedTimeStarvation.Dispose() : _WastedTimeStarvation = Nothing
            _WastedTimeBlockingBack.Dispose() : _WastedTimeBlockingBack = Nothing
            _WastedTimeTotal.Dispose() : _WastedTimeTotal = Nothing
            _EstimatedBlocking.Dispose() : _EstimatedBlocking = Nothing

            ' Dropping the parent reference means Parent and Parent1 return Nothing after
            ' disposal.
            f_Parent = Nothing
        End If

        '   Mark that this object has been disposed
        f_IsDisposed = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        '   Dispose may be called as many times as you wish
        Dispose(True)
        ' Called after Dispose(True), so the runtime skips finalization for this instance. Any
        ' cleanup therefore has to happen in the Dispose path above.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class

End Namespace
