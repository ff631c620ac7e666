' Holds the stage transition option, one of two choices, as a schema-bound text node. It converts
' between the enum and fixed names in both directions. Value does the range check and raises
' DataChangedEvent on a change, and the base class's ReadValue and WriteValue go through it.
' LoadFromXml8 and SaveToXml read and write the child element named by the schema node and use the
' field directly. The enum starts at 0, so a new instance already reads as
' AssumeNoPhaseLosingDelays without being set.
Imports System.Xml
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace BendContracts

	Public Class StageTransitionSetting
		Inherits StringNodeBase

        Public Delegate Sub StageTransitionChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Event DataChangedEvent As StageTransitionChangedHandler

		Public Enum StageTransitionOptions
			''' <summary>
			''' Being 0, this member is also the field's initial value, so an unloaded node saves
			''' this text rather than throwing.
			''' </summary>
			AssumeNoPhaseLosingDelays = 0
			AssumeBanned = 1
		End Enum

		Private enumStageTransitionOptionValue As StageTransitionOptions

		Public Property Value() As StageTransitionOptions

			Get
				Return enumStageTransitionOptionValue
			End Get
			Set(ByVal value As StageTransitionOptions)
				' Any number other than 0 or 1 cast to the enum throws here before any event is
				' raised.
				If Not [Enum].IsDefined(GetType(StageTransitionOptions), value) Then
					Throw New Exception("This in the wrong type!")
				End If

				' No event fires when the value is unchanged, for example when AssumeBanned is set
				' twice. When it fires, Value still returns the previous option.
				If Not enumStageTransitionOptionValue.Equals(value) Then
					RaiseEvent DataChangedEvent(Me, New ValueChange(Of StageTransitionOptions)(enumStageTransitionOptionValue, value))
				End If
				enumStageTransitionOptionValue = value
			End Set
		End Property

		Public Shared Function OptionToString(ByVal enumStageTransitionOption As StageTransitionOptions) As String

			Select Case enumStageTransitionOption
				Case StageTransitionOptions.AssumeNoPhaseLosingDelays
					Return "AssumeNoPhaseLosingDelays"
				Case StageTransitionOptions.AssumeBanned
					Return "AssumeBanned"
				Case Else
					Throw New Exception("MissingStageTransitionOptions")
			End Select

		End Function

		Public Shared Function StringToOption(ByVal strValue As String) As StageTransitionOptions

			' The text must exactly match one of the two names that OptionToString writes; any
			' other text throws instead of picking a default.
			Select Case strValue

                Case "AssumeNoPhaseLosingDelays"
                    Return StageTransitionOptions.AssumeNoPhaseLosingDelays

                Case "AssumeBanned"
                    Return StageTransitionOptions.AssumeBanned

                Case Else
                    Throw New Exception("MissingStageTransitionOptions")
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

        Public Sub LoadFromXml8(ByVal xmlNode As XmlNode)

            ' Bypasses the setter, so loading a file raises no change event. It fails if the child
            ' element named by the schema node is absent.
            enumStageTransitionOptionValue = StringToOption(xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText)

        End Sub

        Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)

            xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText = OptionToString(enumStageTransitionOptionValue)

        End Sub

    End Class

End Namespace
