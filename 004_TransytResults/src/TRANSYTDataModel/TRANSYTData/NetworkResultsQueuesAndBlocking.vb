' Holds the queue and blocking results of a network results node as thirteen child data items:
' seven scalar nodes, five double fields and one boolean item, each bound to a schema name. The
' parent's schema supplies this node's schema, and each child is built against it, optionally with
' initial values. WriteXml loads values from matching XML elements, and WriteText writes them back
' out as XML-like text. Merge builds a copy under a new parent in two steps: the clone constructor
' copies the schemas, then AddChild copies the values. Change events from any child are re-raised
' as this node's own event.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' Every child is created in the constructors, and the same thirteen fields are handled in the same
''' order by Dispose, AddChild, WriteXml and WriteText, so adding a result value means touching all
''' of those places plus the Handles list of OnDataChanged.
''' </summary>
Public Class NetworkResultsQueuesAndBlocking
    Implements IDisposable
    Implements IModelObject
    Implements IResultsQueuesAndBlocking

#Region "Event"
    ''' <summary>
    ''' Raised only by OnDataChanged, so a listener attached here hears about a change in any of the
    ''' thirteen children without subscribing to each one.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region "Parent child methods"

    ''' <summary>
    ''' Set once by either constructor and cleared in Dispose, so Parent returns Nothing on a
    ''' disposed instance.
    ''' </summary>
    Private _Parent As NetworkResults
    Public ReadOnly Property Parent As NetworkResults
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent reference through the hierarchy interface, typed only as
    ''' IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
#End Region

#Region "Data Items"
    ''' <summary>
    ''' Comes either from the parent's schema child named "QueuesAndBlocking" or from the clone
    ''' source, and it is fixed after construction; WriteText passes it to the permission check that
    ''' decides whether anything is written.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
#End Region

#Region "Property"
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on OnDataChanged attaches to whatever object this
    ''' field holds; setting the field to Nothing in Dispose also detaches that handler.
    ''' </summary>
    Private WithEvents _InitialQueue As ScalarNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property InitialQueue As ScalarNode Implements IResultsQueuesAndBlocking.InitialQueue
        Get
            Return _InitialQueue
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _MeanMaxQueue As ScalarNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property MeanMaxQueue As ScalarNode Implements IResultsQueuesAndBlocking.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _MaxQueueStorage As ScalarNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property MaxQueueStorage As ScalarNode Implements IResultsQueuesAndBlocking.MaxQueueStorage
        Get
            Return _MaxQueueStorage
        End Get
    End Property
#End Region

#Region "Property"
    ''' <summary>
    ''' A DoubleField rather than a ScalarNode, but it is loaded, copied, serialized and disposed
    ''' through the same method names, so the surrounding code treats both kinds alike.
    ''' </summary>
    Private WithEvents _UtilisedStorage As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property UtilisedStorage As DoubleField Implements IResultsQueuesAndBlocking.UtilisedStorage
        Get
            Return _UtilisedStorage
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _AverageLinkExcessQueue As ScalarNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property AverageLinkExcessQueue As ScalarNode Implements IResultsQueuesAndBlocking.AverageLinkExcessQueue
        Get
            Return _AverageLinkExcessQueue
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _AverageLimitExcessQueue As ScalarNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property AverageLimitExcessQueue As ScalarNode Implements IResultsQueuesAndBlocking.AverageLimitExcessQueue
        Get
            Return _AverageLimitExcessQueue
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _ExcessQueuePenalty As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property ExcessQueuePenalty As DoubleField Implements IResultsQueuesAndBlocking.ExcessQueuePenalty
        Get
            Return _ExcessQueuePenalty
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _MaxEndOfGreenQueue As ScalarNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property MaxEndOfGreenQueue As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfGreenQueue
        Get
            Return _MaxEndOfGreenQueue
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _MaxEndOfRedQueue As ScalarNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property MaxEndOfRedQueue As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfRedQueue
        Get
            Return _MaxEndOfRedQueue
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _WastedTimeStarvation As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property WastedTimeStarvation As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeStarvation
        Get
            Return _WastedTimeStarvation
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _WastedTimeBlockingBack As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property WastedTimeBlockingBack As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeBlockingBack
        Get
            Return _WastedTimeBlockingBack
        End Get
    End Property
#End Region

#Region "Property"
    Private WithEvents _WastedTimeTotal As DoubleField
    <CollectionItem(True, False)> _
    Public ReadOnly Property WastedTimeTotal As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeTotal
        Get
            Return _WastedTimeTotal
        End Get
    End Property
#End Region

#Region "Property"
    ''' <summary>
    ''' The only boolean child, and the only one whose XML goes through ReadXml and WriteXml instead
    ''' of LoadFromXml and ToXmlValue.
    ''' </summary>
    Private WithEvents _EstimatedBlocking As BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property EstimatedBlocking As BoolDataItem Implements IResultsQueuesAndBlocking.EstimatedBlocking
        Get
            Return _EstimatedBlocking
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Shorthand for building a fresh node with every child initialised.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read straight away to find the
    ''' "QueuesAndBlocking" child schema. The name strings given to each child are the same names
    ''' that WriteXml looks up and WriteText emits, so renaming one here without the others breaks
    ''' the round trip.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkResults, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = _Parent.Schema.Children.Item("QueuesAndBlocking")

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

        ' When SetDefaults is False the initialisation calls are skipped, so the children hold
        ' only what their own constructors give until WriteXml or AddChild fills them.
        If SetDefaults = True Then
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_InitialQueue)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxQueueStorage)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLinkExcessQueue)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLimitExcessQueue)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessQueuePenalty)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfGreenQueue)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfRedQueue)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeStarvation)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeBlockingBack)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeTotal)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_EstimatedBlocking)
        End If
    End Sub

    ''' <summary>
    ''' Copies only the schemas of the source and its children, not their values; Merge follows this
    ''' with AddChild to copy the values. itemToClone must not be disposed, since Dispose sets its
    ''' child fields to Nothing and reading their Schema would then fail.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkResults, ByVal itemToClone As NetworkResultsQueuesAndBlocking)
        _Parent = parentIn
        _Schema = itemToClone.Schema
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
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Guards Dispose against running twice and backs IsDisposed.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me.disposedValue
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' A second call skips the child disposal entirely, so children that are already Nothing
        ' are never touched.
        If Not Me.disposedValue Then
            ' With disposing False, nothing is released and only the disposed flag is set.
            If disposing Then
                Call _InitialQueue.Dispose()
                _InitialQueue = Nothing

                Call _MeanMaxQueue.Dispose()
                _MeanMaxQueue = Nothing

                Call _MaxQueueStorage.Dispose()
                _MaxQueueStorage = Nothing

                Call _UtilisedStorage.Dispose()
                _UtilisedStorage = Nothing

                Call _AverageLinkExcessQueue.Dispose()
                _AverageLinkExcessQueue = Nothing

                Call _AverageLimitExcessQueue.Dispose()
                _AverageLimitExcessQueue = Nothing

                Call _ExcessQueuePenalty.Dispose()
                _ExcessQueuePenalty = Nothing

                Call _MaxEndOfGreenQueue.Dispose()
                _MaxEndOfGreenQueue = Nothing

                Call _MaxEndOfRedQueue.Dispose()
                _MaxEndOfRedQueue = Nothing

                Call _WastedTimeStarvation.Dispose()
                _WastedTimeStarvation = Nothing

                Call _WastedTimeBlockingBack.Dispose()
                _WastedTimeBlockingBack = Nothing

                Call _WastedTimeTotal.Dispose()
                _WastedTimeTotal = Nothing

                Call _EstimatedBlocking.Dispose()
                _EstimatedBlocking = Nothing

                ' Cleared after the children, so the node no longer refers up the tree once
                ' disposed.
                _Parent = Nothing
            End If
        End If

        ' Set whether or not disposing was True, so IsDisposed reports True after any call.
        Me.disposedValue = True
    End Sub

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime this object needs no finalization once it has been disposed.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Clone"
    ''' <summary>
    ''' parentIn must be a NetworkResults or the CType throws an InvalidCastException. The new
    ''' object gets this node's schemas from the clone constructor, then this node's values through
    ''' AddChild. Me is left unchanged and the caller owns the returned copy.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim typedParent As NetworkResults = CType(parentIn, NetworkResults)
        Dim NewObject As New NetworkResultsQueuesAndBlocking(typedParent, Me)
        NewObject.AddChild(Me)
        Return NewObject
    End Function

    ''' <summary>
    ''' Despite the name, this adds no node: it copies each child value from another instance of
    ''' this same class into the matching existing child. Any other type makes the CType throw, and
    ''' both instances must still have their children, so neither may be disposed.
    ''' </summary>
    Public Sub AddChild(ByVal itemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim typedItemToClone As NetworkResultsQueuesAndBlocking = CType(itemToClone, NetworkResultsQueuesAndBlocking)

        Call Me._InitialQueue.CopyFrom(typedItemToClone._InitialQueue)

        Call Me._MeanMaxQueue.CopyFrom(typedItemToClone._MeanMaxQueue)

        Call Me._MaxQueueStorage.CopyFrom(typedItemToClone._MaxQueueStorage)

        Call Me._UtilisedStorage.CopyFrom(typedItemToClone._UtilisedStorage)

        Call Me._AverageLinkExcessQueue.CopyFrom(typedItemToClone._AverageLinkExcessQueue)

        Call Me._AverageLimitExcessQueue.CopyFrom(typedItemToClone._AverageLimitExcessQueue)

        Call Me._ExcessQueuePenalty.CopyFrom(typedItemToClone._ExcessQueuePenalty)

        Call Me._MaxEndOfGreenQueue.CopyFrom(typedItemToClone._MaxEndOfGreenQueue)

        Call Me._MaxEndOfRedQueue.CopyFrom(typedItemToClone._MaxEndOfRedQueue)

        Call Me._WastedTimeStarvation.CopyFrom(typedItemToClone._WastedTimeStarvation)

        Call Me._WastedTimeBlockingBack.CopyFrom(typedItemToClone._WastedTimeBlockingBack)

        Call Me._WastedTimeTotal.CopyFrom(typedItemToClone._WastedTimeTotal)

        Call Me._EstimatedBlocking.CopyFrom(typedItemToClone._EstimatedBlocking)

    End Sub

#End Region

#Region "XML Loader"
    ''' <summary>
    ''' Despite the name, this reads values in. Each SelectSingleNode call with a bare name finds
    ''' the first direct child element of that name under xmlNode. A missing element leaves that
    ''' child unchanged, so partial XML keeps the earlier values. For example, XML holding only a
    ''' MeanMaxQueue element updates just MeanMaxQueue, and the other twelve keep their current
    ''' values.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim currentNode As XmlNode

        currentNode = xmlNode.SelectSingleNode("InitialQueue")
        If Not currentNode Is Nothing Then
            Call _InitialQueue.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("MeanMaxQueue")
        If Not currentNode Is Nothing Then
            Call _MeanMaxQueue.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("MaxQueueStorage")
        If Not currentNode Is Nothing Then
            Call _MaxQueueStorage.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("UtilisedStorage")
        If Not currentNode Is Nothing Then
            Call _UtilisedStorage.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("AverageLinkExcessQueue")
        If Not currentNode Is Nothing Then
            Call _AverageLinkExcessQueue.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("AverageLimitExcessQueue")
        If Not currentNode Is Nothing Then
            Call _AverageLimitExcessQueue.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("ExcessQueuePenalty")
        If Not currentNode Is Nothing Then
            Call _ExcessQueuePenalty.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("MaxEndOfGreenQueue")
        If Not currentNode Is Nothing Then
            Call _MaxEndOfGreenQueue.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("MaxEndOfRedQueue")
        If Not currentNode Is Nothing Then
            Call _MaxEndOfRedQueue.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("WastedTimeStarvation")
        If Not currentNode Is Nothing Then
            Call _WastedTimeStarvation.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("WastedTimeBlockingBack")
        If Not currentNode Is Nothing Then
            Call _WastedTimeBlockingBack.LoadFromXml(currentNode)
        End If
        currentNode = xmlNode.SelectSingleNode("WastedTimeTotal")
        If Not currentNode Is Nothing Then
            Call _WastedTimeTotal.LoadFromXml(currentNode)
        End If
        ' The boolean child reads its element through ReadXml, matching the WriteXml call that
        ' WriteText makes for it.
        currentNode = xmlNode.SelectSingleNode("EstimatedBlocking")
        If Not currentNode Is Nothing Then
            Call _EstimatedBlocking.ReadXml(currentNode)
        End If
    End Sub

#End Region

#Region "Save to text file."
    ''' <summary>
    ''' When the permission check on this node's schema fails, nothing is written, not even the
    ''' wrapper tags. Otherwise the opening and closing tags are written with WriteLine and each
    ''' child with Write, so all thirteen child elements end up on one line between them, in the
    ''' same fixed order WriteXml reads. Child strings are concatenated as returned, with no
    ''' escaping done here.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = True Then
            streamWriter.WriteLine("<QueuesAndBlocking>")
            Dim DataString As String

            DataString = _InitialQueue.ToXmlValue()
            ' An empty value becomes a self-closing element rather than being left out, so
            ' WriteXml later still finds the element and passes it to LoadFromXml. For example, ""
            ' gives <InitialQueue/>, while a value string V gives <InitialQueue>V</InitialQueue>.
            If DataString = "" Then
                streamWriter.Write("<InitialQueue/>")
            Else
                streamWriter.Write("<InitialQueue>" & DataString & "</InitialQueue>")
            End If

            DataString = _MeanMaxQueue.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<MeanMaxQueue/>")
            Else
                streamWriter.Write("<MeanMaxQueue>" & DataString & "</MeanMaxQueue>")
            End If

            DataString = _MaxQueueStorage.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<MaxQueueStorage/>")
            Else
                streamWriter.Write("<MaxQueueStorage>" & DataString & "</MaxQueueStorage>")
            End If

            ' Same empty-or-wrapped rule as the scalar children, applied to a DoubleField value.
            DataString = _UtilisedStorage.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<UtilisedStorage/>")
            Else
                streamWriter.Write("<UtilisedStorage>" & DataString & "</UtilisedStorage>")
            End If

            DataString = _AverageLinkExcessQueue.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<AverageLinkExcessQueue/>")
            Else
                streamWriter.Write("<AverageLinkExcessQueue>" & DataString & "</AverageLinkExcessQueue>")
            End If

            DataString = _AverageLimitExcessQueue.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<AverageLimitExcessQueue/>")
            Else
                streamWriter.Write("<AverageLimitExcessQueue>" & DataString & "</AverageLimitExcessQueue>")
            End If

            DataString = _ExcessQueuePenalty.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<ExcessQueuePenalty/>")
            Else
                streamWriter.Write("<ExcessQueuePenalty>" & DataString & "</ExcessQueuePenalty>")
            End If

            DataString = _MaxEndOfGreenQueue.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<MaxEndOfGreenQueue/>")
            Else
                streamWriter.Write("<MaxEndOfGreenQueue>" & DataString & "</MaxEndOfGreenQueue>")
            End If

            DataString = _MaxEndOfRedQueue.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<MaxEndOfRedQueue/>")
            Else
                streamWriter.Write("<MaxEndOfRedQueue>" & DataString & "</MaxEndOfRedQueue>")
            End If

            DataString = _WastedTimeStarvation.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<WastedTimeStarvation/>")
            Else
                streamWriter.Write("<WastedTimeStarvation>" & DataString & "</WastedTimeStarvation>")
            End If

            DataString = _WastedTimeBlockingBack.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<WastedTimeBlockingBack/>")
            Else
                streamWriter.Write("<WastedTimeBlockingBack>" & DataString & "</WastedTimeBlockingBack>")
            End If

            DataString = _WastedTimeTotal.ToXmlValue()
            If DataString = "" Then
                streamWriter.Write("<WastedTimeTotal/>")
            Else
                streamWriter.Write("<WastedTimeTotal>" & DataString & "</WastedTimeTotal>")
            End If

            ' The boolean child's text comes from its WriteXml method, not ToXmlValue, but the
            ' empty-value rule is the same.
            DataString = _EstimatedBlocking.WriteXml()
            If DataString = "" Then
                streamWriter.Write("<EstimatedBlocking/>")
            Else
                streamWriter.Write("<EstimatedBlocking>" & DataString & "</EstimatedBlocking>")
            End If


            ' Written with WriteLine, so the wrapper ends its line and the next section written to
            ' the stream starts on a new one.
            streamWriter.WriteLine("</QueuesAndBlocking>")
        End If
    End Sub
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Passes on the original item and arguments unchanged, so listeners can tell which child
    ''' changed; any child that is Nothing is detached from this handler.
    ''' </summary>
    Private Sub OnDataChanged(ByVal item As IHierarchyNode, ByVal value As IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent
        RaiseEvent DataChangedEvent(item, value)
    End Sub
#End Region


End Class
End Namespace
