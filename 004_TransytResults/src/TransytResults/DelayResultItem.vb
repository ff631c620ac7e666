' Represents one delay result entry under a DelayResults parent, holding an Index attribute plus
' Name, Multiplier, Present and Result values. The constructors bind each field to this item and
' to a schema. That schema is either looked up by name under the parent's schema or reused from an
' item being cloned. WriteXml loads field values from an XML node, and WriteText emits them back
' as a ResultItem element. Merge pairs the clone constructor with AddChild to produce a value copy
' under a new parent. Change events from any field are forwarded through this item's own
' DataChangedEvent.
Imports System.Xml
Imports System.IO

Imports Utilities.DataModelUtilities
Imports Framework.DataModel

Namespace TransytResults
	Public Class DelayResultItem
		Implements Core.IMembershipItem, Core.IModelObject, IHasIndex, IDisposable, Core.INamedItem, IResultItem
		''' <summary>
		''' Initializes a new instance of the DelayResultItem class.
		''' </summary>
		Public Sub New(ByVal parentIn As DelayResults)
			Me.New(parentIn, True)
		End Sub
		''' <summary>
		''' Initializes a new instance of the DelayResultItem class.
		''' </summary>
		Public Sub New(ByVal parentIn As DelayResults, ByVal SetDefaults As Boolean)
			' parentIn must be non-null, because its schema is read on the next line before
			' anything else is set up.
			m_Parent = parentIn
			m_Schema = m_Parent.Schema.Children("ResultItem")
			_AttIndex = New DataTypes.ResultIntField(Me, "Index")
			_Name = New Framework.DataModel.Types.MetaString(Me, "Name")
			_Multiplier = New DataTypes.DoubleField(Me, "Multiplier")
			_Present = New DataTypes.BoolDataItem(Me, "Present")
			_Result = New Framework.DataModel.Types.MetaCSV(Me, "Result")
			If SetDefaults Then
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Multiplier)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Present)
				Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Result)
			End If
		End Sub
		''' <summary>
		''' Initializes a new instance of the DelayResultItem class as clone of the specified item.
		''' </summary>
		Public Sub New(ByVal parentIn As DelayResults, ByVal itemToClone As DelayResultItem)
			' Fields are built on the clone source's schemas, but no values are copied and no
			' initialisation runs. Merge follows this with AddChild to fill in the values. The new
			' item belongs to parentIn, not to itemToClone's parent.
			m_Parent = parentIn
			m_Schema = itemToClone.Schema
			_AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
			_Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
			_Multiplier = New DataTypes.DoubleField(Me, itemToClone._Multiplier.Schema)
			_Present = New DataTypes.BoolDataItem(Me, itemToClone._Present.Schema)
			_Result = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Result.Schema)
		End Sub
#Region " Child Properties "
		Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
		Private m_Parent As DelayResults
		Private ReadOnly m_Schema As SchemaModel.SchemaElement
		''' <summary>
		''' The parent of this object.
		''' </summary>
		Public ReadOnly Property Parent() As DelayResults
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
		''' <summary>
		''' Only stored here; nothing in this class reads or sets it, so the value comes from
		''' whoever manages the collection.
		''' </summary>
		Private m_IsInCollection As Boolean = False
		Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
			Get
				Return m_IsInCollection
			End Get
			Set(ByVal value As Boolean)
				m_IsInCollection = value
			End Set
		End Property

		Private WithEvents _AttIndex As DataTypes.ResultIntField
		''' <summary>
		''' Reference to the Index attribute of the object.
		''' </summary>
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property Index() As DataTypes.ResultIntField Implements IHasIndex.Index
			Get
				Return _AttIndex
			End Get
		End Property

		Private WithEvents _Name As Framework.DataModel.Types.MetaString
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements IResultItem.Name, Core.INamedItem.Name
			Get
				Return _Name
			End Get
		End Property

		Private WithEvents _Multiplier As DataTypes.DoubleField
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property Multiplier() As DataTypes.DoubleField Implements IResultItem.Multiplier
			Get
				Return _Multiplier
			End Get
		End Property

		Private WithEvents _Present As DataTypes.BoolDataItem
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property Present() As DataTypes.BoolDataItem Implements IResultItem.Present
			Get
				Return _Present
			End Get
		End Property

		Private WithEvents _Result As Framework.DataModel.Types.MetaCSV
		<Core.CollectionItem(True, False)> _
		Public ReadOnly Property Result() As Framework.DataModel.Types.MetaCSV Implements IResultItem.Result
			Get
				Return _Result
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
			' With disposing False the fields are left alone, yet the flag below is still set, so
			' a later Dispose(True) will skip them.
			If Not m_disposedValue Then
				If disposing Then
					_AttIndex.Dispose()
					' Setting a WithEvents field to Nothing also detaches OnChildDataChanged from
					' that field.
					_AttIndex = Nothing
					_Name.Dispose()
					_Name = Nothing
					_Multiplier.Dispose()
					_Multiplier = Nothing
					_Present.Dispose()
					_Present = Nothing
					_Result.Dispose()
					_Result = Nothing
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
		''' The cast throws if parentIn is not a DelayResults. Me is left unchanged, and the
		''' returned item holds the same values under parentT.
		''' </summary>
		Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
			Dim parentT As DelayResults = CType(parentIn, DelayResults)
			Dim copyCreated As New DelayResultItem(parentT, Me)
			copyCreated.AddChild(Me)
			Return copyCreated
		End Function

		''' <summary>
		''' Despite the name, nothing is added to a collection: each field of this item is
		''' overwritten with the matching field of the given item, which must be a DelayResultItem.
		''' </summary>
		Public Sub AddChild(ByVal [interface] As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
			Dim itemToCopyFrom As DelayResultItem = CType([interface], DelayResultItem)
			_AttIndex.CopyFrom(itemToCopyFrom._AttIndex)
			_Name.CopyFrom(itemToCopyFrom._Name)
			_Multiplier.CopyFrom(itemToCopyFrom._Multiplier)
			_Present.CopyFrom(itemToCopyFrom._Present)
			_Result.CopyFrom(itemToCopyFrom._Result)
		End Sub

		''' <summary>
		''' Reads rather than writes. Index comes from the attribute, and the others come from
		''' same-named child elements. A missing node leaves that field as it was, which after
		''' construction with SetDefaults False means uninitialised.
		''' </summary>
		Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
			Dim attIndex As XmlNode = node.SelectSingleNode("@Index")
			If Not attIndex Is Nothing Then
				_AttIndex.LoadFromXml(attIndex)
			End If
			Dim elemName As XmlNode = node.SelectSingleNode("Name")
			If Not elemName Is Nothing Then
				_Name.ReadXml(elemName)
			End If
			Dim elemMultiplier As XmlNode = node.SelectSingleNode("Multiplier")
			If Not elemMultiplier Is Nothing Then
				_Multiplier.LoadFromXml(elemMultiplier)
			End If
			Dim elemPresent As XmlNode = node.SelectSingleNode("Present")
			If Not elemPresent Is Nothing Then
				_Present.ReadXml(elemPresent)
			End If
			Dim elemResult As XmlNode = node.SelectSingleNode("Result")
			If Not elemResult Is Nothing Then
				_Result.ReadXml(elemResult)
			End If
		End Sub

		Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
			' When the schema is not permitted, nothing at all is written for this item.
			If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
				streamWriter.Write("<ResultItem")
				' Index is always written as an attribute, even when its value is empty, giving
				' Index="".
				streamWriter.Write(" Index=""")
				streamWriter.Write(_AttIndex.ToXmlValue())
				streamWriter.Write("""")
				streamWriter.WriteLine(">")
				Dim strName As String = _Name.GetXmlText()
				' An empty value yields a self-closing element, for example <Name/>; a value such
				' as A1 yields <Name>A1</Name>. Text is concatenated exactly as the field returns
				' it.
				If strName = "" Then
					streamWriter.Write("<Name/>")
				Else
					streamWriter.Write("<Name>" + strName + "</Name>")
				End If
				Dim strMultiplier As String = _Multiplier.ToXmlValue()
				If strMultiplier = "" Then
					streamWriter.Write("<Multiplier/>")
				Else
					streamWriter.Write("<Multiplier>" + strMultiplier + "</Multiplier>")
				End If
				' Present and Result supply their text through their own WriteXml, while Name uses
				' GetXmlText and Multiplier uses ToXmlValue.
				Dim strPresent As String = _Present.WriteXml()
				If strPresent = "" Then
					streamWriter.Write("<Present/>")
				Else
					streamWriter.Write("<Present>" + strPresent + "</Present>")
				End If
				Dim strResult As String = _Result.WriteXml()
				If strResult = "" Then
					streamWriter.Write("<Result/>")
				Else
					streamWriter.Write("<Result>" + strResult + "</Result>")
				End If
				streamWriter.WriteLine("</ResultItem>")
			End If
		End Sub

		''' <summary>
		''' The sender is passed on unchanged, so listeners see the field that changed rather than
		''' this item.
		''' </summary>
		Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal changedEventArgs As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Name.DataChangedEvent, _Multiplier.DataChangedEvent, _Present.DataChangedEvent, _Result.DataChangedEvent
			RaiseEvent DataChangedEvent(sender, changedEventArgs)
		End Sub

	End Class
End Namespace
