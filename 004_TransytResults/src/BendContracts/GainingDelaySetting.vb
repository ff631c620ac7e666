' Holds a two-way gaining delay choice (absolute or relative) as a text node bound to a schema
' element. Reads and writes through Value reject numbers outside the enum and raise
' DataChangedEvent on a change. The base class uses ReadValue and WriteValue, which go through
' Value. LoadFromXml11 and SaveToXml work on the child element named by the schema node and use
' the private field directly. The enum starts at 20, so the field's initial 0 matches no member
' until a value is set or loaded.
Imports System.Xml
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace BendContracts

    Public Class GainingDelaySetting
        Inherits StringNodeBase

        Public Delegate Sub GainingDelayChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Event DataChangedEvent As GainingDelayChangedHandler

        Public Enum GainingDelayType
            Absolute = 20
            Relative = 21
        End Enum

        Private payoffModeValue As GainingDelayType

        Public Property Value() As GainingDelayType

            Get
                Return payoffModeValue
            End Get
            Set(ByVal value As GainingDelayType)
                ' IsDefined checks the number, not the name, so a cast such as CType(22,
                ' GainingDelayType) is rejected here even though it compiles.
                If Not [Enum].IsDefined(GetType(GainingDelayType), value) Then
                    Throw New Exception("This in the wrong type!")
                End If

                ' The comparison runs before the assignment, so setting the current value again
                ' raises nothing. A handler runs while Value still returns the old setting.
                If Not payoffModeValue.Equals(value) Then
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of GainingDelayType)(payoffModeValue, value))
                End If
                payoffModeValue = value
            End Set
        End Property

        Public Shared Function OptionToString(ByVal enumGainingDelayType As GainingDelayType) As String

            Select Case enumGainingDelayType
                Case GainingDelayType.Absolute
                    Return "Absolute"
                Case GainingDelayType.Relative
                    Return "Relative"
                Case Else
                    Throw New Exception("GainingDelayType")
            End Select

        End Function

        Public Shared Function StringToOption(ByVal strValue As String) As GainingDelayType

            ' Each case returns the member whose name OptionToString writes, so saved text
            ' round-trips. Unknown text throws rather than falling back to a default.
            Select Case strValue

                Case "Absolute"
                    Return GainingDelayType.Absolute

                Case "Relative"
                    Return GainingDelayType.Relative

                Case Else
                    Throw New Exception("GainingDelayType")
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

        Public Sub LoadFromXml11(ByVal xmlNode As XmlNode)

            ' Bypasses the setter, so loading raises no DataChangedEvent and does no IsDefined
            ' check. It relies on StringToOption to reject bad text.
            payoffModeValue = StringToOption(xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText)

        End Sub

        Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)

            ' Writes the field's current member as text into the existing child element. A field
            ' still at its initial 0 makes OptionToString throw.
            xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText = OptionToString(payoffModeValue)

        End Sub

    End Class

End Namespace
