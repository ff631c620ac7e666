Option Strict On
Option Explicit On

Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Utilities.DataModelUtilities.UtilDataModel
Imports DataTypes
Imports Core
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' Holds the thirteen queue and blocking results of one link. This object creates each value,
''' passes on its changes and disposes it.
''' </summary>
Public Class LinkQueuesAndBlocking
Implements IDisposable, IModelObject, IResultsQueuesAndBlocking


  ''' <summary>
  ''' Builds a new result set and applies each value's defaults.
  ''' </summary>
  Public Sub New(ByVal parentIn As LinkResults)
    Me.New(parentIn, True)
  End Sub


  ''' <summary>
  ''' Pass SetDefaults as False when every value is about to be overwritten, for example by loading
  ''' XML. That way defaults are not applied only to be replaced.
  ''' </summary>
  Public Sub New(ByVal parentIn As LinkResults, ByVal SetDefaults As Boolean)
    MyBase.New()

    ' The parent must be stored before the schema lookup below, which reads from it. A Nothing
    ' parent fails there with NullReferenceException.
    m_Parent = parentIn
    m_Schema = m_Parent.Schema.Children("QueuesAndBlocking")

    ' Each value takes Me as its owner. The fields are declared WithEvents, so each assignment
    ' also connects the value's DataChanged to CalcedPropertyChanged.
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

    ' When SetDefaults is False, the values stay exactly as their constructors left them.
    If SetDefaults Then
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_InitialQueue) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxQueueStorage) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UtilisedStorage) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLinkExcessQueue) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageLimitExcessQueue) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessQueuePenalty) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfGreenQueue) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfRedQueue) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeStarvation) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeBlockingBack) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WastedTimeTotal) 
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EstimatedBlocking) 
    End If
  End Sub


  ''' <summary>
  ''' Copies only structure from itemToClone: the same schema for this object and for each value. No
  ''' values and no defaults are carried over. Merge fills the values afterwards through AddChild.
  ''' </summary>
  Public Sub New(ByVal parentIn As LinkResults, ByVal itemToClone As LinkQueuesAndBlocking)
    MyBase.New()
    m_Parent = parentIn
    m_Schema = itemToClone.Schema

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
  ''' A second call does nothing, because m_Disposed is checked first.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.m_Disposed Then

      ' Setting each WithEvents field to Nothing also disconnects its DataChanged handler, so a
      ' released value can no longer raise events through this object. After this, every value
      ' property and Parent return Nothing.
      If disposing Then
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
        m_Parent = Nothing
      End If
    End If
    m_Disposed = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub


  ''' <summary>
  ''' Returns a new object under parentIn that holds a copy of this object's values. This object is
  ''' neither changed nor moved to the new parent. If parentIn is not a LinkResults, DirectCast
  ''' throws InvalidCastException.
  ''' </summary>
  Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
    Dim newParent As LinkResults = DirectCast(parentIn, LinkResults)
    ' The clone has the same schemas as this object but no values yet.
    Dim clone As New LinkQueuesAndBlocking(newParent, Me)
    ' Copies this object's values into the clone.
    clone.AddChild(Me)
    Return clone
  End Function

  ''' <summary>
  ''' Overwrites every value of this object with the matching value of source. Nothing is added or
  ''' combined. If source is not a LinkQueuesAndBlocking, DirectCast throws InvalidCastException. A
  ''' disposed source fails with NullReferenceException because its values are Nothing.
  ''' </summary>
  Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
    Dim sourceTyped As LinkQueuesAndBlocking = DirectCast(source, LinkQueuesAndBlocking)
    Me._InitialQueue.CopyFrom(sourceTyped._InitialQueue)
    Me._MeanMaxQueue.CopyFrom(sourceTyped._MeanMaxQueue)
    Me._MaxQueueStorage.CopyFrom(sourceTyped._MaxQueueStorage)
    Me._UtilisedStorage.CopyFrom(sourceTyped._UtilisedStorage)
    Me._AverageLinkExcessQueue.CopyFrom(sourceTyped._AverageLinkExcessQueue)
    Me._AverageLimitExcessQueue.CopyFrom(sourceTyped._AverageLimitExcessQueue)
    Me._ExcessQueuePenalty.CopyFrom(sourceTyped._ExcessQueuePenalty)
    Me._MaxEndOfGreenQueue.CopyFrom(sourceTyped._MaxEndOfGreenQueue)
    Me._MaxEndOfRedQueue.CopyFrom(sourceTyped._MaxEndOfRedQueue)
    Me._WastedTimeStarvation.CopyFrom(sourceTyped._WastedTimeStarvation)
    Me._WastedTimeBlockingBack.CopyFrom(sourceTyped._WastedTimeBlockingBack)
    Me._WastedTimeTotal.CopyFrom(sourceTyped._WastedTimeTotal)
    Me._EstimatedBlocking.CopyFrom(sourceTyped._EstimatedBlocking)
  End Sub


  ''' <summary>
  ''' Despite its name, this reads. It loads each value from the child element of xmlNode with the
  ''' same name. If an element is missing, that value keeps its default or earlier content. The
  ''' order of elements in the XML does not matter, since each one is looked up by name.
  ''' </summary>
  Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml


    ' A plain name in SelectSingleNode matches only direct children of xmlNode. If several
    ' children share the name, only the first is read.
    Dim subNode As XmlNode = xmlNode.SelectSingleNode("InitialQueue")
    If subNode IsNot Nothing Then
      Me._InitialQueue.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("MeanMaxQueue")
    If subNode IsNot Nothing Then
      Me._MeanMaxQueue.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("MaxQueueStorage")
    If subNode IsNot Nothing Then
      Me._MaxQueueStorage.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("UtilisedStorage")
    If subNode IsNot Nothing Then
      Me._UtilisedStorage.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("AverageLinkExcessQueue")
    If subNode IsNot Nothing Then
      Me._AverageLinkExcessQueue.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("AverageLimitExcessQueue")
    If subNode IsNot Nothing Then
      Me._AverageLimitExcessQueue.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("ExcessQueuePenalty")
    If subNode IsNot Nothing Then
      Me._ExcessQueuePenalty.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("MaxEndOfGreenQueue")
    If subNode IsNot Nothing Then
      Me._MaxEndOfGreenQueue.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("MaxEndOfRedQueue")
    If subNode IsNot Nothing Then
      Me._MaxEndOfRedQueue.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("WastedTimeStarvation")
    If subNode IsNot Nothing Then
      Me._WastedTimeStarvation.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("WastedTimeBlockingBack")
    If subNode IsNot Nothing Then
      Me._WastedTimeBlockingBack.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("WastedTimeTotal")
    If subNode IsNot Nothing Then
      Me._WastedTimeTotal.LoadFromXml(subNode)
    End If


    subNode = xmlNode.SelectSingleNode("EstimatedBlocking")
    If subNode IsNot Nothing Then
      ' The BoolDataItem is read through ReadXml, while the other values use LoadFromXml.
      Me._EstimatedBlocking.ReadXml(subNode)
    End If

  End Sub

  ''' <summary>
  ''' Writes the values as XML text in a fixed order, but only when PermittedTrafficChecker allows
  ''' this schema. Otherwise nothing at all is written, not even the wrapping element.
  ''' </summary>
  Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText


    If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
      streamWriter.WriteLine("<QueuesAndBlocking>")
      Dim attValue As String

      ' An empty value becomes a self-closing element. Any other value is written between tags, so
      ' a value of 12 gives "<InitialQueue>12</InitialQueue>". The inner elements use Write, not
      ' WriteLine, so they all end up on one line between the wrapper lines.
      attValue = Me._InitialQueue.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<InitialQueue/>")
      Else
        streamWriter.Write("<InitialQueue>" & attValue & "</InitialQueue>")
      End If

      attValue = Me._MeanMaxQueue.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<MeanMaxQueue/>")
      Else
        streamWriter.Write("<MeanMaxQueue>" & attValue & "</MeanMaxQueue>")
      End If

      attValue = Me._MaxQueueStorage.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<MaxQueueStorage/>")
      Else
        streamWriter.Write("<MaxQueueStorage>" & attValue & "</MaxQueueStorage>")
      End If

      ' DoubleField values become text through ToXmlValue. The ScalarNode and BoolDataItem values
      ' use WriteXml.
      attValue = Me._UtilisedStorage.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<UtilisedStorage/>")
      Else
        streamWriter.Write("<UtilisedStorage>" & attValue & "</UtilisedStorage>")
      End If

      attValue = Me._AverageLinkExcessQueue.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<AverageLinkExcessQueue/>")
      Else
        streamWriter.Write("<AverageLinkExcessQueue>" & attValue & "</AverageLinkExcessQueue>")
      End If

      attValue = Me._AverageLimitExcessQueue.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<AverageLimitExcessQueue/>")
      Else
        streamWriter.Write("<AverageLimitExcessQueue>" & attValue & "</AverageLimitExcessQueue>")
      End If

      attValue = Me._ExcessQueuePenalty.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<ExcessQueuePenalty/>")
      Else
        streamWriter.Write("<ExcessQueuePenalty>" & attValue & "</ExcessQueuePenalty>")
      End If

      attValue = Me._MaxEndOfGreenQueue.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<MaxEndOfGreenQueue/>")
      Else
        streamWriter.Write("<MaxEndOfGreenQueue>" & attValue & "</MaxEndOfGreenQueue>")
      End If

      attValue = Me._MaxEndOfRedQueue.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<MaxEndOfRedQueue/>")
      Else
        streamWriter.Write("<MaxEndOfRedQueue>" & attValue & "</MaxEndOfRedQueue>")
      End If

      attValue = Me._WastedTimeStarvation.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<WastedTimeStarvation/>")
      Else
        streamWriter.Write("<WastedTimeStarvation>" & attValue & "</WastedTimeStarvation>")
      End If

      attValue = Me._WastedTimeBlockingBack.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<WastedTimeBlockingBack/>")
      Else
        streamWriter.Write("<WastedTimeBlockingBack>" & attValue & "</WastedTimeBlockingBack>")
      End If

      attValue = Me._WastedTimeTotal.ToXmlValue()
      If attValue = "" Then
        streamWriter.Write("<WastedTimeTotal/>")
      Else
        streamWriter.Write("<WastedTimeTotal>" & attValue & "</WastedTimeTotal>")
      End If

      attValue = Me._EstimatedBlocking.WriteXml()
      If attValue = "" Then
        streamWriter.Write("<EstimatedBlocking/>")
      Else
        streamWriter.Write("<EstimatedBlocking>" & attValue & "</EstimatedBlocking>")
      End If

      streamWriter.WriteLine("</QueuesAndBlocking>")
    End If
  End Sub

  ''' <summary>
  ''' Passes on the original sender rather than Me, so listeners can tell which value changed.
  ''' </summary>
  Private Sub CalcedPropertyChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _InitialQueue.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _UtilisedStorage.DataChangedEvent, _AverageLinkExcessQueue.DataChangedEvent, _AverageLimitExcessQueue.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _MaxEndOfGreenQueue.DataChangedEvent, _MaxEndOfRedQueue.DataChangedEvent, _WastedTimeStarvation.DataChangedEvent, _WastedTimeBlockingBack.DataChangedEvent, _WastedTimeTotal.DataChangedEvent, _EstimatedBlocking.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e) 
  End Sub



  Private m_Disposed As Boolean = False
  ''' <summary>
  ''' Set only in the constructors and never replaced.
  ''' </summary>
  Private ReadOnly m_Schema As SchemaElement
  Private m_Parent As LinkResults

  Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent 

#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the <see cref="LinkResults"/> object that contains this <i>QueuesAndBlocking</i> item.
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  Public ReadOnly Property Parent() As LinkResults
    Get
      Return Me.m_Parent
    End Get
  End Property

  ''' <summary>
  ''' Serves IHierarchyNode.Parent as an IModelObject, while the public Parent gives the typed
  ''' LinkResults. Both return the same object, and both return Nothing after Dispose.
  ''' </summary>
  Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
    Get
      Return Me.m_Parent
    End Get
  End Property

#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the <see cref="SchemaElement"/> that defines this <see cref="LinkQueuesAndBlocking"/>.
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
    Get
      Return m_Schema
    End Get
  End Property


  ''' <summary>
  ''' Like the other value fields, this is declared WithEvents so that CalcedPropertyChanged
  ''' receives its DataChanged. It is Nothing after Dispose.
  ''' </summary>
  Private WithEvents _InitialQueue As ScalarNode 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>InitialQueue</i>, Represents the value called " Initial Queue" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' The value in vehicles.   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property InitialQueue() As ScalarNode Implements IResultsQueuesAndBlocking.InitialQueue
    Get
      Return Me._InitialQueue
    End Get
  End Property


  Private WithEvents _MeanMaxQueue As ScalarNode 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>MeanMaxQueue</i>, Represents the value called " Mean max queue" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' Mean maximum back of queue for for all valid green periods at each stage. This applies only to 
  ''' signalised stages   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsQueuesAndBlocking.MeanMaxQueue
    Get
      Return Me._MeanMaxQueue
    End Get
  End Property


  Private WithEvents _MaxQueueStorage As ScalarNode 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>MaxQueueStorage</i>, Represents the value called " Max queue storge" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' Represents the point at which the storage of link begins to be exceeded by queuing traffic. 
  ''' See note 4   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property MaxQueueStorage() As ScalarNode Implements IResultsQueuesAndBlocking.MaxQueueStorage
    Get
      Return Me._MaxQueueStorage
    End Get
  End Property


  Private WithEvents _UtilisedStorage As DoubleField 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>UtilisedStorage</i>, Represents the value called " Utilised Storge (%)" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' See note 5   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property UtilisedStorage() As DoubleField Implements IResultsQueuesAndBlocking.UtilisedStorage
    Get
      Return Me._UtilisedStorage
    End Get
  End Property


  Private WithEvents _AverageLinkExcessQueue As ScalarNode 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>AverageLinkExcessQueue</i>, Represents the value called " Av. Link Excess Queue" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property AverageLinkExcessQueue() As ScalarNode Implements IResultsQueuesAndBlocking.AverageLinkExcessQueue
    Get
      Return Me._AverageLinkExcessQueue
    End Get
  End Property


  Private WithEvents _AverageLimitExcessQueue As ScalarNode 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>AverageLimitExcessQueue</i>, Represents the value called " Average constitutent of above" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' The mean maximum back of queue from all green periods under 
  ''' operating conditions when the back of queue as defined by the selected point for measurement 
  ''' exceeds the specified storage limit of a particular link.   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property AverageLimitExcessQueue() As ScalarNode Implements IResultsQueuesAndBlocking.AverageLimitExcessQueue
    Get
      Return Me._AverageLimitExcessQueue
    End Get
  End Property


  Private WithEvents _ExcessQueuePenalty As DoubleField 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>ExcessQueuePenalty</i>, Represents the value called " Excess queue penalty (%)" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' See note 6   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property ExcessQueuePenalty() As DoubleField Implements IResultsQueuesAndBlocking.ExcessQueuePenalty
    Get
      Return Me._ExcessQueuePenalty
    End Get
  End Property


  Private WithEvents _MaxEndOfGreenQueue As ScalarNode 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>MaxEndOfGreenQueue</i>, Represents the value called " Max end of green queue (GQmax)" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' The maximum back of queue from all green periods under congested operating conditions .   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property MaxEndOfGreenQueue() As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfGreenQueue
    Get
      Return Me._MaxEndOfGreenQueue
    End Get
  End Property


  Private WithEvents _MaxEndOfRedQueue As ScalarNode 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>MaxEndOfRedQueue</i>, Represents the value called " Max end of red queue (RQmax)" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' The maximum back of queue from all red periods under congested operating 
  ''' conditions. A period is only considered to be red if it is preceded by red time in all the other 
  ''' links operating under the same phase. RQmax only applies when congested arrival profiles 
  ''' apply.   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property MaxEndOfRedQueue() As ScalarNode Implements IResultsQueuesAndBlocking.MaxEndOfRedQueue
    Get
      Return Me._MaxEndOfRedQueue
    End Get
  End Property


  Private WithEvents _WastedTimeStarvation As DoubleField 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>WastedTimeStarvation</i>, Represents the value called " Wasted time - starvation (WC)" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' Average number of vehicle-seconds per hour lost due to starvation. For 
  ''' signalised stages this term applies only to greens or other periods when demand is present and 
  ''' does not apply to committed periods. For priority stages this term is shared between all stages 
  ''' specified to be non-signalised.   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property WastedTimeStarvation() As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeStarvation
    Get
      Return Me._WastedTimeStarvation
    End Get
  End Property


  Private WithEvents _WastedTimeBlockingBack As DoubleField 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>WastedTimeBlockingBack</i>, Represents the value called " Wasted time - blocking back (WE)" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' Average number of vehicle-seconds per hour lost due to blocking back from 
  ''' downstream links. For signalised stages this term applies only to greens or other periods when 
  ''' demand is present and does not apply to committed periods. For priority stages this term is 
  ''' shared between all stages specified to be non-signalised.   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property WastedTimeBlockingBack() As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeBlockingBack
    Get
      Return Me._WastedTimeBlockingBack
    End Get
  End Property


  Private WithEvents _WastedTimeTotal As DoubleField 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>WastedTimeTotal</i>, Represents the value called " Wasted time (total)" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' Total wasted time = starvation (WC) + Blocking back (WE)   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' This class does not add starvation and blocking back together. The total holds only what was
  ''' loaded or copied.
  ''' </summary>
  <CollectionItem(True, False)>
  Public ReadOnly Property WastedTimeTotal() As DoubleField Implements IResultsQueuesAndBlocking.WastedTimeTotal
    Get
      Return Me._WastedTimeTotal
    End Get
  End Property


  Private WithEvents _EstimatedBlocking As BoolDataItem 


#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets the property named <i>EstimatedBlocking</i>, Represents the value called " Estimated Blocking" in the original TRANSYT code.. This item is stored in the <see cref="QueuesAndBlocking"/> XML collection.
  '''     
  ''' Geometric mean of blocking due to immediate downstream link and blocking due to immediate 
  ''' downstream junction based on percentage availability of storage space on the shortest lane 
  ''' for small arrival profiles, percentage time demand on the greatest blocking stage for 
  ''' medium arrival profiles and an arithmetic interpolation between these extremes for 
  ''' congested arrival profiles. See note 10.   
  '''     
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  <CollectionItem(True, False)>
  Public ReadOnly Property EstimatedBlocking() As BoolDataItem Implements IResultsQueuesAndBlocking.EstimatedBlocking
    Get
      Return Me._EstimatedBlocking
    End Get
  End Property

#Disable Warning BC42301 ' XML comment is not allowed here.
  ''' <summary>
  ''' Gets whether this <see cref="LinkQueuesAndBlocking"/> has been disposed.
  ''' </summary>
#Enable Warning BC42301 ' XML comment is not allowed here.
  Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
    Get
      Return Me.m_Disposed
    End Get
  End Property
End Class
End Namespace
