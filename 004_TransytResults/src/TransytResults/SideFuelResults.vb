' Holds the fuel consumption and fuel economy results for one side as eight value nodes under a
' SideResults parent. Four consumption values sit in ExtraNode objects and four economy values in
' PlainNode objects, all sharing the parent's "FuelConsumption" schema child. Nodes are built
' either by name with optional default initialisation, or from another instance's node schemas,
' after which Merge copies values across through AddChild. WriteXml fills the nodes from matching
' child elements of an XML node, and WriteText emits them as XML text when the schema is
' permitted. Change events from every node are re-raised from this object unchanged.
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class SideFuelResults
    Implements Core.IModelObject
    Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption
    ''' <summary>
    ''' Set by each constructor and cleared in Dispose, so both Parent properties return Nothing
    ''' once the object has been disposed.
    ''' </summary>
    Private m_Parent As SideResults
    ''' <summary>
    ''' Fixed at construction. It is either looked up on the parent's schema or shared with a clone
    ''' source, and WriteText checks permission against it.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaModel.SchemaElement

    Public ReadOnly Property Parent As TRANSYTDataModel.TRANSYTData.SideResults
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same m_Parent through the hierarchy interface under a private name, so callers
    ''' going through the interface and through Parent get the same object.
    ''' </summary>
    Private ReadOnly Property IHTObject_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

#Region " Default Property Instance "
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property
#End Region


#Region " Properties Declarations "
    ''' <summary>
    ''' WithEvents lets DataChangedHandler subscribe through its Handles clause. Assigning a new
    ''' node to the field moves the subscription to that node, and assigning Nothing in Dispose
    ''' drops it.
    ''' </summary>
    Private WithEvents _FuelConsumptionCruise As DataTypes.ExtraNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumptionCruise As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionCruise
        Get
            Return _FuelConsumptionCruise
        End Get
    End Property

    Private WithEvents _FuelConsumptionDelay As DataTypes.ExtraNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumptionDelay As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionDelay
        Get
            Return _FuelConsumptionDelay
        End Get
    End Property

    Private WithEvents _FuelConsumptionStops As DataTypes.ExtraNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumptionStops As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionStops
        Get
            Return _FuelConsumptionStops
        End Get
    End Property

    Private WithEvents _FuelConsumptionTotal As DataTypes.ExtraNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumptionTotal As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionTotal
        Get
            Return _FuelConsumptionTotal
        End Get
    End Property

    Private WithEvents _FuelEconomyCruise As DataTypes.PlainNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelEconomyCruise As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyCruise
        Get
            Return _FuelEconomyCruise
        End Get
    End Property

    Private WithEvents _FuelEconomyDelay As DataTypes.PlainNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelEconomyDelay As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyDelay
        Get
            Return _FuelEconomyDelay
        End Get
    End Property

    Private WithEvents _FuelEconomyStops As DataTypes.PlainNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelEconomyStops As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyStops
        Get
            Return _FuelEconomyStops
        End Get
    End Property

    Private WithEvents _FuelEconomyTotal As DataTypes.PlainNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelEconomyTotal As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyTotal
        Get
            Return _FuelEconomyTotal
        End Get
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Same as passing SetDefaults = True, so every node goes through InitializeFieldValue.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' A Nothing parentIn throws on the schema lookup. m_Schema is assigned before any node is
    ''' created, so it is already set when each node receives Me and its name.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults, SetDefaults As Boolean)
		m_Parent = parentIn
		m_Schema = m_Parent.Schema.Children("FuelConsumption")

		_FuelConsumptionCruise = New DataTypes.ExtraNode(Me, "FuelConsumptionCruise")
		_FuelConsumptionDelay = New DataTypes.ExtraNode(Me, "FuelConsumptionDelay")
		_FuelConsumptionStops = New DataTypes.ExtraNode(Me, "FuelConsumptionStops")
		_FuelConsumptionTotal = New DataTypes.ExtraNode(Me, "FuelConsumptionTotal")
		_FuelEconomyCruise = New DataTypes.PlainNode(Me, "FuelEconomyCruise")
		_FuelEconomyDelay = New DataTypes.PlainNode(Me, "FuelEconomyDelay")
		_FuelEconomyStops = New DataTypes.PlainNode(Me, "FuelEconomyStops")
		_FuelEconomyTotal = New DataTypes.PlainNode(Me, "FuelEconomyTotal")


		' With SetDefaults False, InitializeFieldValue is skipped and all eight nodes keep
		' whatever state their constructors give them.
		If SetDefaults Then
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

    ''' <summary>
    ''' Reuses the schema objects of the source and its nodes but copies no values, so the new nodes
    ''' start as their constructors leave them. The new parent may differ from itemToClone.Parent.
    ''' Merge relies on this and calls AddChild afterwards to bring the values over.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults, ByVal itemToClone As SideFuelResults)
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

#Region " IDisposable Support "
    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return Me.disposedValue
        End Get
    End Property

    ''' <summary>
    ''' The disposedValue guard makes repeat calls do nothing. With disposing False no node is
    ''' touched, but the flag is still set. Once the nodes are Nothing, AddChild, WriteXml and
    ''' WriteText would fail on a NullReferenceException, and the public node properties return
    ''' Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposedValue Then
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

				' Breaks the link upward so this object no longer holds its parent after disposal.
				m_Parent = Nothing

			End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Leaves Me untouched and returns a new object. For example, merging under parent P gives an
    ''' instance whose Parent is P, with node schemas shared with Me and values copied from Me. A
    ''' newParent that is not a SideResults makes the CType throw InvalidCastException before
    ''' anything is built.
    ''' </summary>
    Public Function Merge(newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim typedParent As SideResults = CType(newParent, SideResults)
        Dim c As New SideFuelResults(typedParent, Me)
        c.AddChild(Me)
        Return c
    End Function

    Public Sub AddChild(fromObject As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' The cast throws if fromObject is not a SideFuelResults. Values are copied node by node into
        ' the existing nodes, which stay in place.
        Dim typedFromObject As SideFuelResults = CType(fromObject, SideFuelResults)
		' The copy order follows the property order; each node copies only from its same-named
		' counterpart.
		_FuelConsumptionCruise.CopyFrom(typedFromObject._FuelConsumptionCruise)
		_FuelConsumptionDelay.CopyFrom(typedFromObject._FuelConsumptionDelay)
		_FuelConsumptionStops.CopyFrom(typedFromObject._FuelConsumptionStops)
		_FuelConsumptionTotal.CopyFrom(typedFromObject._FuelConsumptionTotal)
		_FuelEconomyCruise.CopyFrom(typedFromObject._FuelEconomyCruise)
		_FuelEconomyDelay.CopyFrom(typedFromObject._FuelEconomyDelay)
		_FuelEconomyStops.CopyFrom(typedFromObject._FuelEconomyStops)
		_FuelEconomyTotal.CopyFrom(typedFromObject._FuelEconomyTotal)
	End Sub

	''' <summary>
	''' Despite its name, this method reads from the XML node rather than writing to it. Each child
	''' element is found by name among the direct children of xmlNode. A missing element is skipped
	''' and that node keeps its current value, so an element holding only FuelEconomyTotal updates
	''' just that one node.
	''' </summary>
	Public Sub WriteXml(xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

		Dim typedNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelConsumptionCruise")
		If Not typedNode Is Nothing Then
			_FuelConsumptionCruise.LoadFromXml(typedNode)
		End If


		Dim typedNode1 As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelConsumptionDelay")
		If Not typedNode1 Is Nothing Then
			_FuelConsumptionDelay.LoadFromXml(typedNode1)
		End If


		Dim typedNode2 As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelConsumptionStops")
		If Not typedNode2 Is Nothing Then
			_FuelConsumptionStops.LoadFromXml(typedNode2)
		End If


		Dim typedNode3 As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelConsumptionTotal")
		If Not typedNode3 Is Nothing Then
			_FuelConsumptionTotal.LoadFromXml(typedNode3)
		End If


		Dim typedNode4 As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelEconomyCruise")
		If Not typedNode4 Is Nothing Then
			_FuelEconomyCruise.LoadFromXml(typedNode4)
		End If


		Dim typedNode5 As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelEconomyDelay")
		If Not typedNode5 Is Nothing Then
			_FuelEconomyDelay.LoadFromXml(typedNode5)
		End If


		Dim typedNode6 As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelEconomyStops")
		If Not typedNode6 Is Nothing Then
			_FuelEconomyStops.LoadFromXml(typedNode6)
		End If


		Dim typedNode7 As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelEconomyTotal")
		If Not typedNode7 Is Nothing Then
			_FuelEconomyTotal.LoadFromXml(typedNode7)
		End If

	End Sub

	Public Sub WriteText(streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
		' When the check fails, nothing is written, not even the FuelConsumption wrapper, so the
		' enclosing output simply lacks this block.
		If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then

			' Only the wrapper tags end with a line break. The eight child elements are written
			' back to back on the line between them.
			streamWriter.WriteLine("<FuelConsumption>")

				' An empty value produces a self-closing tag. For example, "" gives
				' <FuelConsumptionCruise/>, while "12.5" gives
				' <FuelConsumptionCruise>12.5</FuelConsumptionCruise>. The same rule repeats for
				' each of the following seven nodes in a fixed order.
				Dim value As String = _FuelConsumptionCruise.ToXmlValue()
				If value = "" Then
					streamWriter.Write("<FuelConsumptionCruise/>")
				Else
					streamWriter.Write("<FuelConsumptionCruise>" & value & "</FuelConsumptionCruise>")
				End If
				Dim value1 As String = _FuelConsumptionDelay.ToXmlValue()
				If value1 = "" Then
					streamWriter.Write("<FuelConsumptionDelay/>")
				Else
					streamWriter.Write("<FuelConsumptionDelay>" & value1 & "</FuelConsumptionDelay>")
				End If
				Dim value2 As String = _FuelConsumptionStops.ToXmlValue()
				If value2 = "" Then
					streamWriter.Write("<FuelConsumptionStops/>")
				Else
					streamWriter.Write("<FuelConsumptionStops>" & value2 & "</FuelConsumptionStops>")
				End If
				Dim value3 As String = _FuelConsumptionTotal.ToXmlValue()
				If value3 = "" Then
					streamWriter.Write("<FuelConsumptionTotal/>")
				Else
					streamWriter.Write("<FuelConsumptionTotal>" & value3 & "</FuelConsumptionTotal>")
				End If
				Dim value4 As String = _FuelEconomyCruise.ToXmlValue()
				If value4 = "" Then
					streamWriter.Write("<FuelEconomyCruise/>")
				Else
					streamWriter.Write("<FuelEconomyCruise>" & value4 & "</FuelEconomyCruise>")
				End If
				Dim value5 As String = _FuelEconomyDelay.ToXmlValue()
				If value5 = "" Then
					streamWriter.Write("<FuelEconomyDelay/>")
				Else
					streamWriter.Write("<FuelEconomyDelay>" & value5 & "</FuelEconomyDelay>")
				End If
				Dim value6 As String = _FuelEconomyStops.ToXmlValue()
				If value6 = "" Then
					streamWriter.Write("<FuelEconomyStops/>")
				Else
					streamWriter.Write("<FuelEconomyStops>" & value6 & "</FuelEconomyStops>")
				End If
				' Last element before the wrapper closes. Element names here match those WriteXml
				' looks for, so text written here can be read back through it.
				Dim value7 As String = _FuelEconomyTotal.ToXmlValue()
				If value7 = "" Then
					streamWriter.Write("<FuelEconomyTotal/>")
				Else
					streamWriter.Write("<FuelEconomyTotal>" & value7 & "</FuelEconomyTotal>")
				End If

			streamWriter.WriteLine("</FuelConsumption>")
		End If
	End Sub
#End Region

	''' <summary>
	''' Lets listeners watch one object instead of subscribing to the eight nodes separately.
	''' </summary>
	Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

	Private Sub DataChangedHandler(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
		' The sender is the node that changed, not this object, so a listener can tell which of
		' the eight values moved.
		RaiseEvent DataChangedEvent(sender, e)
	End Sub

End Class
End Namespace
