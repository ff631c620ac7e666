' Holds a lighting condition as a string-backed model node and converts it to and from text.
' FormatLighting and ParseLighting are exact inverses over three strings. XML load and save use
' them through the child element named by the schema node, and ReadValue and WriteValue use them
' as the base class's text hooks. The Value setter alone validates and raises DataChangedEvent;
' loading stores the field silently.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults

Public Class LightingProperty
	Inherits StringNodeBase

	Public Delegate Sub LightingChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

	Public Enum LightingKind
		''' <summary>
		''' Its text form is "Normal/unknown", not the member name, so ToString output such as
		''' "NormalUnknown" does not parse back.
		''' </summary>
		NormalUnknown = 523
		Daylight = 524
		Darkness = 525
	End Enum
	Private _value As LightingKind

	''' <summary>
	''' This event fires when the property has changed
	''' </summary>
	''' <param name="item"></param>
	''' <param name="eventArgs"></param>
	Public Event DataChangedEvent As LightingChangedHandler

	Public Property Value() As LightingKind
		Get
			Return _value
		End Get
		Set(ByVal value As LightingKind)

			' Rejects casts that match no member, including the default 0 held by a new instance.
			If Not [Enum].IsDefined(GetType(LightingKind), value) Then
				Throw New Exception("This in the wrong type!")
			End If

			' The event precedes the store, so a handler reading Value gets the previous kind. An
			' unchanged value raises nothing.
			If Not _value.Equals(value) Then
				RaiseEvent DataChangedEvent(Me, New ValueChange(Of LightingKind)(_value, value))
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

	Public Sub LoadFromXml45(ByVal node As XmlNode)
		' An absent child element makes InnerText throw. The field is written directly, so no
		' event and no IsDefined check run.
		_value = ParseLighting(node.SelectSingleNode(_schemaNode.Name).InnerText)
	End Sub

	Public Overloads Sub SaveToXml(ByVal node As XmlNode)
		' Needs the child element to exist already. If the field is still 0, FormatLighting throws
		' before anything is written.
		node.SelectSingleNode(_schemaNode.Name).InnerText = FormatLighting(_value)
	End Sub

	Public Shared Function FormatLighting(ByVal kind As LightingKind) As String
		Dim result As String
		Select Case kind
			Case LightingKind.NormalUnknown
				result = "Normal/unknown"
			Case LightingKind.Daylight
				result = "Daylight"
			Case LightingKind.Darkness
				result = "Darkness"
			Case Else
				Throw New Exception("Lighting")
		End Select
		Return result
	End Function

	Public Shared Function ParseLighting(ByVal text As String) As LightingKind
		Dim result As LightingKind
		Select Case text
			' Darkness (525) formats as "Darkness" and parses back to 525; only these three
			' strings are accepted.
			Case "Normal/unknown"
				result = LightingKind.NormalUnknown
			Case "Daylight"
				result = LightingKind.Daylight
			Case "Darkness"
				result = LightingKind.Darkness
			Case Else
				Throw New Exception("Lighting")
		End Select
		Return result
	End Function

	Protected Overrides Function ReadValue() As String
		Return FormatLighting(Me.Value)
	End Function

	Protected Overrides Sub WriteValue(ByVal text As String)
		' Uses the property, so text written through the base class is validated and raises the
		' change event.
		Me.Value = ParseLighting(text)
	End Sub
End Class

End Namespace
