' Holds one group of queue and blocking results beneath a CollectionResults parent as thirteen
' child value nodes: scalar nodes, double fields and a bool item. The constructors build these
' children against the "QueuesAndBlocking" schema element, taken from the parent or, when cloning,
' from a source object's schemas. Merge chains the clone constructor with AddChild to make a value
' copy under a new parent. Despite its name, WriteXml reads values in from an XML node, and
' WriteText writes them back out as element text, gated on a permission check. Every child change
' is re-raised as this object's own DataChangedEvent, so listeners need not subscribe to each
' field.
Option Strict Off
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' Consumers can read the fields through IResultsQueuesAndBlocking, while the IModelObject and
''' IHierarchyNode members let the results tree clone, load, save and dispose this node like any
''' other.
''' </summary>
Public Class CollectionResultsQueuesAndBlocking
  Implements System.IDisposable
  Implements Core.IModelObject
  Implements IResultsQueuesAndBlocking

  ''' <summary>
  ''' DataChangedForwarder raises this event for a change in any child, passing the child as sender
  ''' rather than this object. Handlers can therefore tell which field changed.
  ''' </summary>
  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
  ''' <summary>
  ''' Set once by each constructor and cleared by Dispose(True), so Parent returns Nothing after
  ''' disposal.
  ''' </summary>
  Private _Parent As CollectionResults
  Public ReadOnly Property Parent() As CollectionResults
    Get
      Return Me._Parent
    End Get
  End Property
  ''' <summary>
  ''' Kept private so IHierarchyNode callers get the parent as an IModelObject, while direct callers
  ''' use the typed Parent property; both return the same field.
  ''' </summary>
  Private ReadOnly Property ParentInterface() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Return Me._Parent
    End Get
  End Property
  ''' <summary>
  ''' Either looked up by name in the parent's schema children or shared by reference with a clone
  ''' source. WriteText passes it to the permission check that decides whether anything is written.
  ''' </summary>
  Private ReadOnly _Schema As SchemaElement
  Public ReadOnly Property Schema() As SchemaElement Implements Core.IHierarchyNode.Schema
    Get
      Return Me._Schema
    End Get
  End Property
  ''' <summary>
  ''' Each child field is declared WithEvents so the Handles clause on DataChangedForwarder attaches
  ''' to it. Assigning a new node rewires the handler, and setting the field to Nothing in Dispose
  ''' detaches it.
  ''' </summary>
  Private WithEvents _InitialQueue As ScalarNode
  <CollectionItem(True, False)> _
  Public ReadOnly Property InitialQueue() As ScalarNode Implements IResultsQueuesAndBlocking.InitialQueue
    Get
      Return Me._InitialQueue
    End Get
  End Property
  Private WithEvents _MeanMaxQueue As ScalarNode
  <CollectionItem(True, False)> _
  Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsQueuesAndBlocking.MeanMaxQueue
    Get
      Return Me._MeanMaxQueue
    End Get
  End Property
  Private WithEvents _MaxQueueStorage As ScalarNode
  <CollectionItem(True, False)> _
  Public ReadOnly Property MaxQueueStorage() As ScalarNode Implements IResultsQueuesAndBlocking.MaxQueueStorage
    Get
      Return Me._MaxQueueStorage
    End Get
  End Property
  ''' <summary>
  ''' A DoubleField rather than a ScalarNode, yet it is loaded, saved and copied through the same
  ''' LoadFromXml, ToXmlValue and CopyFrom calls as the scalar children.
  ''' </summary>
  Private WithEvents _UtilisedStorage As DoubleField
  <CollectionItem(True, False)> _
  Public ReadOnly Property UtilisedStorage() As DoubleField Implements IResultsQueuesAndBlocking.UtilisedStorage
    Get
      Return Me._UtilisedStorage
    End Get
  End Property
  Private WithEvents _AverageLinkExcessQueue As ScalarNode
  <CollectionItem(True, False)> _
  Public ReadOnly Property AverageLinkExcessQueue() As ScalarNode Implements IResultsQueuesAndBlocking.AverageLinkExcessQueue
    Get
      Return Me._AverageLinkExcessQueue
    End Get
  End Property
  Private WithEvents _AverageLimitExcessQueue As ScalarNode
  <CollectionItem(True, False)> _
  Public ReadOnly Property AverageLimitExcessQueue() As ScalarNode Implements IResultsQueuesAndBlocking.AverageLimitExcessQueue
    Get
      Return Me._AverageLimitExcessQueue
    End Get
  End Property
  Private WithEvents _ExcessQueuePenalty As DoubleField
  <CollectionItem(True, False)> _
  Public ReadOnly Property ExcessQueuePenalty() As DoubleField Implements IResultsQueuesAndBlocking.ExcessQueuePenalty
    Get
      Return Me._ExcessQueuePenalty
    End Get
  End Property
  Private WithEvents _MaxEndOfGreenQueue As ScalarNode
  <CollectionItem(True, False)> _
  Public ReadOnly Property MaxEndOfGreenQueue() As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfGreenQueue
    Get
      Return Me._MaxEndOfGreenQueue
    End Get
  End Property
  Private WithEvents _MaxEndOfRedQueue As ScalarNode
  <CollectionItem(True, False)> _
  Public ReadOnly Property MaxEndOfRedQueue() As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfRedQueue
    Get
      Return Me._MaxEndOfRedQueue
    End Get
  End Property
  Private WithEvents _WastedTimeStarvation As DoubleField
  <CollectionItem(True, False)> _
  Public ReadOnly Property WastedTimeStarvation() As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeStarvation
    Get
      Return Me._WastedTimeStarvation
    End Get
  End Property
  Private WithEvents _WastedTimeBlockingBack As DoubleField
  <CollectionItem(True, False)> _
  Public ReadOnly Property WastedTimeBlockingBack() As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeBlockingBack
    Get
      Return Me._WastedTimeBlockingBack
    End Get
  End Property
  Private WithEvents _WastedTimeTotal As DoubleField
  <CollectionItem(True, False)> _
  Public ReadOnly Property WastedTimeTotal() As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeTotal
    Get
      Return Me._WastedTimeTotal
    End Get
  End Property
  ''' <summary>
  ''' The only bool child. It is read with ReadXml and written with WriteXml instead of the
  ''' LoadFromXml and ToXmlValue pair the other children use.
  ''' </summary>
  Private WithEvents _EstimatedBlocking As BoolDataItem
  <CollectionItem(True, False)> _
  Public ReadOnly Property EstimatedBlocking() As BoolDataItem Implements IResultsQueuesAndBlocking.EstimatedBlocking
    Get
      Return Me._EstimatedBlocking
    End Get
  End Property

  ''' <summary>
  ''' Delegates with SetDefaults True, so every child gets an initialised value.
  ''' </summary>
  Public Sub New(ByVal parentIn As CollectionResults)
    Me.New(parentIn, True)
  End Sub

  ''' <summary>
  ''' The parent must not be Nothing, because its Schema is read before anything else and a null
  ''' parent raises a NullReferenceException here.
  ''' </summary>
  Public Sub New(ByVal parentIn As CollectionResults, ByVal SetDefaults As Boolean)
    Me._Parent = parentIn
    Me._Schema = Me._Parent.Schema.Children.Item("QueuesAndBlocking")
    ' Children are created by schema name, with this object as their owner, so their own change
    ' events and schema lookups resolve through this node.
    Me._InitialQueue = New ScalarNode(Me, "InitialQueue")
    Me._MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
    Me._MaxQueueStorage = New ScalarNode(Me, "MaxQueueStorage")
    Me._UtilisedStorage = New DoubleField(Me, "UtilisedStorage")
    Me._AverageLinkExcessQueue = New ScalarNode(Me, "AverageLinkExcessQueue")
    Me._AverageLimitExcessQueue = New ScalarNode(Me, "AverageLimitExcessQueue")
    Me._ExcessQueuePenalty = New DoubleField(Me, "ExcessQueuePenalty")
    Me._MaxEndOfGreenQueue = New ScalarNode(Me, "MaxEndOfGreenQueue")
    Me._MaxEndOfRedQueue = New ScalarNode(Me, "MaxEndOfRedQueue")
    Me._WastedTimeStarvation = New DoubleField(Me, "WastedTimeStarvation")
    Me._WastedTimeBlockingBack = New DoubleField(Me, "WastedTimeBlockingBack")
    Me._WastedTimeTotal = New DoubleField(Me, "WastedTimeTotal")
    Me._EstimatedBlocking = New BoolDataItem(Me, "EstimatedBlocking")
    ' When SetDefaults is False, InitializeFieldValue is skipped and each child keeps whatever its
    ' constructor gave it until WriteXml or AddChild fills it in.
    If (SetDefaults = True) Then
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._InitialQueue)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxQueueStorage)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UtilisedStorage)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AverageLinkExcessQueue)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AverageLimitExcessQueue)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ExcessQueuePenalty)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfGreenQueue)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MaxEndOfRedQueue)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WastedTimeStarvation)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WastedTimeBlockingBack)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WastedTimeTotal)
      DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._EstimatedBlocking)
    End If
  End Sub

  ''' <summary>
  ''' Copies only schema references, not values. Merge follows this constructor with AddChild to
  ''' bring the values across. itemToClone must not be disposed, since its child fields would then
  ''' be Nothing and reading their Schema would throw.
  ''' </summary>
  Public Sub New(ByVal parentIn As CollectionResults, ByVal itemToClone As CollectionResultsQueuesAndBlocking)
    Me._Parent = parentIn
    Me._Schema = itemToClone.Schema
    Me._InitialQueue = New ScalarNode(Me, itemToClone._InitialQueue.Schema)
    Me._MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
    Me._MaxQueueStorage = New ScalarNode(Me, itemToClone._MaxQueueStorage.Schema)
    Me._UtilisedStorage = New DoubleField(Me, itemToClone._UtilisedStorage.Schema)
    Me._AverageLinkExcessQueue = New ScalarNode(Me, itemToClone._AverageLinkExcessQueue.Schema)
    Me._AverageLimitExcessQueue = New ScalarNode(Me, itemToClone._AverageLimitExcessQueue.Schema)
    Me._ExcessQueuePenalty = New DoubleField(Me, itemToClone._ExcessQueuePenalty.Schema)
    Me._MaxEndOfGreenQueue = New ScalarNode(Me, itemToClone._MaxEndOfGreenQueue.Schema)
    Me._MaxEndOfRedQueue = New ScalarNode(Me, itemToClone._MaxEndOfRedQueue.Schema)
    Me._WastedTimeStarvation = New DoubleField(Me, itemToClone._WastedTimeStarvation.Schema)
    Me._WastedTimeBlockingBack = New DoubleField(Me, itemToClone._WastedTimeBlockingBack.Schema)
    Me._WastedTimeTotal = New DoubleField(Me, itemToClone._WastedTimeTotal.Schema)
    Me._EstimatedBlocking = New BoolDataItem(Me, itemToClone._EstimatedBlocking.Schema)
  End Sub

  ''' <summary>
  ''' Guards Dispose so that a second call does no work.
  ''' </summary>
  Private _IsDisposed As Boolean
  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return Me._IsDisposed
    End Get
  End Property

  ''' <summary>
  ''' With disposing True, each child is disposed and then set to Nothing, which also detaches its
  ''' WithEvents handler. Any later use of the accessors then returns Nothing. With disposing False,
  ''' only the flag is set.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If (Me._IsDisposed = False) Then
      If (disposing = True) Then
        Me._InitialQueue.Dispose()
        Me._InitialQueue = Nothing
        Me._MeanMaxQueue.Dispose()
        Me._MeanMaxQueue = Nothing
        Me._MaxQueueStorage.Dispose()
        Me._MaxQueueStorage = Nothing
        Me._UtilisedStorage.Dispose()
        Me._UtilisedStorage = Nothing
        Me._AverageLinkExcessQueue.Dispose()
        Me._AverageLinkExcessQueue = Nothing
        Me._AverageLimitExcessQueue.Dispose()
        Me._AverageLimitExcessQueue = Nothing
        Me._ExcessQueuePenalty.Dispose()
        Me._ExcessQueuePenalty = Nothing
        Me._MaxEndOfGreenQueue.Dispose()
        Me._MaxEndOfGreenQueue = Nothing
        Me._MaxEndOfRedQueue.Dispose()
        Me._MaxEndOfRedQueue = Nothing
        Me._WastedTimeStarvation.Dispose()
        Me._WastedTimeStarvation = Nothing
        Me._WastedTimeBlockingBack.Dispose()
        Me._WastedTimeBlockingBack = Nothing
        Me._WastedTimeTotal.Dispose()
        Me._WastedTimeTotal = Nothing
        Me._EstimatedBlocking.Dispose()
        Me._EstimatedBlocking = Nothing
        Me._Parent = Nothing
      End If
    End If
    ' Set outside both checks, so the object counts as disposed even on the disposing False path.
    Me._IsDisposed = True
  End Sub

  Public Sub Dispose() Implements System.IDisposable.Dispose
    Me.Dispose(True)
    ' Tells the runtime a finalizer call is no longer needed, since cleanup has already run.
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' parentIn is converted with CType, so passing an object that is not a CollectionResults throws
  ''' InvalidCastException. The result is a new node under parentIn, with the same schemas and
  ''' values as this one. This object is left unchanged, and the caller owns the copy.
  ''' </summary>
  Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim newItem As New CollectionResultsQueuesAndBlocking(CType(parentIn, CollectionResults), Me)
    ' Here AddChild acts as a value copy from the source, not as an insertion of a child node.
    newItem.AddChild(Me)
    Return newItem
  End Function

  ''' <summary>
  ''' Overwrites the value of every child with the matching child of itemToCopy, which must be a
  ''' CollectionResultsQueuesAndBlocking or the cast throws. Despite its name, "writer" is the
  ''' source being read, and both objects must still be undisposed.
  ''' </summary>
  Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    Dim writer As CollectionResultsQueuesAndBlocking = CType(itemToCopy, CollectionResultsQueuesAndBlocking)
    Me._InitialQueue.CopyFrom(writer._InitialQueue)
    Me._MeanMaxQueue.CopyFrom(writer._MeanMaxQueue)
    Me._MaxQueueStorage.CopyFrom(writer._MaxQueueStorage)
    Me._UtilisedStorage.CopyFrom(writer._UtilisedStorage)
    Me._AverageLinkExcessQueue.CopyFrom(writer._AverageLinkExcessQueue)
    Me._AverageLimitExcessQueue.CopyFrom(writer._AverageLimitExcessQueue)
    Me._ExcessQueuePenalty.CopyFrom(writer._ExcessQueuePenalty)
    Me._MaxEndOfGreenQueue.CopyFrom(writer._MaxEndOfGreenQueue)
    Me._MaxEndOfRedQueue.CopyFrom(writer._MaxEndOfRedQueue)
    Me._WastedTimeStarvation.CopyFrom(writer._WastedTimeStarvation)
    Me._WastedTimeBlockingBack.CopyFrom(writer._WastedTimeBlockingBack)
    Me._WastedTimeTotal.CopyFrom(writer._WastedTimeTotal)
    Me._EstimatedBlocking.CopyFrom(writer._EstimatedBlocking)
  End Sub

  ''' <summary>
  ''' Despite its name, this loads values from fromNode. Each child is looked up by its element name
  ''' among fromNode's direct children, and an element that is absent leaves that child's current
  ''' value untouched. For example, XML that holds only &lt;MeanMaxQueue&gt; changes MeanMaxQueue
  ''' and keeps defaults or earlier values everywhere else.
  ''' </summary>
  Public Sub WriteXml(ByVal fromNode As Xml.XmlNode) Implements Core.IModelObject.WriteXml
    Dim InitialQueue As Xml.XmlNode = fromNode.SelectSingleNode("InitialQueue")
    If (Not (InitialQueue) Is Nothing) Then
      Me._InitialQueue.LoadFromXml(InitialQueue)
    End If
    Dim MeanMaxQueue As Xml.XmlNode = fromNode.SelectSingleNode("MeanMaxQueue")
    If (Not (MeanMaxQueue) Is Nothing) Then
      Me._MeanMaxQueue.LoadFromXml(MeanMaxQueue)
    End If
    Dim MaxQueueStorage As Xml.XmlNode = fromNode.SelectSingleNode("MaxQueueStorage")
    If (Not (MaxQueueStorage) Is Nothing) Then
      Me._MaxQueueStorage.LoadFromXml(MaxQueueStorage)
    End If
    Dim UtilisedStorage As Xml.XmlNode = fromNode.SelectSingleNode("UtilisedStorage")
    If (Not (UtilisedStorage) Is Nothing) Then
      Me._UtilisedStorage.LoadFromXml(UtilisedStorage)
    End If
    Dim AverageLinkExcessQueue As Xml.XmlNode = fromNode.SelectSingleNode("AverageLinkExcessQueue")
    If (Not (AverageLinkExcessQueue) Is Nothing) Then
      Me._AverageLinkExcessQueue.LoadFromXml(AverageLinkExcessQueue)
    End If
    Dim AverageLimitExcessQueue As Xml.XmlNode = fromNode.SelectSingleNode("AverageLimitExcessQueue")
    If (Not (AverageLimitExcessQueue) Is Nothing) Then
      Me._AverageLimitExcessQueue.LoadFromXml(AverageLimitExcessQueue)
    End If
    Dim ExcessQueuePenalty As Xml.XmlNode = fromNode.SelectSingleNode("ExcessQueuePenalty")
    If (Not (ExcessQueuePenalty) Is Nothing) Then
      Me._ExcessQueuePenalty.LoadFromXml(ExcessQueuePenalty)
    End If
    Dim MaxEndOfGreenQueue As Xml.XmlNode = fromNode.SelectSingleNode("MaxEndOfGreenQueue")
    If (Not (MaxEndOfGreenQueue) Is Nothing) Then
      Me._MaxEndOfGreenQueue.LoadFromXml(MaxEndOfGreenQueue)
    End If
    Dim MaxEndOfRedQueue As Xml.XmlNode = fromNode.SelectSingleNode("MaxEndOfRedQueue")
    If (Not (MaxEndOfRedQueue) Is Nothing) Then
      Me._MaxEndOfRedQueue.LoadFromXml(MaxEndOfRedQueue)
    End If
    Dim WastedTimeStarvation As Xml.XmlNode = fromNode.SelectSingleNode("WastedTimeStarvation")
    If (Not (WastedTimeStarvation) Is Nothing) Then
      Me._WastedTimeStarvation.LoadFromXml(WastedTimeStarvation)
    End If
    Dim WastedTimeBlockingBack As Xml.XmlNode = fromNode.SelectSingleNode("WastedTimeBlockingBack")
    If (Not (WastedTimeBlockingBack) Is Nothing) Then
      Me._WastedTimeBlockingBack.LoadFromXml(WastedTimeBlockingBack)
    End If
    Dim WastedTimeTotal As Xml.XmlNode = fromNode.SelectSingleNode("WastedTimeTotal")
    If (Not (WastedTimeTotal) Is Nothing) Then
      Me._WastedTimeTotal.LoadFromXml(WastedTimeTotal)
    End If
    ' The bool child is read with ReadXml, matching the WriteXml call that WriteText uses for it.
    Dim EstimatedBlocking As Xml.XmlNode = fromNode.SelectSingleNode("EstimatedBlocking")
    If (Not (EstimatedBlocking) Is Nothing) Then
      Me._EstimatedBlocking.ReadXml(EstimatedBlocking)
    End If

  End Sub

  ''' <summary>
  ''' Serialises the group as hand-built XML text in the same element order that WriteXml reads.
  ''' </summary>
  Public Sub WriteText(ByVal textWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
    ' When the check fails, nothing is written at all, not even an empty QueuesAndBlocking
    ' element, so a reader must allow for the whole block to be missing.
    If (PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) = True) Then
      ' The outer tags use WriteLine while the inner elements use Write, so all the fields end up
      ' on one line between the opening and closing tags.
      textWriter.WriteLine("<QueuesAndBlocking>")
      Dim parameterText As String = Me._InitialQueue.ToXmlValue()
      ' An empty value gives a self-closing tag. For example, an empty InitialQueue writes
      ' "<InitialQueue/>", while a value of "3.5" writes "<InitialQueue>3.5</InitialQueue>". The
      ' value text is concatenated exactly as returned, with no escaping in this method.
      If (parameterText = "") Then
        textWriter.Write("<InitialQueue/>")
      Else
        textWriter.Write("<InitialQueue>" + parameterText + "</InitialQueue>")
      End If
      parameterText = Me._MeanMaxQueue.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<MeanMaxQueue/>")
      Else
        textWriter.Write("<MeanMaxQueue>" + parameterText + "</MeanMaxQueue>")
      End If
      parameterText = Me._MaxQueueStorage.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<MaxQueueStorage/>")
      Else
        textWriter.Write("<MaxQueueStorage>" + parameterText + "</MaxQueueStorage>")
      End If
      parameterText = Me._UtilisedStorage.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<UtilisedStorage/>")
      Else
        textWriter.Write("<UtilisedStorage>" + parameterText + "</UtilisedStorage>")
      End If
      parameterText = Me._AverageLinkExcessQueue.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<AverageLinkExcessQueue/>")
      Else
        textWriter.Write("<AverageLinkExcessQueue>" + parameterText + "</AverageLinkExcessQueue>")
      End If
      parameterText = Me._AverageLimitExcessQueue.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<AverageLimitExcessQueue/>")
      Else
        textWriter.Write("<AverageLimitExcessQueue>" + parameterText + "</AverageLimitExcessQueue>")
      End If
      parameterText = Me._ExcessQueuePenalty.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<ExcessQueuePenalty/>")
      Else
        textWriter.Write("<ExcessQueuePenalty>" + parameterText + "</ExcessQueuePenalty>")
      End If
      parameterText = Me._MaxEndOfGreenQueue.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<MaxEndOfGreenQueue/>")
      Else
        textWriter.Write("<MaxEndOfGreenQueue>" + parameterText + "</MaxEndOfGreenQueue>")
      End If
      parameterText = Me._MaxEndOfRedQueue.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<MaxEndOfRedQueue/>")
      Else
        textWriter.Write("<MaxEndOfRedQueue>" + parameterText + "</MaxEndOfRedQueue>")
      End If
      parameterText = Me._WastedTimeStarvation.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<WastedTimeStarvation/>")
      Else
        textWriter.Write("<WastedTimeStarvation>" + parameterText + "</WastedTimeStarvation>")
      End If
      parameterText = Me._WastedTimeBlockingBack.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<WastedTimeBlockingBack/>")
      Else
        textWriter.Write("<WastedTimeBlockingBack>" + parameterText + "</WastedTimeBlockingBack>")
      End If
      parameterText = Me._WastedTimeTotal.ToXmlValue()
      If (parameterText = "") Then
        textWriter.Write("<WastedTimeTotal/>")
      Else
        textWriter.Write("<WastedTimeTotal>" + parameterText + "</WastedTimeTotal>")
      End If
      ' The bool child supplies its text through WriteXml rather than ToXmlValue, but it follows
      ' the same empty-or-wrapped rule.
      parameterText = Me._EstimatedBlocking.WriteXml()
      If (parameterText = "") Then
        textWriter.Write("<EstimatedBlocking/>")
      Else
        textWriter.Write("<EstimatedBlocking>" + parameterText + "</EstimatedBlocking>")
      End If
      ' Closes the block, and because it uses WriteLine, the next writer starts on a fresh line.
      textWriter.WriteLine("</QueuesAndBlocking>")
    End If
  End Sub

  ''' <summary>
  ''' One handler serves all thirteen children through the Handles list, so a new child field needs
  ''' to be declared WithEvents and added to that list, or its changes will not reach listeners of
  ''' this node.
  ''' </summary>
  Private Sub DataChangedForwarder(ByVal sender As Core.IHierarchyNode, ByVal eventArgs As Core.IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, eventArgs)
  End Sub

End Class
End Namespace
