Imports System.Globalization
Imports System.Xml
Imports SchemaModel

Namespace App.Serialization
    ''' <summary>
    ''' The XML helpers of the data file. The replaceable helpers (defaults, validation, upgrading
    ''' and the upgrade prompt) are set once at start-up; until then each holds a plain base
    ''' instance. Being a module, its members are reached unqualified inside App.Serialization.
    ''' </summary>
    Friend Module XmlHelpers

        Private _utilXml As SchemaNodeHelper = New SchemaNodeHelper
        Private _utilXmlValidation As XmlDocumentNormalizer = New XmlDocumentNormalizer
        Private _utilXmlFixer As XmlUpgrader = New XmlUpgrader
        Private _utilXmlFixerPrompt As MessageHandlerBase = New MessageHandlerBase

        ''' <summary>Paths and default values of schema items.</summary>
        Public Property UtilXml As SchemaNodeHelper
            Get
                Return _utilXml
            End Get
            Set(ByVal value As SchemaNodeHelper)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                _utilXml = value
            End Set
        End Property

        ''' <summary>Checks and brings a loaded document into line with the schema.</summary>
        Public Property UtilXmlValidation As XmlDocumentNormalizer
            Get
                Return _utilXmlValidation
            End Get
            Set(ByVal value As XmlDocumentNormalizer)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                _utilXmlValidation = value
            End Set
        End Property

        ''' <summary>Upgrades documents saved by other versions before they are loaded.</summary>
        Public Property UtilXmlFixer As XmlUpgrader
            Get
                Return _utilXmlFixer
            End Get
            Set(ByVal value As XmlUpgrader)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                _utilXmlFixer = value
            End Set
        End Property

        ''' <summary>Tells the user what an upgrade changed.</summary>
        Public Property UtilXmlFixerPrompt As MessageHandlerBase
            Get
                Return _utilXmlFixerPrompt
            End Get
            Set(ByVal value As MessageHandlerBase)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                _utilXmlFixerPrompt = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes values as data file text, always in the invariant culture: numbers with
        ''' a point, booleans as true/false, colours as "r,g,b,a". Empty text reads as 0 or False.
        ''' </summary>
        Public Class UtilXmlIO

            Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

            ''' <summary>Decimal places kept in the data file.</summary>
            Private Shared ReadOnly Property DecimalPlaces As Integer
                Get
                    If App.Common.AppHost.ElvitroApplication Is Nothing Then Return 6
                    Return App.Common.AppHost.ElvitroApplication.DecimalPlacesDataFileInternal
                End Get
            End Property

            Public Shared Function ParseDouble(ByVal text As String) As Double
                If String.IsNullOrWhiteSpace(text) Then Return 0.0
                Return Double.Parse(text.Trim(), NumberStyles.Float Or NumberStyles.AllowThousands, Invariant)
            End Function

            ''' <summary>A missing node reads as 0, as a value saved empty does.</summary>
            Public Shared Function ReadDouble(ByVal node As XmlNode) As Double
                If node Is Nothing Then Return 0.0
                Return ParseDouble(node.InnerText)
            End Function

            ''' <summary>Whole numbers; text with a fraction is rounded.</summary>
            Public Shared Function ParseInteger(ByVal text As String) As Integer
                If String.IsNullOrWhiteSpace(text) Then Return 0
                Dim result As Integer
                If Integer.TryParse(text.Trim(), NumberStyles.Integer, Invariant, result) Then Return result
                Return CInt(ParseDouble(text))
            End Function

            ''' <summary>A missing node reads as 0, as a value saved empty does.</summary>
            Public Shared Function ReadInteger(ByVal node As XmlNode) As Integer
                If node Is Nothing Then Return 0
                Return ParseInteger(node.InnerText)
            End Function

            ''' <summary>"true" and "1" in any case are True; anything else is False.</summary>
            Public Shared Function ParseBoolean(ByVal text As String) As Boolean
                If text Is Nothing Then Return False
                Dim trimmed As String = text.Trim()
                Return String.Equals(trimmed, "true", StringComparison.OrdinalIgnoreCase) OrElse trimmed = "1"
            End Function

            Public Shared Function ReadBoolean(ByVal node As XmlNode) As Boolean
                If node Is Nothing Then Return False
                Return ParseBoolean(node.InnerText)
            End Function

            ''' <summary>Dates as yyyy-MM-dd, times as HH:mm:ss, or both together.</summary>
            Public Shared Function ParseDateTime(ByVal text As String) As DateTime
                If String.IsNullOrWhiteSpace(text) Then Return DateTime.MinValue
                Return DateTime.Parse(text.Trim(), Invariant, DateTimeStyles.AllowWhiteSpaces)
            End Function

            Public Shared Function ReadDateTime(ByVal node As XmlNode) As DateTime
                Return ParseDateTime(node.InnerText)
            End Function

            Public Shared Function WriteInteger(ByVal value As Integer) As String
                Return value.ToString(Invariant)
            End Function

            ''' <summary>Rounded to the data file's decimal places, shortest round-trip form.</summary>
            Public Shared Function WriteDouble(ByVal value As Double) As String
                If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then Return value.ToString("R", Invariant)
                Return Math.Round(value, DecimalPlaces).ToString("R", Invariant)
            End Function

            Public Shared Function WriteBoolean(ByVal value As Boolean) As String
                Return If(value, "true", "false")
            End Function

            Public Shared Function WriteDateTime(ByVal value As DateTime) As String
                Return value.ToString("yyyy-MM-ddTHH:mm:ss", Invariant)
            End Function

            Public Shared Function WriteDate(ByVal value As DateTime) As String
                Return value.ToString("yyyy-MM-dd", Invariant)
            End Function

            ''' <summary>
            ''' The text a double is stored as, so two values that store the same compare equal.
            ''' </summary>
            Public Shared Function FormatForComparison(ByVal value As Double) As String
                Return WriteDouble(value)
            End Function

            ''' <summary>Not-a-number and infinite values count as 0.</summary>
            Public Shared Function SafeDouble(ByVal value As Double) As Double
                If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then Return 0.0
                Return value
            End Function

            ''' <summary>"r,g,b" or "r,g,b,a", each 0 to 255; a missing alpha is opaque.</summary>
            Public Shared Function ConvertStringToColour(ByVal text As String) As App.Utilities.Colour
                Dim parts As String() = text.Split(","c)
                If parts.Length < 3 Then Throw New FormatException(String.Format("'{0}' is not a colour", text))
                Dim alpha As Double = If(parts.Length > 3, ParseDouble(parts(3)), 255.0)
                Return New App.Utilities.Colour(ParseDouble(parts(0)), ParseDouble(parts(1)), ParseDouble(parts(2)), alpha)
            End Function

            Public Shared Function ConvertColourToString(ByVal colour As App.Utilities.Colour) As String
                Return String.Join(",", New String() {WriteInteger(CInt(colour.RedGdi)), WriteInteger(CInt(colour.GreenGdi)), WriteInteger(CInt(colour.BlueGdi)), WriteInteger(CInt(colour.AlphaGdi))})
            End Function

            Public Shared Function ConvertColourToString(ByVal colour As Color) As String
                Return ConvertColourToString(New App.Utilities.Colour(colour))
            End Function

        End Class

        ''' <summary>
        ''' Builds new document nodes from the schema.
        ''' </summary>
        Public Class UtilXmlModification

            ''' <summary>
            ''' A new element for the schema item, owned by xmlDocument but not yet attached: its
            ''' attributes and value set to their defaults and its required children added.
            ''' </summary>
            Public Shared Function AddXmlNodeTreeToDocument(ByVal xmlDocument As XmlDocument, ByVal xmlSchemaSpec As SchemaElement) As XmlNode
                Dim element As XmlElement = xmlDocument.CreateElement(xmlSchemaSpec.Name)
                If xmlSchemaSpec.Children.Count = 0 Then
                    element.InnerText = UtilXml.GetDefaultValueForSchema(xmlSchemaSpec)
                    Return element
                End If
                For Each child As SchemaElement In xmlSchemaSpec.Children.Values
                    If child.SchemaNode.Name = "xs:attribute" Then
                        element.SetAttribute(child.Name, UtilXml.GetAttributeDefaultValue(child.SchemaNode))
                    Else
                        Dim required As Integer = If(child.MinOccurs < 0, 1, child.MinOccurs)
                        For count As Integer = 1 To required
                            element.AppendChild(AddXmlNodeTreeToDocument(xmlDocument, child))
                        Next
                    End If
                Next
                Return element
            End Function

        End Class

        ''' <summary>
        ''' Names of document nodes as the user sees them.
        ''' </summary>
        Public Class UtilXmlDisplay

            ''' <summary>
            ''' The display name of the node's schema item, after its parent's ("Parent - Item") when
            ''' withParent is set, and followed by its units in brackets when withUnits is set.
            ''' </summary>
            Public Shared Function XmlDisplayName(ByVal xmlNode As XmlNode, ByVal withParent As Boolean, ByVal withUnits As Boolean) As String
                Dim xmlSchemaSpec As SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.GetSchemaNode(xmlNode)
                Dim text As String = xmlSchemaSpec.DisplayName
                If withParent AndAlso xmlSchemaSpec.Parent IsNot Nothing Then
                    text = xmlSchemaSpec.Parent.DisplayName & " - " & text
                End If
                If withUnits AndAlso xmlSchemaSpec.Units <> "" Then
                    text &= " (" & xmlSchemaSpec.Units & ")"
                End If
                Return text
            End Function

        End Class

    End Module
End Namespace
