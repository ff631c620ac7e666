' Models one origin-to-destination flow entry inside a FlowMatrix: a from-location string, a
' to-location string and a time-segmented list of OdMatrixFlowResult items. Construction takes the
' element schema from the parent matrix, and the default constructor also seeds one result and
' initialises both location fields. WriteXml reads values from an XML node into the fields, while
' WriteText streams the element back out as XML-like markup. Merge builds a schema-only shell
' through the clone constructor, then AddChild copies the location values and merges every result
' into it. Change events raised by the three fields are re-raised as this element's own event.
Imports System.IO
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
  Public Class ODMatrixFlowMatrixFlowelement
    Implements IDisposable, IModelObject, IMembershipItem, IFlowElement
#Region " ODMatrixFlowMatrixFlowelement Collection"
    Public ReadOnly Property Parent() As FlowMatrix
      Get
        Return _Parent
      End Get
    End Property
    Private _Parent As FlowMatrix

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
#Region " ODMatrixFlowMatrixFlowelement attributes"
#End Region
#End Region
#Region " ODMatrixFlowMatrixFlowelement data block"
#Region " Constructors & serialisation"


    Public Sub New(ByVal parentIn As FlowMatrix)
      Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As FlowMatrix, ByVal SetDefaults As Boolean)
      MyBase.New()
      _Parent = parentIn
      ' The element schema is the parent's "Flowelement" child, so the parent matrix must already
      ' carry a schema with that child before an element can be built.
      _Schema = _Parent.Schema.Children("Flowelement")
      _FromLocation = New MetaString(Me, "FromLocation")
      _ToLocation = New MetaString(Me, "ToLocation")
      _FlowsAndResultss = New TimeSegmentCollection(Of OdMatrixFlowResult)(Me, "FlowsAndResults")
      ' With defaults, the result list starts with one entry. The XML loader passes False, leaving
      ' the list empty and the locations uninitialised so the node's content fills them.
      If SetDefaults Then
        Me._FlowsAndResultss.Add(New OdMatrixFlowResult(Me, SetDefaults))

        DataModelUtilities.UtilDataModel.InitializeFieldValue(_FromLocation)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_ToLocation)
      End If
    End Sub

    ''' <summary>
    ''' Copies only the schemas of the element and its three fields, not their values or results;
    ''' Merge fills those afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As FlowMatrix, ByVal itemToClone As ODMatrixFlowMatrixFlowelement)
      MyBase.New()
      _Parent = parentIn
      _Schema = itemToClone.Schema
      _FromLocation = New MetaString(Me, itemToClone._FromLocation.Schema)
      _ToLocation = New MetaString(Me, itemToClone._ToLocation.Schema)
      _FlowsAndResultss = New TimeSegmentCollection(Of OdMatrixFlowResult)(Me, itemToClone._FlowsAndResultss.Schema)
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
      ' Children are disposed before the lists and parent link are released, and _disposed is set
      ' after the check, so a second Dispose call does nothing.
      If Not _disposed Then
        If disposing Then

          _FromLocation.Dispose()
          _FromLocation = Nothing
          _ToLocation.Dispose()
          _ToLocation = Nothing
          For Each d As OdMatrixFlowResult In _FlowsAndResultss
            d.Dispose()
          Next
          _FlowsAndResultss.Clear()
          _FlowsAndResultss = Nothing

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
    ''' Returns a new element under parentIn holding a copy of this element's data; this instance is
    ''' left as it was.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject _
    Implements IModelObject.Merge
      Dim myParent As FlowMatrix = CType(parentIn, FlowMatrix)
      Dim newitem As New ODMatrixFlowMatrixFlowelement(myParent, Me)
      newitem.AddChild(Me)
      Return newitem
    End Function

    ''' <summary>
    ''' Overwrites rather than appends: both locations are copied, the result list is cleared, and
    ''' each source result is merged into a new result owned by this element. Passing any other node
    ''' type fails at the cast.
    ''' </summary>
    Public Sub AddChild(ByVal itemc As IHierarchyNode) Implements IHierarchyNode.AddChild
      Dim itemTyped As ODMatrixFlowMatrixFlowelement = CType(itemc, ODMatrixFlowMatrixFlowelement)
      _FromLocation.CopyFrom(itemTyped._FromLocation)
      _ToLocation.CopyFrom(itemTyped._ToLocation)
      _FlowsAndResultss.Clear()
      For Each dataB As OdMatrixFlowResult In itemTyped._FlowsAndResultss
        _FlowsAndResultss.Add(CType(dataB.Merge(Me), OdMatrixFlowResult))
      Next
    End Sub

