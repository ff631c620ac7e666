' Holds the style of a pedestrian crossing, pavement or island, as a string-backed model node.
' FormatPedestrianCrossingStyle and ParsePedestrianCrossingStyle map the two members to text
' matching their names and back. XML load and save pass through them using the child element named
' by the schema node, and ReadValue and WriteValue use them for the base class. Changes made
' through Value are validated and announced; loads are not.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults

Public Class PedestrianCrossingStyleProperty
	Inherits StringNodeBase

	Public Delegate Sub PedestrianCrossingStyleChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

	Public Enum PedestrianCrossingStyleKind
		''' <summary>
		''' Both members have explicit numbers and none is zero, so a new instance holds 0, which
		''' every Format call rejects until a real value is loaded or set.
		''' </summary>
		Pavement = 342
		Island = 343
	End Enum
	Private _value As PedestrianCrossingStyleKind

	''' <summary>
	''' This event fires when the property has changed
	''' </summary>
	''' <param name="item"></param>
	''' <param name="eventArgs"></param>
	Public Event DataChangedEvent As PedestrianCrossingStyleChangedHandler

	Public Property Value() As PedestrianCrossingStyleKind
		Get
			Return _value
		End Get
		Set(ByVal value As PedestrianCrossingStyleKind)

			' IsDefined accepts only 342 and 343, so CType(0, PedestrianCrossingStyleKind) throws
			' here.
			If Not [Enum].IsDefined(GetType(PedestrianCrossingStyleKind), value) Then
				Throw New Exception("This in the wrong type!")
			End If

			' Re-setting Island when Island is held raises nothing. On a change the handler runs
			' before the field is stored, so Value reads the old style inside it.
			If Not _value.Equals(value) Then
				RaiseEvent DataChangedEvent(Me, New ValueChange(Of PedestrianCrossingStyleKind)(_value, value))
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

	Public Sub LoadFromXml43(ByVal node As XmlNode)
		' If no child element matches, InnerText throws. Parsing assures a defined member, but
		' this direct store raises no DataChangedEvent.
		_value = ParsePedestrianCrossingStyle(node.SelectSingleNode(_schemaNode.Name).InnerText)
	End Sub

	Public Overloads Sub SaveToXml(ByVal node As XmlNode)
		' Overwrites the text of an existing child element; it does not add one.
		node.SelectSingleNode(_schemaNode.Name).InnerText = FormatPedestrianCrossingStyle(_value)
	End Sub

	Public Shared Function FormatPedestrianCrossingStyle(ByVal kind As PedestrianCrossingStyleKind) As String
		Dim result As String
		Select Case kind
			' Island (343) gives "Island" and Pavement (342) gives "Pavement"; the order of cases
			' does not matter.
			Case PedestrianCrossingStyleKind.Island
				result = "Island"
			Case PedestrianCrossingStyleKind.Pavement
				result = "Pavement"
			Case Else
				Throw New Exception("PedestrianCrossingStyle")
		End Select
		Return result
	End Function

	Public Shared Function ParsePedestrianCrossingStyle(ByVal text As String) As PedestrianCrossingStyleKind
		Dim result As PedestrianCrossingStyleKind
		Select Case text
			Case "Pavement"
				result = PedestrianCrossingStyleKind.Pavement
			Case "Island"
				result = PedestrianCrossingStyleKind.Island
			Case Else
				' Any text other than the two exact names, including one with padding spaces, ends
				' here and throws.
				Throw New Exception("PedestrianCrossingStyle")
		End Select
		Return result
	End Function

	Protected Overrides Function ReadValue() As String
		Return FormatPedestrianCrossingStyle(Me.Value)
	End Function

	Protected Overrides Sub WriteValue(ByVal text As String)
		' Parsing then assigning through Value means a string write can raise DataChangedEvent.
		Me.Value = ParsePedestrianCrossingStyle(text)
	End Sub
End Class
End Namespace
