' Holds the traffic entry and the source list of one FeederPathSegment, and moves them between
' XML, text output and copies under another parent. The Entry child and each SourceItem are model
' objects in their own right, so every operation here delegates to them, visiting the Entry first
' and then the list. Change events from the Entry and from the collection are relayed through a
' single DataChangedEvent.
Option Strict

Imports System.Xml

Imports TRANSYTDataModel.TRANSYTData

Imports Core

Imports SchemaModel

Namespace TransytResults
	''' <summary>
	''' Traffic sources of one FeederPathSegment: a single Entry followed by a list of SourceItem children. The
	''' schema is the parent schema's "Sources" child.
	''' </summary>
	Public Class SourceSet
		Implements IDisposable
		Implements IModelObject
		Implements ILinkSources


#Region "Private Members"

		Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

		Private m_Parent As FeederPathSegment
		Private ReadOnly m_Schema As SchemaElement

#End Region ' Private Members

#Region "Attribute Data Items"

		Public ReadOnly Property Parent() As FeederPathSegment
			Get
				Return m_Parent
			End Get
		End Property
		Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
			Get
				Return Parent
			End Get
		End Property
		Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
			Get
				Return m_Schema
			End Get
		End Property

		Private WithEvents _Entry As TrafficEntry
		Private ReadOnly Property ILinkSources_Entry() As IEntry Implements ILinkSources.Entry
			Get
				Return _Entry
			End Get
		End Property
		<CollectionItem(True, False)> _
		Public ReadOnly Property Entry() As TrafficEntry
			Get
				Return _Entry
			End Get
		End Property

#End Region ' Attribute Data Items

#Region "Child Collections"
		Private WithEvents _Sources As DataCollection(Of SourceItem)
		Private ReadOnly Property ILinkSources_Source() As ISchemaEnumerable(Of ILinkSource) Implements ILinkSources.Source
			Get
				Return _Sources
			End Get
		End Property
		<CollectionItem(True, True)> _
		Public ReadOnly Property Sources() As ISortableList(Of SourceItem)
			Get
				Return _Sources
			End Get
		End Property
#End Region ' Child Collections

#Region "Construction"

		Public Sub New(ByVal parentIn As FeederPathSegment)
			Me.New(parentIn, True)
		End Sub
		''' <summary>
		''' SetDefaults is passed down to the Entry; the source list always starts empty. The
		''' collection name Source is also the element name WriteXml selects.
		''' </summary>
		Public Sub New(ByVal parentIn As FeederPathSegment, ByVal SetDefaults As Boolean)

			' parent constructor variables
			m_Parent = parentIn
			m_Schema = m_Parent.Schema.Children("Sources")

			' child classes
			_Entry = New TrafficEntry(Me, SetDefaults)

			' child collection variables
			_Sources = New DataCollection(Of SourceItem)(Me, "Source")

		End Sub
		''' <summary>
		''' Cloning constructor: takes the schemas from the source set so the new parent's schema is
		''' not consulted; the list starts empty and is filled later by AddChild.
		''' </summary>
		Public Sub New(ByVal parentIn As FeederPathSegment, ByVal itemToClone As SourceSet)

			' parent constructor variables
			m_Parent = parentIn
			Me.m_Schema = itemToClone.Schema

			' child classes
			_Entry = New TrafficEntry(Me, itemToClone._Entry)

			' child collection variables
			_Sources = New DataCollection(Of SourceItem)(Me, itemToClone._Sources.Schema)

		End Sub

#End Region ' Construction

#Region "IDisposable Implementation"

		Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
			Get
				Return Me.m_IsDisposed
			End Get
		End Property
		''' <summary>
		''' Items are disposed one by one before the list is cleared and dropped.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal bDisposing As Boolean)
			If Not m_IsDisposed Then
				If bDisposing Then

					' child disposal
					_Entry.Dispose()
					_Entry = Nothing

					' child collection disposal
					For Each item As SourceItem In _Sources
						item.Dispose()
					Next
					_Sources.Clear()
					_Sources = Nothing

					' parent disposal
					m_Parent = Nothing

				End If
			End If
			m_IsDisposed = True
		End Sub
		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		Private m_IsDisposed As Boolean = False

#End Region ' IDisposable Implementation

#Region "Copy To"

		Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
			Dim newParent As FeederPathSegment = DirectCast(parentIn, FeederPathSegment)
			Dim newClone As New SourceSet(newParent, Me)
			newClone.AddChild(Me)
			Return newClone
		End Function
		''' <summary>
		''' Replaces rather than appends: the list is cleared, then each source item is merged with
		''' this set as its parent, so the copies belong here and not to objectIn. With three items
		''' in objectIn this set ends with exactly three, whatever it held before.
		''' </summary>
		Public Sub AddChild(ByVal objectIn As IHierarchyNode) Implements IHierarchyNode.AddChild
			Dim typedObjectIn As SourceSet = DirectCast(objectIn, SourceSet)

			_Entry.AddChild(typedObjectIn._Entry)

			_Sources.Clear()
			For Each child As SourceItem In typedObjectIn._Sources
				_Sources.Add(DirectCast(child.Merge(Me), SourceItem))
			Next

		End Sub

#End Region ' Copy To

#Region "Reading Data"

		''' <summary>
		''' Loads from the XML node. The list is cleared first, so reading the same node twice gives
		''' one copy of each Source, not two; items are built with defaults off because their values
		''' come from their own node. A missing Entry element leaves the Entry unchanged.
		''' </summary>
		Public Sub WriteXml(ByVal nodeIn As System.Xml.XmlNode) Implements IModelObject.WriteXml

			Dim elem_Entry As XmlNode = nodeIn.SelectSingleNode("Entry")
			If (elem_Entry IsNot Nothing) Then
				_Entry.WriteXml(elem_Entry)
			End If

			Dim childNode As SourceItem

			_Sources.Clear()
			For Each xmlNodeChild As XmlNode In nodeIn.SelectNodes("Source")
				childNode = New SourceItem(Me, False)
				childNode.WriteXml(xmlNodeChild)
				_Sources.Add(DirectCast(childNode, SourceItem))
			Next

		End Sub

#End Region ' Reading Data

#Region "Writing Data"

		''' <summary>
		''' The Entry is written before the source items, inside one Sources element; nothing at all
		''' is written when the schema is not permitted.
		''' </summary>
		Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText

			If (PermittedTrafficChecker.IsSchemaPermitted(Me, Schema)) Then
				writer.WriteLine("<Sources>")
				_Entry.WriteText(writer)
				For Each childObject As SourceItem In _Sources
					childObject.WriteText(writer)
				Next
				writer.WriteLine("</Sources>")
			End If

		End Sub

#End Region ' Writing Data

#Region "Events"

		Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Entry.DataChangedEvent, _Sources.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, e)
		End Sub

#End Region ' Events

	End Class ' SourceSet
End Namespace
