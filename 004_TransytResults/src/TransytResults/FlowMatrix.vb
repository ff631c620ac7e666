' Holds the list of origin-to-destination flow elements that belong to an ODMatrix. Each operation
' works element by element through ODMatrixFlowMatrixFlowelement. WriteXml builds one element per
' "Flowelement" node, WriteText writes every element between FlowMatrix tags, and Merge with
' AddChild rebuilds the list by merging each source element under this matrix. Change events from
' the collection are forwarded as this object's own event. Elements look up their location objects
' through this matrix's Parent.
Imports System.IO
Imports Core
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
  Public Class FlowMatrix
    Implements IDisposable, IModelObject, IFlowMatrix
#Region " FlowMatrix Collection"
    Public ReadOnly Property Parent() As ODMatrix
      Get
        Return _Parent
      End Get
    End Property
    Private _Parent As ODMatrix

    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
      Get
        Return _Parent
      End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
      Get
        Return _Schema
      End Get
    End Property
    Private ReadOnly _Schema As SchemaElement
#Region " FlowMatrix attributes"
#End Region
#End Region
#Region " FlowMatrix data block"
#Region " Constructors & serialisation"


    Public Sub New(ByVal parentIn As ODMatrix)
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' SetDefaults is accepted, but nothing depends on it here: the element list always starts
    ''' empty. The schema comes from the parent's "FlowMatrix" child.
    ''' </summary>
    Public Sub New(ByVal parentIn As ODMatrix, ByVal SetDefaults As Boolean)
      MyBase.New()
      _Parent = parentIn
      _Schema = _Parent.Schema.Children("FlowMatrix")
      _Flowelements = New CollectionNode(Of ODMatrixFlowMatrixFlowelement)(Me, "Flowelement")
    End Sub

    ''' <summary>
    ''' Copies only the schemas. Merge then fills the list through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As ODMatrix, ByVal itemToClone As FlowMatrix)
      MyBase.New()
      _Parent = parentIn
      _Schema = itemToClone.Schema
      _Flowelements = New CollectionNode(Of ODMatrixFlowMatrixFlowelement)(Me, itemToClone._Flowelements.Schema)
    End Sub

#End Region
#Region " IDisposable"
    Private _disposed As Boolean

    ' IsDisposed property
    Public ReadOnly Property IsDisposed() As Boolean _
    Implements IModelObject.IsDisposed
      Get
        Return _disposed
      End Get
    End Property

    ' Dispose(ByVal disposing As Boolean) execute case-specific deallocation of resources
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      ' Each element is disposed before the collection is cleared and the parent link dropped.
      ' Later calls do nothing because _disposed stays True.
      If Not _disposed Then
        If disposing Then

          For Each d As ODMatrixFlowMatrixFlowelement In _Flowelements
            d.Dispose()
          Next
          _Flowelements.Clear()
          _Flowelements = Nothing

          _Parent = Nothing

        End If
      End If
      _disposed = True
    End Sub

    ' Dispose()
    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region
#Region " Instancing"
    ''' <summary>
    ''' Returns a new matrix under parentIn whose elements are merged copies of this one's; this
    ''' instance is unchanged.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject _
    Implements IModelObject.Merge
      Dim myParent As ODMatrix = CType(parentIn, ODMatrix)
      Dim newitem As New FlowMatrix(myParent, Me)
      newitem.AddChild(Me)
      Return newitem
    End Function

    ''' <summary>
    ''' Replaces the current list. After the call it holds one newly merged element per source
    ''' element, in the same order, each parented to this matrix.
    ''' </summary>
    Public Sub AddChild(ByVal itemc As IHierarchyNode) Implements IHierarchyNode.AddChild
      Dim itemTyped As FlowMatrix = CType(itemc, FlowMatrix)
      Me._Flowelements.Clear()
      For Each dataB As ODMatrixFlowMatrixFlowelement In itemTyped._Flowelements
        Me._Flowelements.Add(CType(dataB.Merge(Me), ODMatrixFlowMatrixFlowelement))
      Next
    End Sub

#End Region
#Region " Recalls & Dumps"
    ''' <summary>
    ''' Clears the list and then adds one element per "Flowelement" child node in document order.
    ''' Each is created without defaults, so its values and results come only from its node.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.XML.XMLNode) Implements IModelObject.WriteXml
      Me._Flowelements.Clear()
      For Each tempNode As System.XML.XMLNode In xmlNode.SelectNodes("Flowelement")
        Dim newObj As New ODMatrixFlowMatrixFlowelement(Me, False)
        newObj.WriteXml(tempNode)
        Me._Flowelements.Add(newObj)
      Next
    End Sub

    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
      ' Skipped entirely, tags included, when the checker does not permit this schema.
      If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
        streamWriter.WriteLine("<FlowMatrix>") ' Begin

        ' lists
        For Each tData As ODMatrixFlowMatrixFlowelement In Me._Flowelements
          tData.WriteText(streamWriter)
        Next
        streamWriter.WriteLine("</FlowMatrix>")
      End If
    End Sub

    Public Event DataChangedEvent(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Bound through the WithEvents collection field, so clearing that field in Dispose stops the
    ''' forwarding.
    ''' </summary>
    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Flowelements.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region
#End Region
#Region " FlowMatrix elements"

    Private WithEvents _Flowelements As CollectionNode(Of ODMatrixFlowMatrixFlowelement)

    ''' <summary>
    ''' Exposes the same collection through the interface, typed as IFlowElement items.
    ''' </summary>
    Private ReadOnly Property IFlowMatrix_Flowelement() As ISchemaEnumerable(Of IFlowElement) Implements IFlowMatrix.Flowelement
      Get
        Return _Flowelements
      End Get
    End Property

    ''' <summary>
    ''' Typed list view for callers that need the concrete element class.
    ''' </summary>
    <CollectionItem(True, True)>
    Public ReadOnly Property Flowelements() As ISchemaList(Of ODMatrixFlowMatrixFlowelement)
      Get
        Return _Flowelements
      End Get
    End Property

#End Region

  End Class 'FlowMatrix

End Namespace
