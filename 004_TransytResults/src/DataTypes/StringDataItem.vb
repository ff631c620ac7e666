Imports Core
Imports SchemaModel

Namespace DataTypes
''' <summary>
''' Holds one text value that is read from and written to the XML unchanged.
''' </summary>
Public Class StringDataItem
	Implements IAttributeValue

#Region "DataMembers"
	''' <summary>parent</summary>
	Private parent_ As IModelObject
	''' <summary>schema object</summary>
	Private schema_ As SchemaElement = Nothing
	''' <summary>value</summary>
	Private value_ As String
#End Region

#Region "Delegates"

	''' <summary>data changed event</summary>
	Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IAttributeValue.DataChangedEvent

#End Region

#Region "Properties"

	''' <summary>return the parent of this class</summary>
	Public ReadOnly Property Parent() As IModelObject Implements IAttributeValue.Parent
		Get
			Return Me.parent_
		End Get
	End Property

	''' <summary>Get the schema object that defines the XML data</summary>
	''' <value></value>
	''' <remarks></remarks>
	Public ReadOnly Property Schema() As SchemaElement Implements IAttributeValue.Schema
		Get
			Return Me.schema_
		End Get
	End Property

	''' <summary>the string value</summary>
	Public Property Value() As String
		Get
			Return Me.value_
		End Get
		Set(ByVal Value As String)
			' VB string comparison treats Nothing and "" as equal, so changing between them raises
			' no event. The event fires before the field is updated.
			If (Me.value_ <> Value) Then
				RaiseEvent DataChangedEvent(Me, New ValueChange(Of String)(Me.value_, Value))
			End If
			Me.value_ = Value
		End Set
	End Property

#End Region

	''' <summary>Main Class constructor</summary>
	''' <param name="parentIn"></param>
	''' <param name="schemaNameIn"></param>
	Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
		Me.parent_ = parentIn
		Me.schema_ = Me.Parent.Schema.Children(schemaNameIn)
	End Sub

	''' <summary>Main Class constructor</summary>
	''' <param name="parentIn"></param>
	''' <param name="schemaIn"></param>
	Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
		Me.parent_ = parentIn
		Me.schema_ = schemaIn
	End Sub

	Public Sub Dispose() Implements IAttributeValue.Dispose
		Me.parent_ = Nothing
	End Sub

	''' <summary>build the data from an xmlNode object</summary>
	''' <param name="xmlNode"></param>
	''' <remarks></remarks>
	Public Sub ReadXml(ByVal xmlNode As System.Xml.XmlNode) Implements IAttributeValue.ReadXml
		' InnerText joins the text of all descendants and gives it unescaped. Loading raises no
		' DataChangedEvent.
		Me.value_ = xmlNode.InnerText
	End Sub

	''' <summary>create an xml representation of elements data</summary>
	''' <remarks></remarks>
	Public Function WriteXml() As String Implements IAttributeValue.GetXmlText
		' Returns Nothing if the value was never read or set.
		Return Me.value_
	End Function

	''' <summary>get the data from the inputted object and copy to this one.</summary>
	''' <param name="inputs"></param>
	''' <remarks></remarks>
	Public Sub CopyFrom(ByVal inputs As IHierarchyNode) Implements IAttributeValue.AddChild

		' Throws InvalidCastException if inputs is not a StringDataItem.
		Dim input As StringDataItem = DirectCast(inputs, StringDataItem)

		Me.value_ = input.value_

	End Sub

End Class
End Namespace
