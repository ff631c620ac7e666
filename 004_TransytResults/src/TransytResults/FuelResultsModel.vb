' Holds the fuel-consumption results of a TramResults parent as eight child nodes: four ExtraNode
' consumption figures (cruise, delay, stops, total) and four PlainNode economy figures.
' Construction takes the group schema from the parent's "FuelConsumption" schema child and builds
' each node under it by name, or reuses a source instance's node schemas when cloning. Merge
' builds the structure with the cloning constructor and then copies values with AddChild. WriteXml
' loads node values from XML, WriteText writes them out as markup, and any node change is
' re-raised from this object.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel

Namespace TransytResults
  Public Class FuelResultsModel
    Implements IDisposable, IModelObject, TRANSYTData.IResultsFuelConsumption
    ''' <summary>
    ''' Raised by Child_DataChanged whenever one of the eight nodes reports a change, so listeners
    ''' only need to subscribe here rather than to each node.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IModelObject.DataChangedEvent

    Private _Parent As TramResults
    Public ReadOnly Property Parent() As TramResults
      Get
        Return _Parent
      End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent through the hierarchy interface as an IModelObject, keeping the
    ''' public Parent property strongly typed as TramResults.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
      Get
        Return _Parent
      End Get
    End Property
    ''' <summary>
    ''' Assigned once in a constructor and used by WriteText as the key for the permission check
    ''' that decides whether anything is written.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
      Get
        Return _Schema
      End Get
    End Property

    ''' <summary>
    ''' WithEvents ties each node's DataChangedEvent to Child_DataChanged, and assigning the field
    ''' later also moves or detaches that handler.
    ''' </summary>
    Private WithEvents _FuelConsumptionCruise As ExtraNode
    <CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionCruise() As ExtraNode Implements TRANSYTData.IResultsFuelConsumption.FuelConsumptionCruise
      Get
        Return _FuelConsumptionCruise
      End Get
    End Property
    Private WithEvents _FuelConsumptionDelay As ExtraNode
    <CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionDelay() As ExtraNode Implements TRANSYTData.IResultsFuelConsumption.FuelConsumptionDelay
      Get
        Return _FuelConsumptionDelay
      End Get
    End Property
    Private WithEvents _FuelConsumptionStops As ExtraNode
    <CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionStops() As ExtraNode Implements TRANSYTData.IResultsFuelConsumption.FuelConsumptionStops
      Get
        Return _FuelConsumptionStops
      End Get
    End Property
    Private WithEvents _FuelConsumptionTotal As ExtraNode
    <CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionTotal() As ExtraNode Implements TRANSYTData.IResultsFuelConsumption.FuelConsumptionTotal
      Get
        Return _FuelConsumptionTotal
      End Get
    End Property
    ''' <summary>
    ''' Economy figures use PlainNode while the consumption figures above use ExtraNode; the two
    ''' groups are otherwise built, copied, loaded and written identically.
    ''' </summary>
    Private WithEvents _FuelEconomyCruise As PlainNode
    <CollectionItem(True, False)> Public ReadOnly Property FuelEconomyCruise() As PlainNode Implements TRANSYTData.IResultsFuelConsumption.FuelEconomyCruise
      Get
        Return _FuelEconomyCruise
      End Get
    End Property
    Private WithEvents _FuelEconomyDelay As PlainNode
    <CollectionItem(True, False)> Public ReadOnly Property FuelEconomyDelay() As PlainNode Implements TRANSYTData.IResultsFuelConsumption.FuelEconomyDelay
      Get
        Return _FuelEconomyDelay
      End Get
    End Property
    Private WithEvents _FuelEconomyStops As PlainNode
    <CollectionItem(True, False)> Public ReadOnly Property FuelEconomyStops() As PlainNode Implements TRANSYTData.IResultsFuelConsumption.FuelEconomyStops
      Get
        Return _FuelEconomyStops
      End Get
    End Property
    Private WithEvents _FuelEconomyTotal As PlainNode
    <CollectionItem(True, False)> Public ReadOnly Property FuelEconomyTotal() As PlainNode Implements TRANSYTData.IResultsFuelConsumption.FuelEconomyTotal
      Get
        Return _FuelEconomyTotal
      End Get
    End Property

    ''' <summary>
    ''' Convenience overload that always initializes the eight nodes to their default values.
    ''' </summary>
    Public Sub New(ByVal parentIn As TramResults)
      MyClass.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As TramResults, ByVal SetDefaults As Boolean)
      _Parent = parentIn
      ' The parent's schema must already have a "FuelConsumption" child, because every node below
      ' is created by name relative to this object.
      _Schema = _Parent.Schema.Children("FuelConsumption")
      _FuelConsumptionCruise = New ExtraNode(Me, "FuelConsumptionCruise")
      _FuelConsumptionDelay = New ExtraNode(Me, "FuelConsumptionDelay")
      _FuelConsumptionStops = New ExtraNode(Me, "FuelConsumptionStops")
      _FuelConsumptionTotal = New ExtraNode(Me, "FuelConsumptionTotal")
      _FuelEconomyCruise = New PlainNode(Me, "FuelEconomyCruise")
      _FuelEconomyDelay = New PlainNode(Me, "FuelEconomyDelay")
      _FuelEconomyStops = New PlainNode(Me, "FuelEconomyStops")
      _FuelEconomyTotal = New PlainNode(Me, "FuelEconomyTotal")

      ' Passing False leaves the nodes as freshly constructed, which suits callers that will
      ' immediately overwrite the values, for example from XML.
      If SetDefaults Then
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionCruise)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionDelay)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionStops)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionTotal)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyCruise)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyDelay)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyStops)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyTotal)
      End If
    End Sub
    ''' <summary>
    ''' Copies only structure: each new node shares the schema of the matching node in itemToClone,
    ''' but no values are copied and no defaults are set. Merge fills in the values afterwards
    ''' through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TramResults, ByVal itemToClone As FuelResultsModel)
      _Parent = parentIn
      _Schema = itemToClone.Schema
      _FuelConsumptionCruise = New ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
      _FuelConsumptionDelay = New ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
      _FuelConsumptionStops = New ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
      _FuelConsumptionTotal = New ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
      _FuelEconomyCruise = New PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
      _FuelEconomyDelay = New PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
      _FuelEconomyStops = New PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
      _FuelEconomyTotal = New PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)
    End Sub

