' Holds a bus dispersion settings block of seven value nodes under a Buses parent and moves it
' between the data model, XML input and text output. The constructors build the nodes against the
' parent's "Advanced" schema element, either with default values or as empty copies that share
' another instance's schemas. Merge clones an instance by calling the cloning constructor and then
' AddChild, which copies each node's value across. WriteXml reads values from an XML node,
' WriteText writes an <Advanced> block, and ChildDataChanged relays every node change to this
' object's own DataChangedEvent. Dispose releases the nodes and the parent link.
Option Strict On
Option Explicit On
Option Infer On

Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
	Public Class BusesAdvanced
		Implements IDisposable, IModelObject, IDispersionAdvanced 'Implements the DataModel interfaces (so we can look for them using a "Gets")
#Region " INotifyPropertyChanged stuff... "
		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region
#Region " Class vars "
		''' <summary>
		''' Assigned in every constructor and cleared by Dispose(True), so Parent and the
		''' IHierarchyNode parent both return Nothing after disposal.
		''' </summary>
		Private m_Parent As Buses 'The parent collection that this object may belong to 
		''' <summary>
		''' Read-only after construction: either looked up from the parent's schema or shared with
		''' the instance being cloned. WriteText passes it to the permission check.
		''' </summary>
		Private ReadOnly m_Schema As SchemaElement
#End Region 'Class vars
#Region " New Functions and Init stuff... "

#Region " New and Dispose Functions... "
		Public Sub New(ByVal parentIn As Buses)
			' Delegates with SetDefaults = True, so every node starts from its initialized value.
			MyClass.New(parentIn, True)
		End Sub

		Public Sub New(ByVal parentIn As Buses, ByVal SetDefaults As Boolean)
			m_Parent = parentIn
			' parentIn must not be Nothing, and its schema must have an "Advanced" child; each
			' node below is then created by name with Me as its owner.
			m_Schema = m_Parent.Schema.Children("Advanced")
#Region " Init the contained Objects... "
			MyClass._DispersalType = New DispersionTypeNode(Me, "DispersalType")
			MyClass._DispersionCoefficient1 = New IntNode(Me, "DispersionCoefficient1")
			MyClass._DispersionCoefficient2 = New IntNode(Me, "DispersionCoefficient2")
			MyClass._TravelTimeCoefficient1 = New IntNode(Me, "TravelTimeCoefficient1")
			MyClass._TravelTimeCoefficient2 = New IntNode(Me, "TravelTimeCoefficient2")
			MyClass._UseNetworkDefaultAcceleration = New BoolDataItem(Me, "UseNetworkDefaultAcceleration")
			MyClass._Acceleration = New DoubleField(Me, "Acceleration")
			' When False, InitializeFieldValue is skipped and each node keeps whatever state its
			' constructor gives it.
			If SetDefaults Then
				DataModelUtilities.UtilDataModel.InitializeFieldValue(MyClass._DispersalType)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(MyClass._DispersionCoefficient1)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(MyClass._DispersionCoefficient2)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(MyClass._TravelTimeCoefficient1)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(MyClass._TravelTimeCoefficient2)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(MyClass._UseNetworkDefaultAcceleration)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(MyClass._Acceleration)
			End If
#End Region
		End Sub

		''' <summary>
		''' Builds fresh nodes on the same schema elements as itemToClone but copies no values.
		''' Merge calls AddChild afterwards to fill them in.
		''' </summary>
		Public Sub New(ByVal parentIn As Buses, ByVal itemToClone As BusesAdvanced)
			m_Parent = parentIn
			m_Schema = itemToClone.Schema
#Region " Clone the contained Objects... "
			MyClass._DispersalType = New DispersionTypeNode(Me, itemToClone._DispersalType.Schema)
			MyClass._DispersionCoefficient1 = New IntNode(Me, itemToClone._DispersionCoefficient1.Schema)
			MyClass._DispersionCoefficient2 = New IntNode(Me, itemToClone._DispersionCoefficient2.Schema)
			MyClass._TravelTimeCoefficient1 = New IntNode(Me, itemToClone._TravelTimeCoefficient1.Schema)
			MyClass._TravelTimeCoefficient2 = New IntNode(Me, itemToClone._TravelTimeCoefficient2.Schema)
			MyClass._UseNetworkDefaultAcceleration = New BoolDataItem(Me, itemToClone._UseNetworkDefaultAcceleration.Schema)
			MyClass._Acceleration = New DoubleField(Me, itemToClone._Acceleration.Schema)
