Imports Core
Imports SchemaModel
Imports App.Serialization
Imports App.Utilities

Namespace DataTypes
''' <summary>
''' Holds one colour, saved as a colour element with r, g, b and a integer children.
''' </summary>
Public Class ColourDataItem
	Implements IDataItem

    ''' <summary>data changed event</summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent

	''' <summary>parent</summary>
	Private parent_ As IModelObject
	''' <summary>schema object</summary>
	Private schema_ As SchemaElement = Nothing
	''' <summary>value</summary>
	Private value_ As Colour

    ''' <summary>return the parent of this class</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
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

	''' <summary>the Color value</summary>
	Public Property Value() As Colour
		Get
			Return Me.value_
		End Get
		Set(ByVal Value As Colour)
			' Unlike the other holders, setting the colour raises no DataChangedEvent.
			Me.value_ = Value
		End Set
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
	Public Sub ReadXml(ByVal xmlNode As System.Xml.XmlNode) Implements IDataItem.ReadXml

        ' get values from node
        Dim coloursNode As Xml.XmlNode = xmlNode.SelectSingleNode("colour")
        ' Expects a colour child with r, g, b and a children, each picked by name. Without the
        ' colour child, coloursNode is Nothing and this line throws NullReferenceException.
        Dim red As Integer = XmlHelpers.UtilXmlIO.ReadInteger(coloursNode.SelectSingleNode("r"))
        Dim green As Integer = XmlHelpers.UtilXmlIO.ReadInteger(coloursNode.SelectSingleNode("g"))
        Dim blue As Integer = XmlHelpers.UtilXmlIO.ReadInteger(coloursNode.SelectSingleNode("b"))
        Dim alpha As Integer = XmlHelpers.UtilXmlIO.ReadInteger(coloursNode.SelectSingleNode("a"))

        ' build colour from values
        Me.value_ = New Colour(red, green, blue, alpha)

    End Sub

	''' <summary>create an xml representation of elements data</summary>
	Public Function WriteXml() As String Implements IDataItem.GetXmlText

        ' build strings from values
        Dim red As String = XmlHelpers.UtilXmlIO.WriteInteger(CInt(Me.value_.RedGdi))
        ' Components come from the Gdi properties. For example, 255, 0, 0, 255 give
        ' <colour><r>255</r><g>0</g><b>0</b><a>255</a></colour>, which is the layout ReadXml reads
        ' back.
        Dim green As String = XmlHelpers.UtilXmlIO.WriteInteger(CInt(Me.value_.GreenGdi))
        Dim blue As String = XmlHelpers.UtilXmlIO.WriteInteger(CInt(Me.value_.BlueGdi))
        Dim alpha As String = XmlHelpers.UtilXmlIO.WriteInteger(CInt(Me.value_.AlphaGdi))

        ' convert to single string
        Return String.Format("<colour><r>{0}</r><g>{1}</g><b>{2}</b><a>{3}</a></colour>",
                             red, green, blue, alpha)

    End Function

	''' <summary>get the data from the inputted object and copy to this one.</summary>
	''' <param name="inputs"></param>
	Public Sub CopyFrom(ByVal inputs As IHierarchyNode) Implements IDataItem.AddChild

		' Throws InvalidCastException if inputs is not a ColourDataItem. Copying raises no event.
		Dim input As ColourDataItem = DirectCast(inputs, ColourDataItem)

        Me.value_ = input.value_

    End Sub

End Class
End Namespace