#Region "IDisposable Support"

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
      Get
        Return _disposedValue
      End Get
    End Property
    ''' <summary>
    ''' Once True, repeat Dispose calls skip the node cleanup, so each node is disposed at most
    ''' once.
    ''' </summary>
    Private _disposedValue As Boolean ' To detect redundant calls
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not _disposedValue Then
        If disposing Then

          ' Setting each WithEvents field to Nothing after disposing also unhooks
          ' Child_DataChanged from that node. Any later member that touches these fields, such as
          ' AddChild or WriteText, will then find Nothing.
          _FuelConsumptionCruise.Dispose() : _FuelConsumptionCruise = Nothing
          _FuelConsumptionDelay.Dispose() : _FuelConsumptionDelay = Nothing
          _FuelConsumptionStops.Dispose() : _FuelConsumptionStops = Nothing
          _FuelConsumptionTotal.Dispose() : _FuelConsumptionTotal = Nothing
          _FuelEconomyCruise.Dispose() : _FuelEconomyCruise = Nothing
          _FuelEconomyDelay.Dispose() : _FuelEconomyDelay = Nothing
          _FuelEconomyStops.Dispose() : _FuelEconomyStops = Nothing
          _FuelEconomyTotal.Dispose() : _FuelEconomyTotal = Nothing

          _Parent = Nothing
        End If
      End If
      ' Set whether or not disposing was requested, so IsDisposed reports True after any pass
      ' through this method.
      _disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Produces a new instance under parentIn with the same schemas and values as this one. For
    ''' example, merging into another TramResults yields a copy whose eight nodes hold this object's
    ''' current values.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
      ' Implicit narrowing conversion: parentIn must be a TramResults, otherwise an
      ' InvalidCastException is thrown.
      Dim parentTest As TramResults = parentIn
      Dim b As New FuelResultsModel(parentTest, Me)
      ' Must follow the cloning constructor, which creates the nodes but leaves their values
      ' unset.
      b.AddChild(Me)
      Return b
    End Function
    ''' <summary>
    ''' Despite its name, this overwrites the values of all eight nodes with those of itemToCopy
    ''' rather than appending anything. Nodes are matched by field, so both instances must have the
    ''' same layout.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
      ' itemToCopy must be a FuelResultsModel, and neither it nor this object may be disposed,
      ' since their node fields are read directly.
      Dim test As FuelResultsModel = itemToCopy
      _FuelConsumptionCruise.CopyFrom(test._FuelConsumptionCruise)
      _FuelConsumptionDelay.CopyFrom(test._FuelConsumptionDelay)
      _FuelConsumptionStops.CopyFrom(test._FuelConsumptionStops)
      _FuelConsumptionTotal.CopyFrom(test._FuelConsumptionTotal)
      _FuelEconomyCruise.CopyFrom(test._FuelEconomyCruise)
      _FuelEconomyDelay.CopyFrom(test._FuelEconomyDelay)
      _FuelEconomyStops.CopyFrom(test._FuelEconomyStops)
      _FuelEconomyTotal.CopyFrom(test._FuelEconomyTotal)
    End Sub
    ''' <summary>
    ''' Reads rather than writes: each node is loaded from the direct child element of xmlNode with
    ''' the same name. An element that is absent leaves that node's current value untouched.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
      Dim node As XmlNode

      node = xmlNode.SelectSingleNode("FuelConsumptionCruise")
      If Not node Is Nothing Then FuelConsumptionCruise.LoadFromXml(node)
      node = xmlNode.SelectSingleNode("FuelConsumptionDelay")
      If Not node Is Nothing Then FuelConsumptionDelay.LoadFromXml(node)
      node = xmlNode.SelectSingleNode("FuelConsumptionStops")
      If Not node Is Nothing Then FuelConsumptionStops.LoadFromXml(node)
      node = xmlNode.SelectSingleNode("FuelConsumptionTotal")
      If Not node Is Nothing Then FuelConsumptionTotal.LoadFromXml(node)
      node = xmlNode.SelectSingleNode("FuelEconomyCruise")
      If Not node Is Nothing Then FuelEconomyCruise.LoadFromXml(node)
      node = xmlNode.SelectSingleNode("FuelEconomyDelay")
      If Not node Is Nothing Then FuelEconomyDelay.LoadFromXml(node)
      node = xmlNode.SelectSingleNode("FuelEconomyStops")
      If Not node Is Nothing Then FuelEconomyStops.LoadFromXml(node)
      node = xmlNode.SelectSingleNode("FuelEconomyTotal")
      If Not node Is Nothing Then FuelEconomyTotal.LoadFromXml(node)
    End Sub
    ''' <summary>
    ''' Writes this group as markup text to the stream, one element per node and in a fixed order,
    ''' inside a FuelConsumption wrapper.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
      Dim str As String


      ' When the schema is not permitted, nothing is written at all, not even the wrapper element.
      If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub

      ' Only the wrapper tags end with a line break, so the eight child elements appear together
      ' on a single line between them.
      streamWriter.WriteLine("<FuelConsumption>")

      str = _FuelConsumptionCruise.ToXmlValue()
      ' An empty value becomes a self-closing tag. For example, "" gives <FuelConsumptionCruise/>,
      ' while a value of 12.5 gives <FuelConsumptionCruise>12.5</FuelConsumptionCruise>.
      If str = "" Then
        streamWriter.Write("<FuelConsumptionCruise/>")
      Else
        streamWriter.Write("<FuelConsumptionCruise>" & str & "</FuelConsumptionCruise>")
      End If
      str = _FuelConsumptionDelay.ToXmlValue()
      If str = "" Then
        streamWriter.Write("<FuelConsumptionDelay/>")
      Else
        streamWriter.Write("<FuelConsumptionDelay>" & str & "</FuelConsumptionDelay>")
      End If
      str = _FuelConsumptionStops.ToXmlValue()
      If str = "" Then
        streamWriter.Write("<FuelConsumptionStops/>")
      Else
        streamWriter.Write("<FuelConsumptionStops>" & str & "</FuelConsumptionStops>")
      End If
      str = _FuelConsumptionTotal.ToXmlValue()
      If str = "" Then
        streamWriter.Write("<FuelConsumptionTotal/>")
      Else
        streamWriter.Write("<FuelConsumptionTotal>" & str & "</FuelConsumptionTotal>")
      End If
      str = _FuelEconomyCruise.ToXmlValue()
      If str = "" Then
        streamWriter.Write("<FuelEconomyCruise/>")
      Else
        streamWriter.Write("<FuelEconomyCruise>" & str & "</FuelEconomyCruise>")
      End If
      str = _FuelEconomyDelay.ToXmlValue()
      If str = "" Then
        streamWriter.Write("<FuelEconomyDelay/>")
      Else
        streamWriter.Write("<FuelEconomyDelay>" & str & "</FuelEconomyDelay>")
      End If
      str = _FuelEconomyStops.ToXmlValue()
      If str = "" Then
        streamWriter.Write("<FuelEconomyStops/>")
      Else
        streamWriter.Write("<FuelEconomyStops>" & str & "</FuelEconomyStops>")
      End If
      str = _FuelEconomyTotal.ToXmlValue()
      If str = "" Then
        streamWriter.Write("<FuelEconomyTotal/>")
      Else
        streamWriter.Write("<FuelEconomyTotal>" & str & "</FuelEconomyTotal>")
      End If

      streamWriter.WriteLine("</FuelConsumption>")
    End Sub

    ''' <summary>
    ''' Passes the original sender through unchanged, so a listener can tell which of the eight
    ''' nodes changed rather than seeing this object as the source.
    ''' </summary>
    Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, args)
    End Sub
  End Class
End Namespace
