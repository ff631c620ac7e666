' Holds the stage sequences of one controller stream in a unique-id collection, and creates,
' copies, loads and writes them. The defaulting constructor seeds one default sequence. The
' cloning constructor leaves the collection empty for AddChild to fill, which is how Merge copies
' a set under a new parent. WriteXml rebuilds the contents from StageSequence child nodes, and
' WriteText emits them inside StageSequences tags. Change events from the collection are re-raised
' as this set's own event.
Option Explicit On

Imports System.IO
Imports BendContracts
Imports SchemaModel
Imports Core
Imports System.Xml

Namespace TransytResults
Public Class StageSequenceSet
  Implements IDisposable
  Implements IModelObject
  Implements IStageSequences
  
  Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
  
  Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.ControllerStream
    Get
      Return controllerStream
    End Get
  End Property
  
  Private controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream
  
  Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
    Get
      Return controllerStream
    End Get
  End Property
  
  Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
    Get
      Return mySchema
    End Get
  End Property
  
  Private ReadOnly mySchema As SchemaElement
  
  ''' <summary>
  ''' Declared WithEvents so the handler at the end relays item changes; Dispose sets it to Nothing,
  ''' which also detaches that handler.
  ''' </summary>
  Private WithEvents _StageSequences As UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.StageSequence)
  
  Private disposedValue As Boolean
  
  Private ReadOnly Property IStageSequences_StageSequence As ISchemaEnumerable(Of IStageSequence) Implements IStageSequences.StageSequence
    Get
      Return _StageSequences
    End Get
  End Property
  
  <CollectionItem(True, True)>
  Public ReadOnly Property StageSequences As IUniqueIndexed(Of TRANSYTDataModel.TRANSYTData.StageSequence)
    Get
      Return _StageSequences
    End Get
  End Property
  
  Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream)
    Me.New(parentIn, True)
  End Sub
  
  Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, SetDefaults As Boolean)
    controllerStream = parentIn
    mySchema = controllerStream.Schema.Children("StageSequences")
    Me._StageSequences = New UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.StageSequence)(Me, "StageSequence")
    If SetDefaults Then
      ' With SetDefaults True the set starts with exactly one sequence, itself built with
      ' defaults; False leaves it empty for later loading.
      Me._StageSequences.Add(New TRANSYTDataModel.TRANSYTData.StageSequence(Me, SetDefaults))
    End If
  End Sub
  
  Public Sub New(parentIn As TRANSYTDataModel.TRANSYTData.ControllerStream, itemToClone As StageSequenceSet)
    controllerStream = parentIn
    mySchema = itemToClone.Schema
    ' Takes the schemas from the clone rather than from the parent, and starts empty; callers such
    ' as Merge must follow with AddChild.
    Me._StageSequences = New UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.StageSequence)(Me, itemToClone._StageSequences.Schema)
  End Sub
  
  Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
    Get
      Return disposedValue
    End Get
  End Property
  
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not disposedValue Then
      If disposing Then
        For Each item In Me._StageSequences
          item.Dispose()
        Next
        Me._StageSequences.Clear()
        Me._StageSequences = Nothing
        controllerStream = Nothing
      End If
    End If
    ' Set outside both checks, so the flag is raised even when disposing is False and any later
    ' call does nothing.
    disposedValue = True
  End Sub
  
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
  
  Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
    ' Implicit conversion: a parent that is not a ControllerStream throws an InvalidCastException
    ' here.
    Dim rpt1 As TRANSYTDataModel.TRANSYTData.ControllerStream = parentIn
    Dim new2 As StageSequenceSet = New StageSequenceSet(rpt1, Me)
    ' Each sequence is merged under new2, so the copies belong to the new set and not to this one.
    new2.AddChild(Me)
    Return new2
  End Function
  
  Public Sub AddChild(itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
    Dim rpt3 As StageSequenceSet = itemToCopy
    ' Clearing first makes repeated calls replace the contents instead of appending.
    Me._StageSequences.Clear()
    For Each item In rpt3._StageSequences
      Me._StageSequences.Add(CType(item.Merge(Me), TRANSYTDataModel.TRANSYTData.StageSequence))
    Next
  End Sub
  
  Public Sub WriteXml(xmlNode2 As XmlNode) Implements IModelObject.WriteXml
    ' Existing items are dropped; a node with no StageSequence children leaves the set empty.
    Me._StageSequences.Clear()
    For Each xNode As XmlNode In xmlNode2.SelectNodes("StageSequence")
      ' False avoids building default content that the node's values would then overwrite.
      Dim new3 As TRANSYTDataModel.TRANSYTData.StageSequence = New TRANSYTDataModel.TRANSYTData.StageSequence(Me, False)
      new3.WriteXml(xNode)
      Me._StageSequences.Add(new3)
    Next
  End Sub
  
  Public Sub WriteText(writer2 As StreamWriter) Implements IModelObject.WriteText
    ' When not permitted nothing is written, not even the empty tags.
    If PermittedTrafficChecker.IsSchemaPermitted(Me, mySchema) Then
      writer2.WriteLine("<StageSequences>")
      For Each item In Me._StageSequences
        item.WriteText(writer2)
      Next
      writer2.WriteLine("</StageSequences>")
    End If
  End Sub
  
  Private Sub StageSequences_DataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _StageSequences.DataChangedEvent
    ' The original sender is passed on, so listeners can tell which sequence changed.
    RaiseEvent DataChangedEvent(sender, e)
  End Sub
End Class
End Namespace
