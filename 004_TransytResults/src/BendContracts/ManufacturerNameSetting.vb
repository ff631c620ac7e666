' Keeps a manufacturer choice from a fixed list as a text node tied to a schema element, with
' conversion tables between each enum member and its stored spelling. Changes made through Value,
' including those from WriteValue in the base class, are range-checked and reported by
' DataChangedEvent before the field is updated. LoadFromXml10 and SaveToXml use the field directly
' on the child element named by the schema node, so loading is silent. The two Select blocks are
' mirror images and must be edited together, or saved files will stop loading.
Imports System.Xml
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace BendContracts

	Public Class ManufacturerNameSetting
		Inherits StringNodeBase

        Public Delegate Sub ManufacturerNameChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Event DataChangedEvent As ManufacturerNameChangedHandler

		''' <summary>
		''' The members run from 5 to 19 with no gaps. The field holds these numbers, so renumbering
		''' a member changes which value a stored number means, though saved text uses names.
		''' </summary>
		Public Enum ManufacturerName
			Unspecified = 5
			Custom = 6
			PeekTrafficLtd = 7
			SiemensPlesseyControlsLtd = 8
            Telent = 9
            MotusTraffic = 10
			MicrosenseSystems = 11
			GEC = 12
            Monitron = 13
            HangzhouZGSMTechnologyCoLtd = 14
            HenanTATUHighwayCoLtd = 15
            CountrystarTechnologyHKIndustryCoLtd = 16
            ShandongBestMachineryGroup = 17
            ShenzhenYohongElectronicsCoLtd = 18
            KoreaElectricTrafficCoLtd = 19

        End Enum

        ''' <summary>
        ''' Starts at 0, which is below the first member, so ReadValue or SaveToXml throws until
        ''' Value is set or LoadFromXml10 has run.
        ''' </summary>
        Private intTRANSYTManufacturerIdentifierValue As ManufacturerName

        Public Property Value() As ManufacturerName

            Get
                Return intTRANSYTManufacturerIdentifierValue
            End Get
            Set(ByVal value As ManufacturerName)

                ' Rejects any integer cast to ManufacturerName that is not one of the fifteen
                ' declared numbers, such as 0 or 20.
                If Not [Enum].IsDefined(GetType(ManufacturerName), value) Then
                    Throw New Exception("This in the wrong type!")
                End If

                ' Re-assigning the current member raises nothing. On a real change, listeners get
                ' old and new before the field changes.
                If Not intTRANSYTManufacturerIdentifierValue.Equals(value) Then
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of ManufacturerName)(intTRANSYTManufacturerIdentifierValue, value))
                End If
                intTRANSYTManufacturerIdentifierValue = value
            End Set

        End Property

        Public Shared Function OptionToString(ByVal intTRANSYTManufacturerIdentifier As ManufacturerName) As String

            ' The stored text mostly equals the member name, but one member is written with a
            ' space that its name lacks, and another is written in a different letter case. Do not
            ' use the enum's own name as the text for these; the spellings here are the file
            ' format.
            Select Case intTRANSYTManufacturerIdentifier
                Case ManufacturerName.Unspecified
                    Return "Unspecified"
                Case ManufacturerName.Custom
                    Return "Custom"
                Case ManufacturerName.PeekTrafficLtd
                    Return "PeekTrafficLtd"
                Case ManufacturerName.SiemensPlesseyControlsLtd
                    Return "SiemensPlesseyControlsLtd"
                Case ManufacturerName.Telent
                    Return "Telent"
                Case ManufacturerName.MotusTraffic
                    Return "Motus Traffic"
                Case ManufacturerName.MicrosenseSystems
                    Return "MicrosenseSystems"
                Case ManufacturerName.GEC
                    Return "GEC"
                Case ManufacturerName.Monitron
                    Return "Monitron"
                Case ManufacturerName.HangzhouZGSMTechnologyCoLtd
                    Return "HangzhouZGSMTechnologyCoLtd"
                Case ManufacturerName.HenanTATUHighwayCoLtd
                    Return "HenanTATUHighwayCoLtd"
                Case ManufacturerName.CountrystarTechnologyHKIndustryCoLtd
                    Return "CountrystarTechnologyHKIndustryCoLtd"
                Case ManufacturerName.ShandongBestMachineryGroup
                    Return "ShandongBestMachineryGroup"
                Case ManufacturerName.ShenzhenYohongElectronicsCoLtd
                    Return "ShenzhenYohongElectronicsCoLtd"
                Case ManufacturerName.KoreaElectricTrafficCoLtd
                    Return "KOREAELECTRICTRAFFICCOLtd"
                Case Else
                    Throw New Exception("ManufacturerName")
            End Select

        End Function

        Public Shared Function StringToOption(ByVal strValue As String) As ManufacturerName

            ' Each string here must be exactly the one that OptionToString writes for the same
            ' member, including the spaced and re-cased entries. Otherwise that member saves but
            ' cannot be read back, and reading it throws.
            Select Case strValue
                Case "Unspecified"
                    Return ManufacturerName.Unspecified
                Case "Custom"
                    Return ManufacturerName.Custom
                Case "PeekTrafficLtd"
                    Return ManufacturerName.PeekTrafficLtd
                Case "SiemensPlesseyControlsLtd"
                    Return ManufacturerName.SiemensPlesseyControlsLtd
                Case "Telent"
                    Return ManufacturerName.Telent
                Case "Motus Traffic"
                    Return ManufacturerName.MotusTraffic
                Case "MicrosenseSystems"
                    Return ManufacturerName.MicrosenseSystems
                Case "GEC"
                    Return ManufacturerName.GEC
                Case "Monitron"
                    Return ManufacturerName.Monitron
                Case "HangzhouZGSMTechnologyCoLtd"
                    Return ManufacturerName.HangzhouZGSMTechnologyCoLtd
                Case "HenanTATUHighwayCoLtd"
                    Return ManufacturerName.HenanTATUHighwayCoLtd
                Case "CountrystarTechnologyHKIndustryCoLtd"
                    Return ManufacturerName.CountrystarTechnologyHKIndustryCoLtd
                Case "ShandongBestMachineryGroup"
                    Return ManufacturerName.ShandongBestMachineryGroup
                Case "ShenzhenYohongElectronicsCoLtd"
                    Return ManufacturerName.ShenzhenYohongElectronicsCoLtd
                Case "KOREAELECTRICTRAFFICCOLtd"
                    Return ManufacturerName.KoreaElectricTrafficCoLtd
                Case Else
                    Throw New Exception("ManufacturerName")
            End Select

        End Function

        Public Sub LoadFromXml10(ByVal xmlNode As XmlNode)

            ' Assigns without going through Value, so there is no change event and no IsDefined
            ' check. A missing child element leaves SelectSingleNode returning Nothing, and the
            ' call fails.
            intTRANSYTManufacturerIdentifierValue = StringToOption(xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText)

        End Sub

        Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)

            ' Overwrites the InnerText of the existing child element; it does not create that
            ' element if it is absent.
            xmlNode.SelectSingleNode(Me._schemaNode.Name).InnerText = OptionToString(intTRANSYTManufacturerIdentifierValue)

        End Sub

        ''' <summary>
        ''' The base class gets and sets the node text here. WriteValue goes through Value, so edits
        ''' arriving as text are checked and raise the event, unlike LoadFromXml10.
        ''' </summary>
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

	End Class

End Namespace
