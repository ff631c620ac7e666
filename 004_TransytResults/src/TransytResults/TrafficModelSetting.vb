' Holds the traffic model chosen for a link, which is NetworkDefault, PDM, CTM or Flare, and
' round-trips it through XML text by member name. Value is the checked entry point that notifies
' listeners through DataChangedEvent, and WriteValue feeds it. LoadValue instead fills the field
' without notification, so listeners learn of a loaded value only if Value is later set to
' something different.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
    Public Class TrafficModelSetting
        Inherits StringNodeBase

        Public Enum TrafficModelType As Integer
            ''' <summary>
            ''' The texts "PDM" and "CTM" also appear in MetaEnumerationLinkTrafficModelActive, but
            ''' with codes &amp;H50 and &amp;H51 there against &amp;H4D and &amp;H4E here.
            ''' NetworkDefault and Flare have no counterpart there, so converting between the two
            ''' types goes by text and can throw.
            ''' </summary>
            NetworkDefault = &H4C
            PDM = &H4D
            CTM = &H4E
            Flare = &H4F
        End Enum

        Public Delegate Sub TrafficModelChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Private mValue As TrafficModelType

        Public Event DataChangedEvent As TrafficModelChangedHandler

        Public Property Value As TrafficModelType
            Get
                Return mValue
            End Get
            Set(ByVal value As TrafficModelType)
                If Not [Enum].IsDefined(GetType(TrafficModelType), value) Then
                    Throw New Exception("This in the wrong type!")
                End If
                If Not mValue.Equals(value) Then
                    ' Raised before the store, carrying the previous and new codes; for example,
                    ' old &H4C (NetworkDefault) and new &H4F (Flare).
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of TrafficModelType)(mValue, value))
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
            mValue = FromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        End Sub

        Public Sub SaveValue(ByVal xmlNode As XmlNode)
            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ToText(mValue)
        End Sub

        Public Shared Function ToText(ByVal metaEnum As TrafficModelType) As String
            Select Case metaEnum
                Case TrafficModelType.NetworkDefault
                    Return "NetworkDefault"
                Case TrafficModelType.PDM
                    Return "PDM"
                Case TrafficModelType.CTM
                    Return "CTM"
                Case TrafficModelType.Flare
                    Return "Flare"
                Case Else
                    ' Only undefined numbers reach here, for example the field's initial 0 when
                    ' SaveValue runs before any load or set.
                    Throw New Exception("TrafficModel")
            End Select
        End Function

        Public Shared Function FromText(ByVal str As String) As TrafficModelType
            Select Case str
                Case "NetworkDefault"
                    Return TrafficModelType.NetworkDefault
                Case "PDM"
                    Return TrafficModelType.PDM
                Case "CTM"
                    Return TrafficModelType.CTM
                Case "Flare"
                    Return TrafficModelType.Flare
                Case Else
                    Throw New Exception("TrafficModel")
            End Select
        End Function

        Protected Overrides Function ReadValue() As String
            Return ToText(Value)
        End Function

        Protected Overrides Sub WriteValue(ByVal text As String)
            Value = FromText(text)
        End Sub
    End Class
End Namespace
