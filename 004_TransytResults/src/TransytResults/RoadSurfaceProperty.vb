' Holds a road surface condition as a string-backed model node. FormatRoadSurface and
' ParseRoadSurface map three members to text and back. XML load and save use them through the
' child element named by the schema node, and ReadValue and WriteValue expose the text to the base
' class. Only assignments through Value are validated and raise DataChangedEvent.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults

Public Class RoadSurfaceProperty
	Inherits StringNodeBase

	Public Delegate Sub RoadSurfaceChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

	Public Enum RoadSurfaceKind
		''' <summary>
		''' Stored as "Normal/unknown", the same string LightingProperty uses. Each class parses
		''' only into its own enum, so the text alone does not tell which property it came from.
		''' </summary>
		NormalUnknown = 526
		Dry = 527
		Wet = 528
	End Enum
	Private _value As RoadSurfaceKind

	''' <summary>
	''' This event fires when the property has changed
	''' </summary>
	''' <param name="item"></param>
	''' <param name="eventArgs"></param>
	Public Event DataChangedEvent As RoadSurfaceChangedHandler

	Public Property Value() As RoadSurfaceKind
		Get
			Return _value
		End Get
		Set(ByVal value As RoadSurfaceKind)

			' Blocks integers outside the three members, including the default 0.
			If Not [Enum].IsDefined(GetType(RoadSurfaceKind), value) Then
				Throw New Exception("This in the wrong type!")
			End If

			' The event is raised while the field still holds the old surface. Assigning the same
			' surface again does nothing beyond the store.
			If Not _value.Equals(value) Then
				RaiseEvent DataChangedEvent(Me, New ValueChange(Of RoadSurfaceKind)(_value, value))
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

	Public Sub LoadFromXml46(ByVal node As XmlNode)
		' If the child element is missing, InnerText throws. The direct store skips validation and
		' the event.
		_value = ParseRoadSurface(node.SelectSingleNode(_schemaNode.Name).InnerText)
	End Sub

	Public Overloads Sub SaveToXml(ByVal node As XmlNode)
		' Requires the child element to exist. An unset field (0) makes FormatRoadSurface throw
		' first.
		node.SelectSingleNode(_schemaNode.Name).InnerText = FormatRoadSurface(_value)
	End Sub

	Public Shared Function FormatRoadSurface(ByVal kind As RoadSurfaceKind) As String
		Dim result As String
		Select Case kind
			Case RoadSurfaceKind.NormalUnknown
				result = "Normal/unknown"
			Case RoadSurfaceKind.Dry
				result = "Dry"
			Case RoadSurfaceKind.Wet
				result = "Wet"
			Case Else
				Throw New Exception("RoadSurface")
		End Select
		Return result
	End Function

	Public Shared Function ParseRoadSurface(ByVal text As String) As RoadSurfaceKind
		Dim result As RoadSurfaceKind
		Select Case text
			' Wet (528) formats as "Wet" and parses back to 528; unlisted or padded text throws.
			Case "Normal/unknown"
				result = RoadSurfaceKind.NormalUnknown
			Case "Dry"
				result = RoadSurfaceKind.Dry
			Case "Wet"
				result = RoadSurfaceKind.Wet
			Case Else
				Throw New Exception("RoadSurface")
		End Select
		Return result
	End Function

	Protected Overrides Function ReadValue() As String
		Return FormatRoadSurface(Me.Value)
	End Function

	Protected Overrides Sub WriteValue(ByVal text As String)
		' Routing through Value validates the result and can raise DataChangedEvent, unlike
		' LoadFromXml46.
		Me.Value = ParseRoadSurface(text)
	End Sub
End Class

End Namespace
