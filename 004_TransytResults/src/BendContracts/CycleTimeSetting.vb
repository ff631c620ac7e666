' Stores a cycle time source setting as a text node under a schema element, and converts the enum
' to fixed text and back. The base class reaches the value through ReadValue and WriteValue, which
' both pass through Value, so the range check and DataChangedEvent apply there. LoadFromXml9 and
' SaveToXml read and write the child element named by the schema node directly, and they skip
' both. The field starts at 0, which is not a member, so it must be set or loaded before it is
' turned into text.
Imports System.Xml
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace BendContracts

	Public Class CycleTimeSetting
		Inherits StringNodeBase

        Public Delegate Sub CycleTimeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Event DataChangedEvent As CycleTimeChangedHandler

		Public Enum CycleTimeSource
			NetworkDefault = 2
			Manual = 3
			ControllerStream = 4
		End Enum

		Private enumCycleTimeSourceValue As CycleTimeSource

		Public Property Value() As CycleTimeSource

			Get
				Return enumCycleTimeSourceValue

			End Get
			Set(ByVal value As CycleTimeSource)
				If Not [Enum].IsDefined(GetType(CycleTimeSource), value) Then
					Throw New Exception("This in the wrong type!")
				End If

				' The event fires only on a real change, and before the field is updated, so a
				' handler that reads Value still sees the old value. The ValueChange args carry
				' both the old and the new value.
				If Not enumCycleTimeSourceValue.Equals(value) Then
					RaiseEvent DataChangedEvent(Me, New ValueChange(Of CycleTimeSource)(enumCycleTimeSourceValue, value))
				End If

				enumCycleTimeSourceValue = value
            End Set

        End Property

		Public Shared Function OptionToString(ByVal enumCycleTimeSource As CycleTimeSource) As String

			Select Case enumCycleTimeSource
				Case CycleTimeSource.NetworkDefault
					Return "NetworkDefault"
				Case CycleTimeSource.Manual
					Return "Manual"
				Case CycleTimeSource.ControllerStream
					Return "ControllerStream"
				Case Else
					Throw New Exception("CycleTimeSource")
			End Select

		End Function

		Public Shared Function StringToOption(ByVal strValue As String) As CycleTimeSource

			' The text must match one of the three spellings that OptionToString writes; any other
			' text, including an empty string, throws.
			Select Case strValue
				Case "NetworkDefault"
					Return CycleTimeSource.NetworkDefault
				Case "Manual"
					Return CycleTimeSource.Manual
				Case "ControllerStream"
					Return CycleTimeSource.ControllerStream
				Case Else
					Throw New Exception("CycleTimeSource")
			End Select

		End Function

        Protected Overrides Function ReadValue() As String

            Return OptionToString(Value)
        End Function


        Protected Overrides Sub WriteValue(ByVal strValue As String)

            Me.Value = StringToOption(strValue)

        End Sub

        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)

            MyBase.New(parentIn, schemaNameIn)

        End Sub

        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)

            MyBase.New(parentIn, schemaIn)

        End Sub

        Public Sub LoadFromXml9(ByVal xmlNode As XmlNode)

            ' Assigns the field directly, so there is no IsDefined check and no change event; if
            ' the child element is missing, InnerText is read on Nothing and the call fails.
            enumCycleTimeSourceValue = StringToOption(xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText)

        End Sub

        Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)

            xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText = OptionToString(enumCycleTimeSourceValue)

        End Sub

	End Class

End Namespace
