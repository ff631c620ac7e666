' Stores a controller optimisation level (none, offsets only or full) as a schema-bound text node.
' It converts each member to its stored text and back. The base class calls ReadValue and
' WriteValue, which go through Value, so values are range-checked and DataChangedEvent reports
' each real change before the field is updated. LoadFromXml2 and SaveToXml read and write the
' child element named by the schema node through the field directly, so loading raises no event.
' The members start at 22, so the field's initial 0 must be replaced before conversion to text.
Imports System.Xml
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace Framework.FrameworkData

	Public Class MetaEnumerationControllerOptimisationLevel
		Inherits StringNodeBase

        Public Delegate Sub OptimisationLevelChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Event DataChangedEvent As OptimisationLevelChangedHandler

        ''' <summary>
        ''' Numbered 22 to 24; IsDefined in the setter rejects any other integer, including the
        ''' initial 0.
        ''' </summary>
        Public Enum MetaEnumControllerOptimisationLevel
            None = 22
            OffsetsOnly = 23
            Full = 24
        End Enum

        Private enumOptimisationStrategyValue As MetaEnumControllerOptimisationLevel

        Public Property Value() As MetaEnumControllerOptimisationLevel

            Get
                Return enumOptimisationStrategyValue
            End Get
            Set(ByVal value As MetaEnumControllerOptimisationLevel)
                If Not [Enum].IsDefined(GetType(MetaEnumControllerOptimisationLevel), value) Then
                    Throw New Exception("This in the wrong type!")
                End If

                ' Setting the same level again raises nothing. A handler that reads Value during
                ' the event gets the old level, and the args give both.
                If Not enumOptimisationStrategyValue.Equals(value) Then
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of MetaEnumControllerOptimisationLevel)(enumOptimisationStrategyValue, value))
                End If

                enumOptimisationStrategyValue = value
			End Set
		End Property

		Public Shared Function OptionToString(ByVal enumOptimisationStrategy As MetaEnumControllerOptimisationLevel) As String

			Select Case enumOptimisationStrategy
				Case MetaEnumControllerOptimisationLevel.None
					Return "None"
				Case MetaEnumControllerOptimisationLevel.OffsetsOnly
					Return "Offsets Only"
				Case MetaEnumControllerOptimisationLevel.Full
					Return "Full"
				Case Else
					Throw New Exception("OptimisationLevel")
			End Select

        End Function

		Public Shared Function StringToOption(ByVal strValue As String) As MetaEnumControllerOptimisationLevel

			' The stored text for OffsetsOnly contains a space ("Offsets Only"). Text without the
			' space throws, so this case must match OptionToString exactly.
			Select Case strValue
				Case "None"
					Return MetaEnumControllerOptimisationLevel.None
				Case "Offsets Only"
					Return MetaEnumControllerOptimisationLevel.OffsetsOnly
				Case "Full"
					Return MetaEnumControllerOptimisationLevel.Full
				Case Else
					Throw New Exception("OptimisationLevel")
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

        Public Sub LoadFromXml2(ByVal xmlNode As XmlNode)

            ' Assigns without the setter, so there is no IsDefined check and no change event. A
            ' missing child element makes the InnerText access fail.
            enumOptimisationStrategyValue = StringToOption(xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText)

        End Sub

        Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)

            xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText = OptionToString(enumOptimisationStrategyValue)

        End Sub

	End Class

End Namespace
