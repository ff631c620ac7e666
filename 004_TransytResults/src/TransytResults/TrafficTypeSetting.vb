' Records which traffic classes a link admits, as one of seven combinations of normal traffic,
' buses and trams, and stores the choice in XML under its member name. The Value property
' validates and announces changes, and ReadValue and WriteValue convert through ToText and
' FromText. LoadValue and SaveValue move the field to and from the schema-named child element. The
' three Permitted properties decode the combination into a yes or no per class, reading Value each
' time, so they always reflect the latest stored value.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
    Public Class TrafficTypeSetting
        Inherits StringNodeBase

        Public Enum TrafficType As Integer
            ''' <summary>
            ''' Each combination is its own code from &amp;H45 to &amp;H4B, not a set of bit flags.
            ''' Normal Or Bus gives &amp;H46 Or &amp;H47 = &amp;H47, which is Bus, not NormalBus.
            ''' Build combinations by choosing the member, and test them with the Permitted
            ''' properties.
            ''' </summary>
            NormalBusTram = &H45
            Normal = &H46
            Bus = &H47
            Tram = &H48
            NormalBus = &H49
            NormalTram = &H4A
            BusTram = &H4B
        End Enum

        Public Delegate Sub TrafficTypeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Private mValue As TrafficType

        Public Event DataChangedEvent As TrafficTypeChangedHandler

        Public Property Value As TrafficType
            Get
                Return mValue
            End Get
            Set(ByVal value As TrafficType)
                If Not [Enum].IsDefined(GetType(TrafficType), value) Then
                    Throw New Exception("This in the wrong type!")
                End If
                If Not mValue.Equals(value) Then
                    ' For example, changing Bus to BusTram passes &H47 and &H4B in the ValueChange
                    ' while mValue still holds &H47.
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of TrafficType)(mValue, value))
                End If
                mValue = value
            End Set
        End Property

        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        Public Sub LoadValue(ByVal xmlNode As XmlNode)
            ' No DataChangedEvent is raised here, so listeners are not told that the answers of
            ' the Permitted properties may have changed.
            mValue = FromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        End Sub

        Public Sub SaveValue(ByVal xmlNode As XmlNode)
            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ToText(mValue)
        End Sub

        Public Shared Function ToText(ByVal metaEnum As TrafficType) As String
            Select Case metaEnum
                Case TrafficType.NormalBusTram
                    Return "NormalBusTram"
                Case TrafficType.Normal
                    Return "Normal"
                Case TrafficType.Bus
                    Return "Bus"
                Case TrafficType.Tram
                    Return "Tram"
                Case TrafficType.NormalBus
                    Return "NormalBus"
                Case TrafficType.NormalTram
                    Return "NormalTram"
                Case TrafficType.BusTram
                    Return "BusTram"
                Case Else
                    Throw New System.Exception("TrafficType")
            End Select
        End Function

        Public Shared Function FromText(ByVal str As String) As TrafficType
            Select Case str
                Case "NormalBusTram"
                    Return TrafficType.NormalBusTram
                Case "Normal"
                    Return TrafficType.Normal
                Case "Bus"
                    Return TrafficType.Bus
                Case "Tram"
                    Return TrafficType.Tram
                Case "NormalBus"
                    Return TrafficType.NormalBus
                Case "NormalTram"
                    Return TrafficType.NormalTram
                Case "BusTram"
                    Return TrafficType.BusTram
                Case Else
                    Throw New System.Exception("TrafficType")
            End Select
        End Function

        Protected Overrides Function ReadValue() As String
            Return ToText(Value)
        End Function

        Protected Overrides Sub WriteValue(ByVal text As String)
            Value = FromText(text)
        End Sub

#Region "Extras"

        ''' <summary>
        ''' True for the four combinations that include normal traffic: Normal, NormalBus,
        ''' NormalTram and NormalBusTram. Before any value is stored the field is 0, which matches
        ''' none of them, so this returns False rather than throwing.
        ''' </summary>
        Public ReadOnly Property NormalPermitted As Boolean
            Get
                If Me.Value = TrafficType.Normal Then
                    Return True
                ElseIf Me.Value = TrafficType.NormalBus Then
                    Return True
                ElseIf Me.Value = TrafficType.NormalTram Then
                    Return True
                ElseIf Me.Value = TrafficType.NormalBusTram Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' True for Bus, BusTram, NormalBus and NormalBusTram. For example, NormalTram (&amp;H4A)
        ''' gives False here but True for NormalPermitted and TramPermitted.
        ''' </summary>
        Public ReadOnly Property BusPermitted As Boolean
            Get

                If Me.Value = TrafficType.Bus Then
                    Return True
                ElseIf Me.Value = TrafficType.BusTram Then
                    Return True
                ElseIf Me.Value = TrafficType.NormalBus Then
                    Return True
                ElseIf Me.Value = TrafficType.NormalBusTram Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' True for Tram, BusTram, NormalTram and NormalBusTram. Only NormalBusTram makes all three
        ''' properties true, and each single-class value makes exactly one of them true.
        ''' </summary>
        Public ReadOnly Property TramPermitted As Boolean
            Get
                If Me.Value = TrafficType.Tram Then
                    Return True
                ElseIf Me.Value = TrafficType.BusTram Then
                    Return True
                ElseIf Me.Value = TrafficType.NormalTram Then
                    Return True
                ElseIf Me.Value = TrafficType.NormalBusTram Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

#End Region

    End Class
End Namespace
