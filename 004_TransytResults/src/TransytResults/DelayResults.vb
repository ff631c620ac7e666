' Holds the delay results for one results file under an ErrorResultsContainer: a filename, a
' file-present flag and a collection of DelayResultItem entries. WriteXml rebuilds the whole
' collection from the ResultItem nodes of a VDelayResults element. WriteText writes that element
' back, and each item writes its own markup. Merge deep-copies the object and its items under a
' new parent. Change events from the two fields and the collection are forwarded through this
' object's DataChangedEvent.
Imports System.Xml
Imports System.IO
Imports Framework.DataModel
Imports Framework.DataModel.Types

Namespace TransytResults
	Public Class DelayResults
		Implements Core.IModelObject, IDisposable, IResultsFile

		''' <summary>
		''' Initializes a new instance of the DelayResults class.
		''' </summary>
		Public Sub New(ByVal parentIn As ErrorResultsContainer)
			Me.New(parentIn, True)
		End Sub
		''' <summary>
		''' Initializes a new instance of the DelayResults class.
		''' </summary>
		Public Sub New(ByVal parentIn As ErrorResultsContainer, ByVal SetDefaults As Boolean)
			m_Parent = parentIn
			' The schema child name matches the VDelayResults element that WriteText emits and
			' WriteXml expects.
			m_Schema = m_Parent.Schema.Children("VDelayResults")
			_ResultsFilename = New MetaString(Me, "ResultsFilename")
			_FilePresent = New DataTypes.BoolDataItem(Me, "FilePresent")
			' Each DelayResultItem looks up its own schema under this object's schema using the
			' same ResultItem name.
			_ResultItems = New Core.DataCollection(Of DelayResultItem)(Me, "ResultItem")
			If SetDefaults Then
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ResultsFilename)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FilePresent)
			End If
		End Sub
		''' <summary>
		''' Initializes a new instance of the DelayResults class as clone of the specified item.
		''' </summary>
		Public Sub New(ByVal parentIn As ErrorResultsContainer, ByVal itemToClone As DelayResults)
			' Produces an object with empty fields and an empty collection on the source's
			' schemas. AddChild, called from Merge, supplies the filename, flag and items.
			m_Parent = parentIn
			m_Schema = itemToClone.Schema
			_ResultsFilename = New MetaString(Me, itemToClone._ResultsFilename.Schema)
			_FilePresent = New DataTypes.BoolDataItem(Me, itemToClone._FilePresent.Schema)
			_ResultItems = New Core.DataCollection(Of DelayResultItem)(Me, itemToClone._ResultItems.Schema)
		End Sub
#Region " Child Properties "
		Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
		Private m_Parent As ErrorResultsContainer
		Private ReadOnly m_Schema As SchemaModel.SchemaElement
		''' <summary>
		''' The parent of this object.
		''' </summary>
		Public ReadOnly Property Parent() As ErrorResultsContainer
			Get
				Return m_Parent
			End Get
		End Property
		Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
			Get
				Return m_Parent
			End Get
		End Property
		''' <summary>
		''' The schema which describes this object.
		''' </summary>
		Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
			Get
				Return m_Schema
			End Get
		End Property

		Private WithEvents _ResultsFilename As MetaString
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property ResultsFilename() As MetaString Implements IResultsFile.ResultsFilename
			Get
				Return _ResultsFilename
			End Get
		End Property

		Private WithEvents _FilePresent As DataTypes.BoolDataItem
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property FilePresent() As DataTypes.BoolDataItem Implements IResultsFile.FilePresent
			Get
				Return _FilePresent
			End Get
		End Property

#End Region
		Private m_disposedValue As Boolean
		''' <summary>
		''' Returns whether or not this instance has been disposed.
		''' </summary>
		Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
			Get
				Return m_disposedValue
			End Get
		End Property

		''' <summary>
		''' Destroys this instance, freeing up any resources.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			' As in DelayResultItem, a call with disposing False still marks the object disposed
			' without releasing the fields or items.
			If Not m_disposedValue Then
				If disposing Then
					_ResultsFilename.Dispose()
					_ResultsFilename = Nothing
					_FilePresent.Dispose()
					_FilePresent = Nothing

					' Each item is disposed before the collection is cleared and the
					' collection is released.
					For Each item In _ResultItems
						item.Dispose()
					Next
					_ResultItems.Clear()
					_ResultItems = Nothing

					m_Parent = Nothing
				End If

			End If
			m_disposedValue = True
		End Sub
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			System.GC.SuppressFinalize(Me)
		End Sub

		''' <summary>
		''' Because AddChild merges every item with the new object as parent, the copy owns fresh
		''' DelayResultItem instances rather than sharing the source's.
		''' </summary>
		Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
			Dim parentT As ErrorResultsContainer = CType(parentIn, ErrorResultsContainer)
			Dim copyCreated As New DelayResults(parentT, Me)
			copyCreated.AddChild(Me)
			Return copyCreated
		End Function

		Public Sub AddChild(ByVal [interface] As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
			Dim itemToCopyFrom As DelayResults = CType([interface], DelayResults)
			_ResultsFilename.CopyFrom(itemToCopyFrom._ResultsFilename)
			_FilePresent.CopyFrom(itemToCopyFrom._FilePresent)

			' Clearing first makes the result hold exactly the source's items; for example, three
			' existing items and two source items leave two.
			_ResultItems.Clear()
			For Each item In itemToCopyFrom._ResultItems
				' item.Merge(Me) returns a new item copied from the source item, with this object
				' as its parent.
				_ResultItems.Add(item.Merge(Me))
			Next
		End Sub

		''' <summary>
		''' Loads rather than writes. A missing ResultsFilename or FilePresent node leaves that
		''' field unchanged.
		''' </summary>
		Public Sub WriteXml(ByVal VDelayResultsNode As XmlNode) Implements Core.IModelObject.WriteXml
			Dim elemResultsFilename As XmlNode = VDelayResultsNode.SelectSingleNode("ResultsFilename")
			If Not elemResultsFilename Is Nothing Then
				_ResultsFilename.ReadXml(elemResultsFilename)
			End If
			Dim FilePresentNode As XmlNode = VDelayResultsNode.SelectSingleNode("FilePresent")
			If Not FilePresentNode Is Nothing Then
				_FilePresent.ReadXml(FilePresentNode)
			End If

			' Items are replaced by those in the XML; an element with no ResultItem children
			' leaves the collection empty.
			_ResultItems.Clear()
			For Each itemNode As XmlNode In VDelayResultsNode.SelectNodes("ResultItem")
				' SetDefaults False skips initialisation, so any field absent from the item's XML
				' stays uninitialised.
				Dim newItem As New DelayResultItem(Me, False)
				newItem.WriteXml(itemNode)
				_ResultItems.Add(newItem)
			Next
		End Sub
		''' <summary>
		''' Saves this instance in XML.
		''' </summary>
		Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
			If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
				streamWriter.WriteLine("<VDelayResults>")
				Dim strResultsFilename As String = _ResultsFilename.GetXmlText()
				If strResultsFilename = "" Then
					streamWriter.Write("<ResultsFilename/>")
				Else
					streamWriter.Write("<ResultsFilename>" + strResultsFilename + "</ResultsFilename>")
				End If
				Dim strFilePresent As String = _FilePresent.WriteXml()
				If strFilePresent = "" Then
					streamWriter.Write("<FilePresent/>")
				Else
					streamWriter.Write("<FilePresent>" + strFilePresent + "</FilePresent>")
				End If

				' Each item repeats the permission check, so items can be left out even when the
				' enclosing element is written.
				For Each item In _ResultItems
					item.WriteText(streamWriter)
				Next
				streamWriter.WriteLine("</VDelayResults>")
			End If
		End Sub

		''' <summary>
		''' Events from the collection arrive here too, so changes inside items reach this object's
		''' listeners.
		''' </summary>
		Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal changedEventArgs As Core.IDataChangeArgs) Handles _ResultsFilename.DataChangedEvent, _FilePresent.DataChangedEvent, _ResultItems.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, changedEventArgs)
		End Sub

		Private WithEvents _ResultItems As Core.DataCollection(Of DelayResultItem)

		''' <summary>
		''' Private implementation for IResultsFile; it returns the same collection instance as
		''' ResultItems, typed as IResultItem.
		''' </summary>
		Private ReadOnly Property ResultItem As Core.ISchemaEnumerable(Of IResultItem) Implements IResultsFile.ResultItem
			Get
				Return _ResultItems
			End Get
		End Property

		''' <summary>
		''' Public typed view of the collection, used for adding, removing and reordering items.
		''' </summary>
		<Core.CollectionItem(True, True)>
		Public ReadOnly Property ResultItems() As Core.ISortableList(Of DelayResultItem)
			Get
				Return _ResultItems
			End Get
		End Property
	End Class
End Namespace
