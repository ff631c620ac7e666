Option Explicit On
Option Strict Off
Imports System.Xml

Namespace TransytResults
''' <summary>
''' Fuel results for one link. There are four consumption values (cruise, delay, stops, total) and
''' four matching fuel economy values, each held in its own node that reports changes through this
''' object.
''' </summary>
Public Class LinkFuelResults
  Implements Core.IModelObject
  Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption
  Implements IDisposable

#Region "Class attributes"
  Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
  ' Owning results object
  Private m_Parent As TRANSYTDataModel.TRANSYTData.LinkResults
  Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.LinkResults
    Get
      Return m_Parent
    End Get
  End Property
  ''' <summary>
  ''' Gives the hierarchy interface the same owner as Parent, typed as IModelObject.
  ''' </summary>
  Private ReadOnly Property ParentNode() As Core.IModelObject Implements Core.IHierarchyNode.Parent
    Get
      Return m_Parent
    End Get
  End Property
  Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Get
      Return m_Schema
    End Get
  End Property
  Private ReadOnly m_Schema As SchemaModel.SchemaElement
#End Region
'  If fuel consumption in owner's parent is specified in l/km, this value
'  is the cruise fuel consumption in l/km.  If the consumption is specified in 
'  l/h, this value is the cruise fuel consumption in l/h.  If fuel consumption 
'  is disabled in the parent, the value is 0.
  Private WithEvents _FuelConsumptionCruise As DataTypes.ExtraNode
   <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionCruise() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionCruise
        Get
            Return _FuelConsumptionCruise
        End Get
   End Property
   '  If fuel consumption in owner's parent is specified in l/km, this value
'  is the delay fuel consumption in l/km.  If the consumption is specified in 
'  l/h, this value is the delay fuel consumption in l/h.  If fuel consumption 
'  is disabled in the parent, the value is 0.
  Private WithEvents _FuelConsumptionDelay As DataTypes.ExtraNode
   <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionDelay() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionDelay
        Get
            Return _FuelConsumptionDelay
        End Get
   End Property
   '  If fuel consumption in owner's parent is specified in l/km, this value
'  is the stops fuel consumption in l/km.  If the consumption is specified in 
'  l/h, this value is the stops fuel consumption in l/h.  If fuel consumption 
'  is disabled in the parent, the value is 0.
  Private WithEvents _FuelConsumptionStops As DataTypes.ExtraNode
   <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionStops() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionStops
        Get
            Return _FuelConsumptionStops
        End Get
   End Property
   '  If fuel consumption in owner's parent is specified in l/km, this value
'  is the total fuel consumption in l/km.  If the consumption is specified in 
'  l/h, this value is the total fuel consumption in l/h.  If fuel consumption 
'  is disabled in the parent, the value is 0.
  Private WithEvents _FuelConsumptionTotal As DataTypes.ExtraNode
   <Core.CollectionItem(True, False)> Public ReadOnly Property FuelConsumptionTotal() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionTotal
        Get
            Return _FuelConsumptionTotal
        End Get
   End Property
   '  If fuel consumption in owner's parent is specified in l/h, this value
'  is the fuel economy in the cruise mode for the vehicle class.
'  Otherwise, the value is 0.
  Private WithEvents _FuelEconomyCruise As DataTypes.PlainNode
   <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyCruise() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyCruise
        Get
            Return _FuelEconomyCruise
        End Get
   End Property
   '  If fuel consumption in owner's parent is specified in l/h, this value
'  is the fuel economy in the delay mode for the vehicle class.
'  Otherwise, the value is 0.
  Private WithEvents _FuelEconomyDelay As DataTypes.PlainNode
   <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyDelay() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyDelay
        Get
            Return _FuelEconomyDelay
        End Get
   End Property
   '  If fuel consumption in owner's parent is specified in l/h, this value
'  is the fuel economy in the stops mode for the vehicle class.
'  Otherwise, the value is 0.
  Private WithEvents _FuelEconomyStops As DataTypes.PlainNode
   <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyStops() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyStops
        Get
            Return _FuelEconomyStops
        End Get
   End Property
   '  If fuel consumption in owner's parent is specified in l/h, this value
'  is the overall fuel economy for the vehicle class.
'  Otherwise, the value is 0.
  Private WithEvents _FuelEconomyTotal As DataTypes.PlainNode
   <Core.CollectionItem(True, False)> Public ReadOnly Property FuelEconomyTotal() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyTotal
        Get
            Return _FuelEconomyTotal
        End Get
   End Property