#End Region 'Clone the contained Objects..
		End Sub

#Region " IDisposable Support... "
		Private disposedValue As Boolean ' To detect redundant calls

		' IDisposable
		Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
			Get
				Return disposedValue
			End Get
		End Property

		''' <summary>
		''' IDisposable Support.  Put cleanup code in this method.
		''' </summary>
		''' <remarks></remarks>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			' The guard makes a second Dispose call skip the child disposal, so already released
			' nodes are not touched again.
			If Not Me.disposedValue Then
				If disposing Then
					_DispersalType.Dispose()
					' Assigning Nothing to a WithEvents field also unhooks ChildDataChanged from
					' the released node.
					_DispersalType = Nothing
					_DispersionCoefficient1.Dispose()
					_DispersionCoefficient1 = Nothing
					_DispersionCoefficient2.Dispose()
					_DispersionCoefficient2 = Nothing
					_TravelTimeCoefficient1.Dispose()
					_TravelTimeCoefficient1 = Nothing
					_TravelTimeCoefficient2.Dispose()
					_TravelTimeCoefficient2 = Nothing
					_UseNetworkDefaultAcceleration.Dispose()
					_UseNetworkDefaultAcceleration = Nothing
					_Acceleration.Dispose()
					_Acceleration = Nothing

					'This is the parent buses object, set it to nothing before we leave
					m_Parent = Nothing
				End If
			End If
			' Set outside the guard, so IsDisposed reports True even after Dispose(False), which
			' releases nothing.
			Me.disposedValue = True
		End Sub

		''' <summary>
		''' IDisposable Support.  Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		''' </summary>
		''' <remarks></remarks>
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region

#End Region 'New and Init Functions...
#End Region 'New Functions and Init stuff...
#Region " Interface Functions... "
		''' <summary>
		''' Clone Support
		''' </summary>
		''' <remarks></remarks>
		Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
			' DirectCast throws InvalidCastException when parentIn is not a Buses.
			Dim bParent As Buses = DirectCast(parentIn, Buses)
			Dim NewObject As New BusesAdvanced(bParent, Me)
			' Cloning takes two steps: the structure comes from the cloning constructor and the
			' values from AddChild. The result points at bParent, but this method does not add it
			' to bParent.
			NewObject.AddChild(Me)
			Return NewObject
		End Function

		''' <summary>
		''' Update the class from anything that implements IHierarchyNode
		''' </summary>
		''' <remarks></remarks>
		Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
			' source must be a BusesAdvanced, or the cast throws. Each node then copies from its
			' counterpart, one by one.
			Dim DataIn As BusesAdvanced = DirectCast(source, BusesAdvanced)
#Region " Update the Contained Objects... "
			MyClass._DispersalType.CopyFrom(DataIn._DispersalType)
			MyClass._DispersionCoefficient1.CopyFrom(DataIn._DispersionCoefficient1)
			MyClass._DispersionCoefficient2.CopyFrom(DataIn._DispersionCoefficient2)
			MyClass._TravelTimeCoefficient1.CopyFrom(DataIn._TravelTimeCoefficient1)
			MyClass._TravelTimeCoefficient2.CopyFrom(DataIn._TravelTimeCoefficient2)
			MyClass._UseNetworkDefaultAcceleration.CopyFrom(DataIn._UseNetworkDefaultAcceleration)
			MyClass._Acceleration.CopyFrom(DataIn._Acceleration)
