' Holds the kind of source, whether link, traffic stream or uniform, as a string-backed model
' node. FormatSourceType and ParseSourceType map each member to text equal to its name and back.
' XML load and save use them through the child element named by the schema node, and ReadValue and
' WriteValue use them for the base class. Validation and DataChangedEvent occur only in the Value
' setter.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults

Public Class SourceTypeProperty
	Inherits StringNodeBase

	Public Delegate Sub SourceTypeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

	Public Enum SourceTypeKind
		''' <summary>
		''' Explicit numbers with none at zero mean a new instance holds an undefined 0 until it is
		''' loaded or set, and formatting 0 throws.
		''' </summary>
		Link = 187
		TrafficStream = 188
		Uniform = 189
	End Enum
	Private _value As SourceTypeKind

	''' <summary>
	''' This event fires when the property has changed
	''' </summary>
	''' <param name="item"></param>
	''' <param name="eventArgs"></param>
	Public Event DataChangedEvent As SourceTypeChangedHandler

	Public Property Value() As SourceTypeKind
		Get
			Return _value
		End Get
		Set(ByVal value As SourceTypeKind)

			' Only 187, 188 and 189 pass; any other cast integer throws here.
			If Not [Enum].IsDefined(GetType(SourceTypeKind), value) Then
				Throw New Exception("This in the wrong type!")
			End If

			' Old and new are compared before storing, so the handler sees the old kind through
			' Value. An identical value raises nothing.
			If Not _value.Equals(value) Then
				RaiseEvent DataChangedEvent(Me, New ValueChange(Of SourceTypeKind)(_value, value))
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

	Public Sub LoadFromXml41(ByVal node As XmlNode)
		' If the child element is missing, InnerText throws. The direct assignment raises no
		' change event.
		_value = ParseSourceType(node.SelectSingleNode(_schemaNode.Name).InnerText)
	End Sub

	Public Overloads Sub SaveToXml(ByVal node As XmlNode)
		' Overwrites the text of a child element that must already exist.
		node.SelectSingleNode(_schemaNode.Name).InnerText = FormatSourceType(_value)
	End Sub

	Public Shared Function FormatSourceType(ByVal kind As SourceTypeKind) As String
		Dim result As String
		Select Case kind
			Case SourceTypeKind.Link
				result = "Link"
			Case SourceTypeKind.TrafficStream
				' TrafficStream (188) formats as "TrafficStream" and parses back to 188.
				result = "TrafficStream"
			Case SourceTypeKind.Uniform
				result = "Uniform"
			Case Else
				Throw New Exception("SourceType")
		End Select
		Return result
	End Function

	Public Shared Function ParseSourceType(ByVal text As String) As SourceTypeKind
		Dim result As SourceTypeKind
		Select Case text
			Case "Link"
				result = SourceTypeKind.Link
			Case "TrafficStream"
				result = SourceTypeKind.TrafficStream
			Case "Uniform"
				result = SourceTypeKind.Uniform
			' Text is not trimmed or otherwise normalised; anything but the three exact names
			' throws.
			Case Else
				Throw New Exception("SourceType")
		End Select
		Return result
	End Function

	Protected Overrides Function ReadValue() As String
		Return FormatSourceType(Me.Value)
	End Function

	Protected Overrides Sub WriteValue(ByVal text As String)
		' Sets through Value so that validation and change notification apply to string writes.
		Me.Value = ParseSourceType(text)
	End Sub
End Class

End Namespace