#Region "Constructors"
  Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkResults)
    Me.New(parentIn, True)
  End Sub
  Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkResults, ByVal SetDefaults As Boolean)
    ' parentIn must not be Nothing, and its schema must have a "FuelConsumption" child. Every node
    ' below is created against this object.
    m_Parent = parentIn
    'get the schema definition for this type from the parent schema collection.
    m_Schema = m_Parent.Schema.Children("FuelConsumption")
    _FuelConsumptionCruise = New DataTypes.ExtraNode(Me, "FuelConsumptionCruise")
    _FuelConsumptionDelay = New DataTypes.ExtraNode(Me, "FuelConsumptionDelay")
    _FuelConsumptionStops = New DataTypes.ExtraNode(Me, "FuelConsumptionStops")
    _FuelConsumptionTotal = New DataTypes.ExtraNode(Me, "FuelConsumptionTotal")
    _FuelEconomyCruise = New DataTypes.PlainNode(Me, "FuelEconomyCruise")
    _FuelEconomyDelay = New DataTypes.PlainNode(Me, "FuelEconomyDelay")
    _FuelEconomyStops = New DataTypes.PlainNode(Me, "FuelEconomyStops")
    _FuelEconomyTotal = New DataTypes.PlainNode(Me, "FuelEconomyTotal")
    'set the default values
    If SetDefaults Then
      ' Defaults are applied only after all eight nodes exist. Passing SetDefaults as False leaves
      ' them unset, for callers that fill the values straight after.
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionCruise)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionDelay)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionStops)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionTotal)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyCruise)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyDelay)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyStops)
      Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyTotal)
    End If
  End Sub
  'copy constructor
  Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.LinkResults, ByVal itemToClone As LinkFuelResults)
    ' Each node is built from the matching node's schema in itemToClone, not looked up from the
    ' new parent. No values are copied here.
    m_Parent = parentIn
    m_Schema = itemToClone.Schema
    _FuelConsumptionCruise = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
    _FuelConsumptionDelay = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
    _FuelConsumptionStops = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
    _FuelConsumptionTotal = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
    _FuelEconomyCruise = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
    _FuelEconomyDelay = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
    _FuelEconomyStops = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
    _FuelEconomyTotal = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)
  End Sub