#End Region
#Region " Recalls & Dumps"
    ''' <summary>
    ''' Reads from the node. A missing FromLocation or ToLocation node keeps the current value, but
    ''' the result list is always rebuilt from every FlowsAndResults child in document order, so a
    ''' node with none leaves the list empty.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.XML.XMLNode) Implements IModelObject.WriteXml
      Dim tNode As System.XML.XMLNode
      tNode = xmlNode.SelectSingleNode("FromLocation")
      If Not tNode Is Nothing Then
        _FromLocation.ReadXml(tNode)
      End If
      tNode = xmlNode.SelectSingleNode("ToLocation")
      If Not tNode Is Nothing Then
        _ToLocation.ReadXml(tNode)
      End If
      _FlowsAndResultss.Clear()
      For Each tNode In xmlNode.SelectNodes("FlowsAndResults")
        Dim newObj As New OdMatrixFlowResult(Me, False)
        newObj.WriteXml(tNode)
        _FlowsAndResultss.Add(newObj)
      Next
    End Sub

    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
      ' When the checker rejects this schema nothing is written, not even the enclosing
      ' Flowelement tags.
      If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
        streamWriter.WriteLine("<Flowelement>") ' Begin
        Dim tempString As String
        tempString = _FromLocation.GetXmlText()
        ' An empty value is written as a self-closing tag, so an empty from-location gives
        ' "<FromLocation/>" rather than an open and close pair. Both location tags use Write, so
        ' they share one line.
        If tempString = "" Then
          streamWriter.Write("<FromLocation/>")
        Else
          streamWriter.Write("<FromLocation>" + tempString + "</FromLocation>")
        End If
        tempString = _ToLocation.GetXmlText()
        If tempString = "" Then
          streamWriter.Write("<ToLocation/>")
        Else
          streamWriter.Write("<ToLocation>" + tempString + "</ToLocation>")
        End If
        ' nodes
        For Each tData As OdMatrixFlowResult In _FlowsAndResultss
          tData.WriteText(streamWriter)
        Next
        streamWriter.WriteLine("</Flowelement>")
      End If
    End Sub

    Public Event DataChangedEvent(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Bound through the WithEvents fields, so setting those fields to Nothing in Dispose also
    ''' detaches these handlers.
    ''' </summary>
    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _FromLocation.DataChangedEvent, _ToLocation.DataChangedEvent, _FlowsAndResultss.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region
#Region " Public Functions and Subs"
    ''' <summary>
    ''' Indexes the public result list; an out-of-range index is handled by that list, not here.
    ''' </summary>
    Public Function GetFlowsAndResult(ByVal index As Integer) As OdMatrixFlowResult
      Return FlowsAndResultss(index)
    End Function


    Public Overloads Function GetFlowsAndResultByIndex(ByVal index As Integer) As OdMatrixFlowResult
      Return FlowsAndResultss(index)

    End Function


#End Region

#End Region
#Region " ODMatrixFlowMatrixFlowelement elements"

    Public Property IsInCollection() As Boolean = False Implements IMembershipItem.IsInCollection

    Private WithEvents _FromLocation As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property FromLocation() As MetaString Implements IFlowElement.FromLocation
      Get
        Return _FromLocation
      End Get
    End Property

    Private WithEvents _ToLocation As MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property ToLocation() As MetaString Implements IFlowElement.ToLocation
      Get
        Return _ToLocation
      End Get
    End Property

    Private WithEvents _FlowsAndResultss As TimeSegmentCollection(Of OdMatrixFlowResult)

    ''' <summary>
    ''' Exposes the same collection through the interface, typed as IFlowMatrixFlowAndResult items.
    ''' </summary>
    Private ReadOnly Property IFlowElement_FlowsAndResults() As ISchemaEnumerable(Of IFlowMatrixFlowAndResult) Implements IFlowElement.FlowsAndResults
      Get
        Return _FlowsAndResultss
      End Get
    End Property

    <CollectionItem(True, True)>
    Public ReadOnly Property FlowsAndResultss() As ITimeSegmentList(Of OdMatrixFlowResult)
      Get
        Return _FlowsAndResultss
      End Get
    End Property

    ''' <summary>
    ''' Resolves the stored location string through the ODMatrix above the parent matrix. This needs
    ''' both parent links, so it cannot be used once Dispose has cleared _Parent.
    ''' </summary>
    Public ReadOnly Property FromLocationObj() As ODMatrixLocationsLocation
      Get
        Return Parent.Parent(FromLocation.Value)
      End Get
    End Property

    ''' <summary>
    ''' Same lookup as FromLocationObj, using the to-location string.
    ''' </summary>
    Public ReadOnly Property ToLocationObj() As ODMatrixLocationsLocation
      Get
        Return Parent.Parent(ToLocation.Value)
      End Get
    End Property
#End Region

  End Class 'ODMatrixFlowMatrixFlowelement

End Namespace
