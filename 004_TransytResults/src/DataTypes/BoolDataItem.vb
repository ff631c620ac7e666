Imports Core
Imports SchemaModel
Imports App.Serialization

Namespace DataTypes
''' <summary>
''' Holds one flag that is written only when true.
''' </summary>
Public Class BoolDataItem
	Implements IDataItem

    ''' <summary>data changed event</summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent

	''' <summary>parent</summary>
	Private parent_ As IModelObject
	''' <summary>schema object</summary>
	Private schema_ As SchemaElement = Nothing
	''' <summary>value</summary>
	Private value_ As Boolean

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

	''' <summary>the Boolean value</summary>
	Public Property Value() As Boolean
		Get
			Return Me.value_
		End Get
		Set(ByVal Value As Boolean)
			' The event fires before the field is updated, so handlers reading Value still see the
			' old flag.
			If Not Me.value_.Equals(Value) Then
				RaiseEvent DataChangedEvent(Me, New ValueChange(Of Boolean)(Me.value_, Value))
			End If
			Me.value_ = Value
		End Set
	End Property

	''' <summary>Tests to see if value set to "True"</summary>
	''' <value>True if value set to "True" otherwise false.</value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property IsTrue() As Boolean
		Get
			Return Me.value_
		End Get
	End Property

	''' <summary>Tests to see if value set to "False"</summary>
	''' <value>True if value set to "False" otherwise false.</value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property IsFalse() As Boolean
		Get
			Return Not Me.value_
		End Get
	End Property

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

	Public Sub Dispose() Implements IDataItem.Dispose
		Me.parent_ = Nothing
	End Sub

	''' <summary>build the data from an xmlNode object</summary>
	''' <param name="xmlNode"></param>
	''' <remarks></remarks>
	Public Sub ReadXml(ByVal xmlNode As System.Xml.XmlNode) Implements IDataItem.ReadXml
		' Loading sets the field directly and raises no DataChangedEvent.
		Me.value_ = XmlHelpers.UtilXmlIO.ReadBoolean(xmlNode)
	End Sub

	''' <summary>create an xml representation of elements data</summary>
	''' <remarks></remarks>
	Public Function WriteXml() As String Implements IDataItem.GetXmlText

        ' as value is optional - only written if true
        Dim strWrite As String
        ' False is written as an empty string, so a false flag and one that was never set give the
        ' same output.
        If Not Me.value_ Then
            strWrite = ""
        Else
            strWrite = XmlHelpers.UtilXmlIO.WriteBoolean(Me.value_)
        End If

        Return strWrite

	End Function

	''' <summary>get the data from the inputted object and copy to this one.</summary>
	''' <param name="inputs"></param>
	''' <remarks></remarks>
	Public Sub CopyFrom(ByVal inputs As IHierarchyNode) Implements IDataItem.AddChild

		' Throws InvalidCastException if inputs is not a BoolDataItem. Copying raises no event.
		Dim input As BoolDataItem = DirectCast(inputs, BoolDataItem)

		Me.value_ = input.value_

	End Sub

End Class
End Namespace
