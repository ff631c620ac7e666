' Holds one fly-through entry as child nodes of a FlyThroughGroup: a name, a point list and a
' frame count. Its schema is taken from the group's "FlyThrough" schema child. Changes raised by
' any of the three nodes are passed on as this item's own DataChangedEvent. Merge builds a fresh
' item under another group from this item's node schemas, then copies the values across with
' AddChild. WriteXml loads values from an existing XML node, and WriteText writes a FlyThrough
' element to a stream only when the permission check passes.
Imports System.IO
Imports System.Xml

Imports Framework.DataModel.Types
Imports Core
Imports BendContracts
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults

	Public Class FlyThroughItem
		Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IFlythrough

		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

		Private _Parent As FlyThroughGroup
		Private ReadOnly _Schema As SchemaElement
		''' <summary>
		''' Starts as False and is changed only through the IMembershipItem setter.
		''' </summary>
		Private _IsInCollection As Boolean = False
		Private WithEvents _Name As MetaString
		Private WithEvents _Points As MetaString
		Private WithEvents _TotalFrames As IntNode
		Private disposedValue As Boolean

#Region " Properties "

		Public ReadOnly Property Parent() As FlyThroughGroup
			Get
				Return Me._Parent
			End Get
		End Property

		Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
			Get
				Return Me._Parent
			End Get
		End Property

		Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
			Get
				Return Me._Schema
			End Get
		End Property

		Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
			Get
				Return Me._IsInCollection
			End Get
			Set(ByVal value As Boolean)
				Me._IsInCollection = value
			End Set
		End Property

		<CollectionItem(True, False)>
		Public ReadOnly Property Name() As MetaString Implements IFlythrough.Name, INamedItem.Name
			Get
				Return Me._Name
			End Get
		End Property

		<CollectionItem(True, False)>
		Public ReadOnly Property Points() As MetaString Implements IFlythrough.Points
			Get
				Return Me._Points
			End Get
		End Property

		<CollectionItem(True, False)>
		Public ReadOnly Property TotalFrames() As IntNode Implements IFlythrough.TotalFrames
			Get
				Return Me._TotalFrames
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New(ByVal parentIn As FlyThroughGroup)
			Me.New(parentIn, True)
		End Sub

		''' <summary>
		''' When SetDefaults is False, InitializeFieldValue is skipped, so the three nodes keep
		''' whatever values the MetaString and IntNode constructors give them.
		''' </summary>
		Public Sub New(ByVal parentIn As FlyThroughGroup, ByVal SetDefaults As Boolean)
			MyBase.New()
			Me._Parent = parentIn
			' parentIn must not be Nothing, and its schema must have a child named "FlyThrough".
			' The schema is set before the nodes are built with Me as their owner.
			Me._Schema = Me._Parent.Schema.Children("FlyThrough")

			Me._Name = New MetaString(Me, "Name")
			Me._Points = New MetaString(Me, "Points")
			Me._TotalFrames = New IntNode(Me, "TotalFrames")

			If SetDefaults Then
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Name)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Points)
				DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFrames)
			End If

		End Sub

		''' <summary>
		''' Only the schemas of itemToClone are reused here, not its values. The nodes stay unfilled
		''' until AddChild copies them, which is the order Merge uses.
		''' </summary>
		Public Sub New(ByVal parentIn As FlyThroughGroup, ByVal itemToClone As FlyThroughItem)
			MyBase.New()
			Me._Parent = parentIn

			Me._Schema = itemToClone.Schema

			Me._Name = New MetaString(Me, itemToClone._Name.Schema)
			Me._Points = New MetaString(Me, itemToClone._Points.Schema)
			Me._TotalFrames = New IntNode(Me, itemToClone._TotalFrames.Schema)

		End Sub

#End Region

#Region " Dispose "

		Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
			Get
				Return Me.disposedValue
			End Get
		End Property

		''' <summary>
		''' disposedValue makes repeated calls do nothing. After disposal, the node fields and the
		''' parent are Nothing, so the property getters return Nothing.
		''' </summary>
		Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposedValue Then
				If disposing Then
					' dispose managed state (managed objects)

					Me._Name.Dispose()
					Me._Name = Nothing

					Me._Points.Dispose()
					Me._Points = Nothing

					Me._TotalFrames.Dispose()
					Me._TotalFrames = Nothing

					Me._Parent = Nothing
				End If
			End If
			Me.disposedValue = True
		End Sub

		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

#End Region

#Region " Merge "

		''' <summary>
		''' parentIn must be a FlyThroughGroup, or CType throws InvalidCastException. The result is
		''' a new item with copied values, and Me is left as it was.
		''' </summary>
		Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
			Dim parentGroup As FlyThroughGroup = CType(parentIn, FlyThroughGroup)
			Dim newItem As New FlyThroughItem(parentGroup, Me)
			newItem.AddChild(Me)
			Return newItem
		End Function

		''' <summary>
		''' itemIn must be a FlyThroughItem. Each node copies from its counterpart, and any change
		''' event this raises is forwarded by OnChildDataChanged.
		''' </summary>
		Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
			Dim source As FlyThroughItem = CType(itemIn, FlyThroughItem)
			Me._Name.CopyFrom(source._Name)
			Me._Points.CopyFrom(source._Points)
			Me._TotalFrames.CopyFrom(source._TotalFrames)
		End Sub

#End Region

#Region " Serialization "

		''' <summary>
		''' Reads from the Name, Points and TotalFrames child elements of xmlInNode. If an element
		''' is missing, that node keeps its current value. TotalFrames is read with LoadFromXml,
		''' while the two strings use ReadXml.
		''' </summary>
		Public Sub WriteXml(ByVal xmlInNode As XmlNode) Implements IModelObject.WriteXml
			Dim _Element As XmlNode
			_Element = xmlInNode.SelectSingleNode("Name")
			If Not _Element Is Nothing Then
				Me._Name.ReadXml(_Element)
			End If

			_Element = xmlInNode.SelectSingleNode("Points")
			If Not _Element Is Nothing Then
				Me._Points.ReadXml(_Element)
			End If

			_Element = xmlInNode.SelectSingleNode("TotalFrames")
			If Not _Element Is Nothing Then
				Me._TotalFrames.LoadFromXml(_Element)
			End If

		End Sub

		Public Sub WriteText(ByVal xmlOut As StreamWriter) Implements IModelObject.WriteText
			' When the schema is not permitted, nothing is written at all, not even an empty
			' FlyThrough element.
			If Not PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then Return
			' Only the opening and closing tags end with a line break, so the three child elements
			' are written together on one line between them.
			xmlOut.WriteLine("<FlyThrough>")

			Dim val As String
			val = Me._Name.GetXmlText()
			' An empty value gives a self-closing tag. For example, a Name of "" writes <Name/>,
			' while "A" writes <Name>A</Name>. The text goes out exactly as GetXmlText returns it.
			If val = "" Then
				xmlOut.Write("<Name/>")
			Else
				xmlOut.Write("<Name>" + val + "</Name>")
			End If

			val = Me._Points.GetXmlText()
			If val = "" Then
				xmlOut.Write("<Points/>")
			Else
				xmlOut.Write("<Points>" + val + "</Points>")
			End If

			' TotalFrames uses SaveToXml instead of GetXmlText, with the same rule for an empty
			' result.
			val = Me._TotalFrames.SaveToXml()
			If val = "" Then
				xmlOut.Write("<TotalFrames/>")
			Else
				xmlOut.Write("<TotalFrames>" + val + "</TotalFrames>")
			End If
			xmlOut.WriteLine("</FlyThrough>")

		End Sub

#End Region

#Region " Events "

		''' <summary>
		''' The sender is still the child node that changed, so listeners can tell which of the
		''' three fields raised the event.
		''' </summary>
		Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _Name.DataChangedEvent, _Points.DataChangedEvent, _TotalFrames.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, args)
		End Sub

#End Region

	End Class

End Namespace