#End Region 'Update the Contained Objects...
		End Sub

		''' <summary>
		''' load the objects data from the passed XmlNode 
		''' </summary>
		''' <remarks></remarks>
		Public Sub WriteXml(ByVal dataNode As Xml.XmlNode) Implements IModelObject.WriteXml
			' Despite its name, this loads values. Each element is looked up by name among
			' dataNode's direct children, so element order does not matter. A missing element
			' leaves that field unchanged, so partial XML overrides only what it contains.
			Dim TempNode As Xml.XmlNode
			TempNode = dataNode.SelectSingleNode("DispersalType")
			If TempNode IsNot Nothing Then
				_DispersalType.LoadFromXml(TempNode)
			End If
			TempNode = dataNode.SelectSingleNode("DispersionCoefficient1")
			If TempNode IsNot Nothing Then
				_DispersionCoefficient1.LoadFromXml(TempNode)
			End If
			TempNode = dataNode.SelectSingleNode("DispersionCoefficient2")
			If TempNode IsNot Nothing Then
				_DispersionCoefficient2.LoadFromXml(TempNode)
			End If
			TempNode = dataNode.SelectSingleNode("TravelTimeCoefficient1")
			If TempNode IsNot Nothing Then
				_TravelTimeCoefficient1.LoadFromXml(TempNode)
			End If
			TempNode = dataNode.SelectSingleNode("TravelTimeCoefficient2")
			If TempNode IsNot Nothing Then
				_TravelTimeCoefficient2.LoadFromXml(TempNode)
			End If
			TempNode = dataNode.SelectSingleNode("UseNetworkDefaultAcceleration")
			If TempNode IsNot Nothing Then
				' The boolean item loads through ReadXml, while the other nodes use LoadFromXml.
				_UseNetworkDefaultAcceleration.ReadXml(TempNode)
			End If
			TempNode = dataNode.SelectSingleNode("Acceleration")
			If TempNode IsNot Nothing Then
				_Acceleration.LoadFromXml(TempNode)
			End If
		End Sub

		''' <summary>
		''' Save the object to the passed StreamWriter
		''' </summary>
		''' <remarks></remarks>
		Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
			' When the schema is not permitted, nothing is written, not even the <Advanced>
			' wrapper.
			If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) = False Then Exit Sub
			' The wrapper tags use WriteLine and the inner elements use Write, so all seven
			' elements end up on one line between the opening and closing tags.
			writer.WriteLine("<Advanced>")
			Dim SaveString As String
#Region " Save the contained Items... "
			' The cast selects the StringNodeBase SaveToXml for the dispersal type node.
			SaveString = CType(_DispersalType, DataTypes.StringNodeBase).SaveToXml
			' An empty result gives a self-closing tag, such as <DispersalType/>. Otherwise the
			' text is wrapped as returned, so a value of 5 becomes
			' <DispersionCoefficient1>5</DispersionCoefficient1> in the same pattern below.
			If SaveString = "" Then
				writer.Write("<DispersalType/>")
			Else
				writer.Write("<DispersalType>" & SaveString & "</DispersalType>")
			End If
			SaveString = _DispersionCoefficient1.SaveToXml
			If SaveString = "" Then
				writer.Write("<DispersionCoefficient1/>")
			Else
				writer.Write("<DispersionCoefficient1>" & SaveString & "</DispersionCoefficient1>")
			End If
			SaveString = _DispersionCoefficient2.SaveToXml
			If SaveString = "" Then
				writer.Write("<DispersionCoefficient2/>")
			Else
				writer.Write("<DispersionCoefficient2>" & SaveString & "</DispersionCoefficient2>")
			End If
			SaveString = _TravelTimeCoefficient1.SaveToXml
			If SaveString = "" Then
				writer.Write("<TravelTimeCoefficient1/>")
			Else
				writer.Write("<TravelTimeCoefficient1>" & SaveString & "</TravelTimeCoefficient1>")
			End If
			SaveString = _TravelTimeCoefficient2.SaveToXml
			If SaveString = "" Then
				writer.Write("<TravelTimeCoefficient2/>")
			Else
				writer.Write("<TravelTimeCoefficient2>" & SaveString & "</TravelTimeCoefficient2>")
			End If
			' The boolean item returns its text from WriteXml, the counterpart of the ReadXml call
			' used when loading.
			SaveString = _UseNetworkDefaultAcceleration.WriteXml
			If SaveString = "" Then
				writer.Write("<UseNetworkDefaultAcceleration/>")
			Else
				writer.Write("<UseNetworkDefaultAcceleration>" & SaveString & "</UseNetworkDefaultAcceleration>")
			End If
			' The double field produces its text through ToXmlValue rather than SaveToXml.
			SaveString = _Acceleration.ToXmlValue
			If SaveString = "" Then
				writer.Write("<Acceleration/>")
			Else
				writer.Write("<Acceleration>" & SaveString & "</Acceleration>")
			End If
#End Region 'Save the contained Items...
			writer.WriteLine("</Advanced>")
		End Sub

