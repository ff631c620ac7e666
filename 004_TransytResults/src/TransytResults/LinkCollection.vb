' Holds the Link objects of a Network and ties them to the "Links" schema element below the
' network's schema. Link contents are loaded from XML "Link" nodes and written out as a <Links>
' text block. Merge and AddChild copy the collection under a new parent by merging each link.
' Change events from the inner collection are raised again as this object's DataChangedEvent, and
' Dispose disposes each link.
Imports Core
Imports SchemaModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class LinkCollection
	Implements IDisposable, IModelObject

	Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
	Private _Parent As Network
	Public ReadOnly Property Parent As Network 
		Get 
			Return _Parent
		End Get
	End Property
	''' <summary>
	''' Gives the interface an IModelObject view of the parent, so the public Parent property can
	''' stay typed as Network.
	''' </summary>
	Private ReadOnly Property InterfaceParent As IModelObject Implements IHierarchyNode.Parent
		Get
			Return _Parent
		End Get
	End Property
	Private ReadOnly _Schema As SchemaElement
	Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
		Get
			Return _Schema
		End Get
	End Property
	Private WithEvents _Links As UniqueIdCollection(Of Link)
	<CollectionItem(True, True)>
	Public ReadOnly Property Links As IUniqueIndexed(Of Link)
		Get
			Return _Links
		End Get
	End Property

	Public Sub New(parentIn As Network)
		Me.New(parentIn, True)
	End Sub
	Public Sub New(parentIn As Network, SetDefaults As Boolean)
		MyBase.New()
		_Parent = parentIn
		_Schema = _Parent.Schema.Children("Links")
		_Links = New UniqueIdCollection(Of Link)(Me, "Link")
	End Sub
	''' <summary>
	''' Copying constructor that reuses the source's schemas but starts with no links; AddChild
	''' fills them in afterwards.
	''' </summary>
	Public Sub New(parentIn As Network, itemToClone As LinkCollection)
		_Parent = parentIn
		_Schema = itemToClone.Schema
		_Links = New UniqueIdCollection(Of Link)(Me, itemToClone._Links.Schema)
	End Sub
	#Region " IDisposable Support "
	Private isDisposedValue As Boolean  ' To detect redundant calls
	Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
		Get
			Return isDisposedValue
		End Get
	End Property
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me.isDisposedValue Then
			If disposing Then
				For Each link As Link In _Links
					link.Dispose()
				Next
				_Links.Clear()
				_Links = Nothing
				_Parent = Nothing
			End If
		End If
		' The flag is set even when disposing is False, so any later call does nothing.
		Me.isDisposedValue = True
	End Sub
	Public Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
	#End Region
	Public Function Merge(parentObject As IModelObject) As IModelObject Implements IModelObject.Merge
		Dim parentIn As Network = DirectCast(parentObject, Network)
		' The copy is built under the new network first, so each link's Merge in AddChild gets the
		' new collection as its parent.
		Dim returnObject As New LinkCollection(parentIn, Me)
		returnObject.AddChild(Me)
		Return returnObject   'return the new Object
	End Function

	Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
		Dim objectToClone As LinkCollection = DirectCast(source, LinkCollection)
		' Clearing first makes AddChild replace the contents rather than append to them.
		_Links.Clear()
		For Each link As Link In objectToClone._Links
			_Links.Add(DirectCast(link.Merge(Me), Link))
		Next
	End Sub
	Public Sub WriteXml(xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
		' Despite its name, this reads links from the node's "Link" children and replaces any
		' existing links.
		_Links.Clear()
		For Each linkNode As System.Xml.XmlNode In xmlNode.SelectNodes("Link")
			Dim newLink As New Link(Me, False)
			newLink.WriteXml(linkNode)
			_Links.Add(newLink)
		Next
	End Sub
	Public Sub WriteText(writer As System.IO.StreamWriter) Implements IModelObject.WriteText
		' If the schema is not permitted, nothing is written, not even the enclosing tags.
		If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then		
			'tag is in the schema and may be required for this object
				writer.WriteLine("<Links>")
				For Each childObject As Link In _Links
					childObject.WriteText(writer)
				Next
			writer.WriteLine("</Links>")
		End If
	End Sub
	Private Sub OnLinksDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _Links.DataChangedEvent
		RaiseEvent DataChangedEvent(sender, e)
	End Sub
End Class
End Namespace
