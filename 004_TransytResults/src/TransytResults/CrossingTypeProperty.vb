' Holds a crossing side, near or far, as a string-backed model node. FormatCrossingType and
' ParseCrossingType map each enum member to text matching its name and back. XML load and save use
' them through the child element named by the schema node, and ReadValue and WriteValue use them
' for the base class. Only the Value setter checks the value and raises DataChangedEvent.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults

Public Class CrossingTypeProperty
	Inherits StringNodeBase

	Public Delegate Sub CrossingTypeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

	Public Enum CrossingTypeKind
		''' <summary>
		''' Two members, neither zero, so the default field value 0 is undefined and
		''' FormatCrossingType throws on it until a load or set.
		''' </summary>
		Nearside = 337
		Farside = 338
	End Enum
	Private _value As CrossingTypeKind

	''' <summary>
	''' This event fires when the property has changed
	''' </summary>
	''' <param name="item"></param>
	''' <param name="eventArgs"></param>
	Public Event DataChangedEvent As CrossingTypeChangedHandler

	Public Property Value() As CrossingTypeKind
		Get
			Return _value
		End Get
		Set(ByVal value As CrossingTypeKind)

			If Not [Enum].IsDefined(GetType(CrossingTypeKind), value) Then
				Throw New Exception("This in the wrong type!")
			End If

			' Setting the value it already holds raises nothing. A change fires before the field
			' is stored, so handlers reading Value see the old side.
			If Not _value.Equals(value) Then
				RaiseEvent DataChangedEvent(Me, New ValueChange(Of CrossingTypeKind)(_value, value))
			End If

			_value = value

		End Set
	End Property

	Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
		MyBase.New(parentIn, schemaNameIn)
	End Sub

	Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
		MyBase.New(parentIn, schemaIn)
	End Sub

	Public Sub LoadFromXml42(ByVal node As XmlNode)
		' A missing child element gives Nothing and InnerText then throws. This assigns the field
		' directly, bypassing validation and the event.
		_value = ParseCrossingType(node.SelectSingleNode(_schemaNode.Name).InnerText)
	End Sub

	Public Overloads Sub SaveToXml(ByVal node As XmlNode)
		node.SelectSingleNode(_schemaNode.Name).InnerText = FormatCrossingType(_value)
	End Sub

	Public Shared Function FormatCrossingType(ByVal kind As CrossingTypeKind) As String
		Dim result As String
		Select Case kind
			' Case order is irrelevant. Farside (338) formats as "Farside", which
			' ParseCrossingType maps back to 338.
			Case CrossingTypeKind.Farside
				result = "Farside"
			Case CrossingTypeKind.Nearside
				result = "Nearside"
			Case Else
				Throw New Exception("CrossingType")
		End Select
		Return result
	End Function

	Public Shared Function ParseCrossingType(ByVal text As String) As CrossingTypeKind
		Dim result As CrossingTypeKind
		Select Case text
			Case "Nearside"
				result = CrossingTypeKind.Nearside
			Case "Farside"
				result = CrossingTypeKind.Farside
			' Text with surrounding whitespace or any unlisted spelling throws here.
			Case Else
				Throw New Exception("CrossingType")
		End Select
		Return result
	End Function

	Protected Overrides Function ReadValue() As String
		Return FormatCrossingType(Me.Value)
	End Function

	Protected Overrides Sub WriteValue(ByVal text As String)
		' Goes through Value, so string writes are checked and may raise DataChangedEvent.
		Me.Value = ParseCrossingType(text)
	End Sub
End Class

End Namespace