#End Region
#Region "IDispose Pattern"
  Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
    Get
      Return m_disposed
    End Get
  End Property
  Private m_disposed As Boolean

  ''' <summary>
  ''' After disposal the public node properties return Nothing and Parent is cleared. A second call
  ''' skips the disposal and only sets the flag again.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not m_disposed Then
      If disposing Then
        _FuelConsumptionCruise.Dispose()
        _FuelConsumptionCruise = Nothing
        _FuelConsumptionDelay.Dispose()
        _FuelConsumptionDelay = Nothing
        _FuelConsumptionStops.Dispose()
        _FuelConsumptionStops = Nothing
        _FuelConsumptionTotal.Dispose()
        _FuelConsumptionTotal = Nothing
        _FuelEconomyCruise.Dispose()
        _FuelEconomyCruise = Nothing
        _FuelEconomyDelay.Dispose()
        _FuelEconomyDelay = Nothing
        _FuelEconomyStops.Dispose()
        _FuelEconomyStops = Nothing
        _FuelEconomyTotal.Dispose()
        _FuelEconomyTotal = Nothing
        m_Parent = Nothing
      End If
    End If
    ' This is set even when disposing is False, so a later call with True will not release the
    ' nodes.
    m_disposed = True
  End Sub
  Public Sub Dispose() Implements IDisposable.Dispose
    Me.Dispose(True)
    ' The nodes have already been released through Dispose(True), so finalization is not needed
    ' for this object.
    GC.SuppressFinalize(Me)
  End Sub

#End Region
#Region "Copy, read and write routines"

  ''' <summary>
  ''' Returns a new object owned by parentIn that holds this object's values. parentIn must be a
  ''' LinkResults, or the DirectCast throws InvalidCastException.
  ''' </summary>
  Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
    Dim itemToClone As TRANSYTDataModel.TRANSYTData.LinkResults = DirectCast(parentIn, TRANSYTDataModel.TRANSYTData.LinkResults)
    Dim c As New LinkFuelResults(itemToClone, Me)
    ' The copy constructor only builds empty nodes from the source's schemas. The values come
    ' across here, so this call must follow it.
    c.AddChild(Me)
    Return c
  End Function
  ''' <summary>
  ''' Copies all eight values from itemIn into this object's existing nodes. No nodes are replaced
  ''' and no ownership changes. itemIn must be a LinkFuelResults, or the implicit conversion fails
  ''' at run time.
  ''' </summary>
  Public Sub AddChild(ByVal itemIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
    Dim o As LinkFuelResults = itemIn
    _FuelConsumptionCruise.CopyFrom(o._FuelConsumptionCruise)
    _FuelConsumptionDelay.CopyFrom(o._FuelConsumptionDelay)
    _FuelConsumptionStops.CopyFrom(o._FuelConsumptionStops)
    _FuelConsumptionTotal.CopyFrom(o._FuelConsumptionTotal)
    _FuelEconomyCruise.CopyFrom(o._FuelEconomyCruise)
    _FuelEconomyDelay.CopyFrom(o._FuelEconomyDelay)
    _FuelEconomyStops.CopyFrom(o._FuelEconomyStops)
    _FuelEconomyTotal.CopyFrom(o._FuelEconomyTotal)
  End Sub
  ''' <summary>
  ''' Despite its name, this reads values in: each value is loaded from the child element of the
  ''' same name. A missing element leaves that value as it was, so a partial file only updates the
  ''' values it contains.
  ''' </summary>
  Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
    Dim myNode As XmlNode
    myNode = xmlNode.SelectSingleNode("FuelConsumptionCruise")
    If Not myNode Is Nothing Then _FuelConsumptionCruise.LoadFromXml(myNode)
    myNode = xmlNode.SelectSingleNode("FuelConsumptionDelay")
    If Not myNode Is Nothing Then _FuelConsumptionDelay.LoadFromXml(myNode)
    myNode = xmlNode.SelectSingleNode("FuelConsumptionStops")
    If Not myNode Is Nothing Then _FuelConsumptionStops.LoadFromXml(myNode)
    myNode = xmlNode.SelectSingleNode("FuelConsumptionTotal")
    If Not myNode Is Nothing Then _FuelConsumptionTotal.LoadFromXml(myNode)
    myNode = xmlNode.SelectSingleNode("FuelEconomyCruise")
    If Not myNode Is Nothing Then _FuelEconomyCruise.LoadFromXml(myNode)
    myNode = xmlNode.SelectSingleNode("FuelEconomyDelay")
    If Not myNode Is Nothing Then _FuelEconomyDelay.LoadFromXml(myNode)
    myNode = xmlNode.SelectSingleNode("FuelEconomyStops")
    If Not myNode Is Nothing Then _FuelEconomyStops.LoadFromXml(myNode)
    myNode = xmlNode.SelectSingleNode("FuelEconomyTotal")
    If Not myNode Is Nothing Then _FuelEconomyTotal.LoadFromXml(myNode)
  End Sub
  ''' <summary>
  ''' Writes one FuelConsumption element holding all eight values. The opening and closing tags each
  ''' get their own line, and the eight value elements share one line between them.
  ''' </summary>
  Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
    ' Nothing at all is written, not even the wrapper element, when the schema for this object is
    ' not permitted for this object.
    If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
      streamWriter.WriteLine("<FuelConsumption>")
      Dim SingleValue As String
      SingleValue = _FuelConsumptionCruise.ToXmlValue()
      ' An empty value is written as a self-closing element, such as <FuelConsumptionCruise/>. Any
      ' other value goes between the tags, so "1.5" becomes
      ' <FuelConsumptionCruise>1.5</FuelConsumptionCruise>.
      If SingleValue = "" Then
        streamWriter.Write("<FuelConsumptionCruise/>")
      Else
        streamWriter.Write("<FuelConsumptionCruise>" & SingleValue & "</FuelConsumptionCruise>")
      End If
      SingleValue = _FuelConsumptionDelay.ToXmlValue()
      If SingleValue = "" Then
        streamWriter.Write("<FuelConsumptionDelay/>")
      Else
        streamWriter.Write("<FuelConsumptionDelay>" & SingleValue & "</FuelConsumptionDelay>")
      End If
      SingleValue = _FuelConsumptionStops.ToXmlValue()
      If SingleValue = "" Then
        streamWriter.Write("<FuelConsumptionStops/>")
      Else
        streamWriter.Write("<FuelConsumptionStops>" & SingleValue & "</FuelConsumptionStops>")
      End If
      SingleValue = _FuelConsumptionTotal.ToXmlValue()
      If SingleValue = "" Then
        streamWriter.Write("<FuelConsumptionTotal/>")
      Else
        streamWriter.Write("<FuelConsumptionTotal>" & SingleValue & "</FuelConsumptionTotal>")
      End If
      SingleValue = _FuelEconomyCruise.ToXmlValue()
      If SingleValue = "" Then
        streamWriter.Write("<FuelEconomyCruise/>")
      Else
        streamWriter.Write("<FuelEconomyCruise>" & SingleValue & "</FuelEconomyCruise>")
      End If
      SingleValue = _FuelEconomyDelay.ToXmlValue()
      If SingleValue = "" Then
        streamWriter.Write("<FuelEconomyDelay/>")
      Else
        streamWriter.Write("<FuelEconomyDelay>" & SingleValue & "</FuelEconomyDelay>")
      End If
      SingleValue = _FuelEconomyStops.ToXmlValue()
      If SingleValue = "" Then
        streamWriter.Write("<FuelEconomyStops/>")
      Else
        streamWriter.Write("<FuelEconomyStops>" & SingleValue & "</FuelEconomyStops>")
      End If
      SingleValue = _FuelEconomyTotal.ToXmlValue()
      If SingleValue = "" Then
        streamWriter.Write("<FuelEconomyTotal/>")
      Else
        streamWriter.Write("<FuelEconomyTotal>" & SingleValue & "</FuelEconomyTotal>")
      End If
      streamWriter.WriteLine("</FuelConsumption>")
    End If
  End Sub

#End Region

#Region "Class event handlers"
  ''' <summary>
  ''' Any change in one of the eight value nodes is passed to this object's listeners unchanged. The
  ''' sender stays the child node, not this object.
  ''' </summary>
  Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
    RaiseEvent DataChangedEvent(sender, e)
  End Sub
#End Region

End Class
End Namespace
