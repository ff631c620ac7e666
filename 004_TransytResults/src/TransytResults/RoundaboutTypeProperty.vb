' Holds a roundabout type as a string-backed model node and converts it to and from text.
' FormatRoundaboutType and ParseRoundaboutType are inverse lookups, though one text form differs
' from its member name. XML load and save use them through the child element named by the schema
' node, and ReadValue and WriteValue use them for the base class. The Value setter validates and
' notifies; loading does neither.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults

Public Class RoundaboutTypeProperty
	Inherits StringNodeBase

	Public Delegate Sub RoundaboutTypeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

	Public Enum RoundaboutTypeKind
		Standard = 520
		''' <summary>
		''' The text is "Mini-roundabout" with a hyphen, while LargeOrGradeSeparated is stored under
		''' its own name. ToString therefore does not round-trip for every member.
		''' </summary>
		MiniRoundabout = 521
		LargeOrGradeSeparated = 522
	End Enum
	Private _value As RoundaboutTypeKind

	''' <summary>
	''' This event fires when the property has changed
	''' </summary>
	''' <param name="item"></param>
	''' <param name="eventArgs"></param>
	Public Event DataChangedEvent As RoundaboutTypeChangedHandler

	Public Property Value() As RoundaboutTypeKind
		Get
			Return _value
		End Get
		Set(ByVal value As RoundaboutTypeKind)

			' Rejects undefined integers, such as the 0 a new instance starts with.
			If Not [Enum].IsDefined(GetType(RoundaboutTypeKind), value) Then
				Throw New Exception("This in the wrong type!")
			End If

			' The handler runs before the store, so reading Value inside it returns the previous
			' type. Setting the current type again raises nothing.
			If Not _value.Equals(value) Then
				RaiseEvent DataChangedEvent(Me, New ValueChange(Of RoundaboutTypeKind)(_value, value))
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

	Public Sub LoadFromXml44(ByVal node As XmlNode)
		' A missing child element makes InnerText throw. The parsed value is stored without the
		' setter's check or event.
		_value = ParseRoundaboutType(node.SelectSingleNode(_schemaNode.Name).InnerText)
	End Sub

	Public Overloads Sub SaveToXml(ByVal node As XmlNode)
		' Writes into an existing child element. If the field is still 0, FormatRoundaboutType
		' throws first.
		node.SelectSingleNode(_schemaNode.Name).InnerText = FormatRoundaboutType(_value)
	End Sub

	Public Shared Function FormatRoundaboutType(ByVal kind As RoundaboutTypeKind) As String
		Dim result As String
		Select Case kind
			Case RoundaboutTypeKind.Standard
				result = "Standard"
			Case RoundaboutTypeKind.MiniRoundabout
				result = "Mini-roundabout"
			Case RoundaboutTypeKind.LargeOrGradeSeparated
				result = "LargeOrGradeSeparated"
			Case Else
				Throw New Exception("RoundaboutType")
		End Select
		Return result
	End Function

	Public Shared Function ParseRoundaboutType(ByVal text As String) As RoundaboutTypeKind
		Dim result As RoundaboutTypeKind
		Select Case text
			Case "Standard"
				result = RoundaboutTypeKind.Standard
			' Only this exact spelling parses to MiniRoundabout (521); "MiniRoundabout" falls to
			' Case Else and throws.
			Case "Mini-roundabout"
				result = RoundaboutTypeKind.MiniRoundabout
			Case "LargeOrGradeSeparated"
				result = RoundaboutTypeKind.LargeOrGradeSeparated
			Case Else
				Throw New Exception("RoundaboutType")
		End Select
		Return result
	End Function

	Protected Overrides Function ReadValue() As String
		Return FormatRoundaboutType(Me.Value)
	End Function

	Protected Overrides Sub WriteValue(ByVal text As String)
		' Through the property, so text writes are validated and may raise DataChangedEvent.
		Me.Value = ParseRoundaboutType(text)
	End Sub
End Class

End Namespace