#End Region 'Interface functions...
#Region " Events Handlers... "
		''' <summary>
		''' One handler serves all seven WithEvents nodes. It re-raises with the original sender and
		''' args, so listeners above this object can tell which field changed.
		''' </summary>
		Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _DispersalType.DataChangedEvent, _DispersionCoefficient1.DataChangedEvent, _DispersionCoefficient2.DataChangedEvent, _TravelTimeCoefficient1.DataChangedEvent, _TravelTimeCoefficient2.DataChangedEvent, _UseNetworkDefaultAcceleration.DataChangedEvent, _Acceleration.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, args)
		End Sub
#End Region
		Public ReadOnly Property Parent() As Buses
			Get
				Return m_Parent
			End Get
		End Property

		''' <summary>
		''' Private, so it is reachable only through IHierarchyNode; it returns the same parent as
		''' Parent, typed as IModelObject.
		''' </summary>
		Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
			Get
				Return m_Parent
			End Get
		End Property

		Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
			Get
				Return m_Schema
			End Get
		End Property

#Region " Create the contained Objects data access properties... "

#Region " DispersalType data access properties.. "
		''' <summary>
		''' Declared WithEvents so the Handles clause on ChildDataChanged can subscribe to the node,
		''' and likewise for the six nodes below.
		''' </summary>
		Private WithEvents _DispersalType As DispersionTypeNode
		<CollectionItem(True, False)>
		Public ReadOnly Property DispersalType() As DispersionTypeNode Implements IDispersionAdvanced.DispersalType
			Get
				Return _DispersalType
			End Get
		End Property
#End Region 'DispersalType data access properties.. 
#Region " DispersionCoefficient1 data access properties.. "
		Private WithEvents _DispersionCoefficient1 As IntNode
		<CollectionItem(True, False)>
		Public ReadOnly Property DispersionCoefficient1() As IntNode Implements IDispersionAdvanced.DispersionCoefficient1
			Get
				Return _DispersionCoefficient1
			End Get
		End Property
#End Region 'DispersionCoefficient1 data access properties.. 
#Region " DispersionCoefficient2 data access properties.. "
		Private WithEvents _DispersionCoefficient2 As IntNode
		<CollectionItem(True, False)>
		Public ReadOnly Property DispersionCoefficient2() As IntNode Implements IDispersionAdvanced.DispersionCoefficient2
			Get
				Return _DispersionCoefficient2
			End Get
		End Property
#End Region 'DispersionCoefficient2 data access properties.. 
#Region " TravelTimeCoefficient1 data access properties.. "
		Private WithEvents _TravelTimeCoefficient1 As IntNode
		<CollectionItem(True, False)>
		Public ReadOnly Property TravelTimeCoefficient1() As IntNode Implements IDispersionAdvanced.TravelTimeCoefficient1
			Get
				Return _TravelTimeCoefficient1
			End Get
		End Property
#End Region 'TravelTimeCoefficient1 data access properties.. 
#Region " TravelTimeCoefficient2 data access properties.. "
		Private WithEvents _TravelTimeCoefficient2 As IntNode
		<CollectionItem(True, False)>
		Public ReadOnly Property TravelTimeCoefficient2() As IntNode Implements IDispersionAdvanced.TravelTimeCoefficient2
			Get
				Return _TravelTimeCoefficient2
			End Get
		End Property
#End Region 'TravelTimeCoefficient2 data access properties.. 
#Region " UseNetworkDefaultAcceleration data access properties.. "
		Private WithEvents _UseNetworkDefaultAcceleration As BoolDataItem
		<CollectionItem(True, False)>
		Public ReadOnly Property UseNetworkDefaultAcceleration() As BoolDataItem Implements IDispersionAdvanced.UseNetworkDefaultAcceleration
			Get
				Return _UseNetworkDefaultAcceleration
			End Get
		End Property
#End Region 'UseNetworkDefaultAcceleration data access properties.. 
#Region " Acceleration data access properties.. "
		Private WithEvents _Acceleration As DoubleField
		<CollectionItem(True, False)>
		Public ReadOnly Property Acceleration() As DoubleField Implements IDispersionAdvanced.Acceleration
			Get
				Return _Acceleration
			End Get
		End Property
#End Region 'Acceleration data access properties.. 

#End Region 'Create the contained Objects data access properties...
	End Class 'BusesAdvanced
End Namespace
