' Holds one set of queue and blocking results as thirteen child data nodes: seven ScalarNode, five
' DoubleField and one BoolDataItem, all owned by a NormalResults parent. The constructors build
' the nodes, either from names under the parent's "QueuesAndBlocking" schema or from another
' instance's schemas. Merge pairs the cloning constructor with AddChild to copy values into a new
' instance. WriteXml loads values from child elements of an XmlNode, and WriteText writes them out
' as XML text. Every child's DataChangedEvent is forwarded through this object's own event, and
' Dispose releases all the nodes.
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Serialization
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' The thirteen result properties are read-only, so the child nodes are replaced only by the
''' constructors and cleared only by Dispose; callers change values through the nodes themselves.
''' </summary>
Public Class NormalQueuesAndBlocking
    Implements IModelObject, IDisposable, IResultsQueuesAndBlocking

    ''' <summary>
    ''' WithEvents lets the Handles clause on RaiseEvent_DataChanged subscribe to each node, and
    ''' assigning Nothing to one of these fields detaches that subscription again.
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
    ''' Raised with the arguments of whichever child node changed, so listeners receive the child
    ''' node as sender rather than this object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Assigned by both constructors and set to Nothing in Dispose, after which Parent returns
    ''' Nothing.
    ''' </summary>
    Private _parent As NormalResults

    Public ReadOnly Property Parent As NormalResults
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Private, so this same parent is reachable as an IModelObject only through the IHierarchyNode
    ''' interface.
    ''' </summary>
    Private ReadOnly Property ModelObject_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Looked up from the parent's schema or shared with a cloned instance; WriteText checks it
    ''' before writing anything.
    ''' </summary>
    Private ReadOnly classSchema As SchemaElement

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return classSchema
        End Get
    End Property

    ''' <summary>
    ''' Each of these getters returns the live child node, so edits made through it change this
    ''' object directly.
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
    ''' Defaults SetDefaults to True, so every node gets its initial value.
    ''' </summary>
    Public Sub New(parentIn As NormalResults)

        MyClass.New(parentIn, True)

    End Sub

    Public Sub New(parentIn As NormalResults, SetDefaults As Boolean)

        ' The parent must be assigned before the schema lookup below, because that lookup reads
        ' _parent.Schema; a Nothing parent fails there with a NullReferenceException.
        _parent = parentIn
        classSchema = _parent.Schema.Children("QueuesAndBlocking")

        ' Each node receives this object as its owner plus the element name that WriteXml and
        ' WriteText also use for it.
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

        ' With False, the nodes are left exactly as their constructors made them, without the
        ' InitializeFieldValue call.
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

    ''' <summary>
    ''' Builds a structural copy that reuses the source's schema objects but copies no values and
    ''' applies no defaults; Merge fills in the values afterwards through AddChild.
    ''' </summary>
    Public Sub New(parentIn As NormalResults, itemToClone As NormalQueuesAndBlocking)

        _parent = parentIn
        ' The schema is taken from the source rather than from parentIn, so parentIn's own schema
        ' is never consulted here.
        classSchema = itemToClone.Schema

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

    Private _disposed As Boolean

    ''' <summary>
    ''' Becomes True after either Dispose overload has run once.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property

    ''' <summary>
    ''' Standard dispose pattern: child nodes are released only when disposing is True, and the
    ''' _disposed guard makes repeat calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                ' Free other state (managed objects).

                _InitialQueue.Dispose()
                ' Setting the WithEvents field to Nothing also unhooks RaiseEvent_DataChanged from
                ' the disposed node.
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

                ' Dropping the parent reference means Parent and the interface parent return
                ' Nothing from here on.
                _parent = Nothing
            End If

        End If
        ' The flag is set outside the If. A call with disposing False therefore marks the object
        ' disposed without releasing the nodes, and a later Dispose(True) then skips them.
        _disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this instance, since cleanup has
        ' been done.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Produces a fresh instance under parentModelObject that carries this object's schemas and
    ''' values. CType throws InvalidCastException if the new parent is not a NormalResults.
    ''' </summary>
    Public Function Merge(parentModelObject As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newParent As NormalResults = CType(parentModelObject, NormalResults)
        ' The cloning constructor copies only the schemas, so the values are still unset at this
        ' point.
        Dim newObject As New NormalQueuesAndBlocking(newParent, Me)
        ' Copies this object's values into the clone; this object itself is left unchanged and is
        ' not attached to anything.
        newObject.AddChild(Me)

        Return newObject
    End Function

    ''' <summary>
    ''' This copies every field value from another NormalQueuesAndBlocking in place. It does not add a
    ''' child object. CType throws if the argument is of any other type. ScalarNode fields use
    ''' Assign, while DoubleField and BoolDataItem fields use CopyFrom.
    ''' </summary>
    Public Sub AddChild(itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' A source that is not a NormalQueuesAndBlocking throws InvalidCastException before any
        ' field is touched, so a bad argument leaves this object unchanged.
        Dim itemIn As NormalQueuesAndBlocking = CType(itemToCopy, NormalQueuesAndBlocking)

        ' Every field, of all three node types, is copied with CopyFrom in the same order. A
        ' disposed source has Nothing in these fields and fails on the first line.
        _InitialQueue.CopyFrom(itemIn._InitialQueue)
        _MeanMaxQueue.CopyFrom(itemIn._MeanMaxQueue)
        _MaxQueueStorage.CopyFrom(itemIn._MaxQueueStorage)
        _UtilisedStorage.CopyFrom(itemIn._UtilisedStorage)
        _AverageLinkExcessQueue.CopyFrom(itemIn._AverageLinkExcessQueue)
        _AverageLimitExcessQueue.CopyFrom(itemIn._AverageLimitExcessQueue)
        _ExcessQueuePenalty.CopyFrom(itemIn._ExcessQueuePenalty)
        _MaxEndOfGreenQueue.CopyFrom(itemIn._MaxEndOfGreenQueue)
        _MaxEndOfRedQueue.CopyFrom(itemIn._MaxEndOfRedQueue)
        _WastedTimeStarvation.CopyFrom(itemIn._WastedTimeStarvation)
        _WastedTimeBlockingBack.CopyFrom(itemIn._WastedTimeBlockingBack)
        _WastedTimeTotal.CopyFrom(itemIn._WastedTimeTotal)
        _EstimatedBlocking.CopyFrom(itemIn._EstimatedBlocking)
    End Sub


    ''' <summary>
    ''' Despite its name, this reads: each value is loaded from the matching direct child element of
    ''' nodeIn.
    ''' </summary>
    Public Sub WriteXml(nodeIn As XmlNode) Implements IModelObject.WriteXml
        ' A missing child element leaves that node's current value as it was. For example, a node
        ' holding only InitialQueue updates just that one value.
        Dim node As XmlNode = nodeIn.SelectSingleNode("InitialQueue")
        If node IsNot Nothing Then
            _InitialQueue.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("MeanMaxQueue")
        If node IsNot Nothing Then
            _MeanMaxQueue.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("MaxQueueStorage")
        If node IsNot Nothing Then
            _MaxQueueStorage.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("UtilisedStorage")
        If node IsNot Nothing Then
            _UtilisedStorage.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("AverageLinkExcessQueue")
        If node IsNot Nothing Then
            _AverageLinkExcessQueue.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("AverageLimitExcessQueue")
        If node IsNot Nothing Then
            _AverageLimitExcessQueue.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("ExcessQueuePenalty")
        If node IsNot Nothing Then
            _ExcessQueuePenalty.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("MaxEndOfGreenQueue")
        If node IsNot Nothing Then
            _MaxEndOfGreenQueue.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("MaxEndOfRedQueue")
        If node IsNot Nothing Then
            _MaxEndOfRedQueue.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("WastedTimeStarvation")
        If node IsNot Nothing Then
            _WastedTimeStarvation.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("WastedTimeBlockingBack")
        If node IsNot Nothing Then
            _WastedTimeBlockingBack.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("WastedTimeTotal")
        If node IsNot Nothing Then
            _WastedTimeTotal.LoadFromXml(node)
        End If

        node = nodeIn.SelectSingleNode("EstimatedBlocking")
        If node IsNot Nothing Then
            ' EstimatedBlocking is read with ReadXml instead of LoadFromXml, matching the WriteXml
            ' call WriteText uses to write it.
            _EstimatedBlocking.ReadXml(node)
        End If
    End Sub

    ''' <summary>
    ''' Writes the results as an XML fragment to the stream. When PermittedTrafficChecker rejects
    ''' classSchema, nothing at all is written, not even the wrapper element.
    ''' </summary>
    Public Sub WriteText(streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, classSchema) Then

            ' Only the opening and closing tags use WriteLine, so all thirteen field elements land
            ' together on one line between them.
            streamWriter.WriteLine("<QueuesAndBlocking>")

            ' An empty value string becomes a self-closing element. For example, "" gives
            ' "<InitialQueue/>", while a value string "3" gives "<InitialQueue>3</InitialQueue>".
            Dim valueString As String = _InitialQueue.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<InitialQueue/>")
            Else
                streamWriter.Write("<InitialQueue>" + valueString + "</InitialQueue>")
            End If

            valueString = _MeanMaxQueue.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<MeanMaxQueue/>")
            Else
                streamWriter.Write("<MeanMaxQueue>" + valueString + "</MeanMaxQueue>")
            End If

            valueString = _MaxQueueStorage.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<MaxQueueStorage/>")
            Else
                streamWriter.Write("<MaxQueueStorage>" + valueString + "</MaxQueueStorage>")
            End If

            valueString = _UtilisedStorage.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<UtilisedStorage/>")
            Else
                streamWriter.Write("<UtilisedStorage>" + valueString + "</UtilisedStorage>")
            End If

            valueString = _AverageLinkExcessQueue.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<AverageLinkExcessQueue/>")
            Else
                streamWriter.Write("<AverageLinkExcessQueue>" + valueString + "</AverageLinkExcessQueue>")
            End If

            valueString = _AverageLimitExcessQueue.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<AverageLimitExcessQueue/>")
            Else
                streamWriter.Write("<AverageLimitExcessQueue>" + valueString + "</AverageLimitExcessQueue>")
            End If

            valueString = _ExcessQueuePenalty.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<ExcessQueuePenalty/>")
            Else
                streamWriter.Write("<ExcessQueuePenalty>" + valueString + "</ExcessQueuePenalty>")
            End If

            valueString = _MaxEndOfGreenQueue.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<MaxEndOfGreenQueue/>")
            Else
                streamWriter.Write("<MaxEndOfGreenQueue>" + valueString + "</MaxEndOfGreenQueue>")
            End If

            valueString = _MaxEndOfRedQueue.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<MaxEndOfRedQueue/>")
            Else
                streamWriter.Write("<MaxEndOfRedQueue>" + valueString + "</MaxEndOfRedQueue>")
            End If

            valueString = _WastedTimeStarvation.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<WastedTimeStarvation/>")
            Else
                streamWriter.Write("<WastedTimeStarvation>" + valueString + "</WastedTimeStarvation>")
            End If

            valueString = _WastedTimeBlockingBack.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<WastedTimeBlockingBack/>")
            Else
                streamWriter.Write("<WastedTimeBlockingBack>" + valueString + "</WastedTimeBlockingBack>")
            End If

            valueString = _WastedTimeTotal.ToXmlValue()
            If valueString = "" Then
                streamWriter.Write("<WastedTimeTotal/>")
            Else
                streamWriter.Write("<WastedTimeTotal>" + valueString + "</WastedTimeTotal>")
            End If

            ' For the boolean item, the string comes from its WriteXml rather than ToXmlValue, but
            ' the same empty-or-wrapped rule applies.
            valueString = _EstimatedBlocking.WriteXml()
            If valueString = "" Then
                streamWriter.Write("<EstimatedBlocking/>")
            Else
                streamWriter.Write("<EstimatedBlocking>" + valueString + "</EstimatedBlocking>")
            End If

            ' The element order written here matches the order WriteXml reads, though WriteXml
            ' looks each element up by name and does not rely on order.
            streamWriter.WriteLine("</QueuesAndBlocking>")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all thirteen nodes through the Handles list. A node added without a
    ''' matching entry here would not be forwarded.
    ''' </summary>
    Private Sub RaiseEvent_DataChanged(interfaceObjectIn As IHierarchyNode, e As IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent

        ' The sender and arguments are passed through unchanged, so listeners can tell which
        ' result node changed.
        RaiseEvent DataChangedEvent(interfaceObjectIn, e)
    End Sub


End Class
End Namespace
