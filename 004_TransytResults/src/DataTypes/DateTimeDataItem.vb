Imports Core
Imports SchemaModel
Imports App.Serialization

Namespace DataTypes
''' <summary>
''' Holds one Date for its parent. Only the Value setter raises DataChangedEvent; ReadXml and
''' CopyFrom change the field without raising it.
''' </summary>
Public Class DateTimeDataItem
	Implements IDataItem

#Region "Delegates"
	''' <summary>data changed event</summary>
	Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent
#End Region

#Region "fields"
	''' <summary>parent</summary>
	Private parent_ As IModelObject
	''' <summary>schema object</summary>
	Private schema_ As SchemaElement = Nothing
	''' <summary>value</summary>
	Private value_ As Date
#End Region

#Region "Properties"

	''' <summary>return the parent of this class</summary>
	Public ReadOnly Property Parent() As IModelObject Implements IDataItem.Parent
		Get
			Return Me.parent_
		End Get
	End Property

	''' <summary>Get the schema object that defines the XML data</summary>
	''' <value></value>
	''' <remarks></remarks>
	Public ReadOnly Property Schema() As SchemaElement Implements IDataItem.Schema
		Get
			Return Me.schema_
		End Get
	End Property

	''' <summary>the Date value</summary>
	Public Property Value() As Date
		Get
			Return Me.value_
		End Get
		Set(ByVal Value As Date)
			' Date equality compares ticks only, so a change of Kind alone raises no event. The
			' event fires before the field is updated, so handlers reading Value still see the old
			' date.
			If (Me.value_ <> Value) Then
				RaiseEvent DataChangedEvent(Me, New ValueChange(Of Date)(Me.value_, Value))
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
		' The schema is looked up by name among the parent's schema children, so the parent's
		' schema must already be set.
		Me.schema_ = Me.Parent.Schema.Children(schemaNameIn)
	End Sub

	''' <summary>Main Class constructor</summary>
	''' <param name="parentIn"></param>
	''' <param name="schemaIn"></param>
	Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
		Me.parent_ = parentIn
		Me.schema_ = schemaIn
	End Sub

	Public Sub Dispose() Implements IDataItem.Dispose
		Me.parent_ = Nothing
	End Sub

	''' <summary>build the data from an xmlNode object</summary>
	''' <param name="xmlNode"></param>
	''' <remarks></remarks>
	Public Sub ReadXml(ByVal xmlNode As System.Xml.XmlNode) Implements IDataItem.ReadXml
		Me.value_ = XmlHelpers.UtilXmlIO.ReadDateTime(xmlNode)
	End Sub

	''' <summary>create an xml representation of elements data</summary>
	''' <remarks></remarks>
	Public Function WriteXml() As String Implements IDataItem.GetXmlText
		Return XmlHelpers.UtilXmlIO.WriteDateTime(Me.value_)
	End Function

	''' <summary>get the data from the inputted object and copy to this one.</summary>
	''' <param name="inputs"></param>
	''' <remarks></remarks>
	Public Sub CopyFrom(ByVal inputs As IHierarchyNode) Implements IDataItem.AddChild

		' Throws InvalidCastException if inputs is not a DateTimeDataItem.
		Dim input As DateTimeDataItem = DirectCast(inputs, DateTimeDataItem)

        Me.value_ = input.value_

    End Sub

End Class
End Namespace
