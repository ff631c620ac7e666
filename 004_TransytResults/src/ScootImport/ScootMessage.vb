Option Explicit On
Option Strict On

Imports ScatsVolumeImport

Namespace ScootImport
''' <summary>
''' Parses one space-separated M02 line into link, period, flow and fault flag. The constructor
''' throws ArgumentException unless the line yields exactly seven numbers.
''' </summary>
Friend Class ScootMessage
#Region "Public Interface"


    ''' <summary> Will return the period of this message </summary>
    Public ReadOnly Property Pd() As Integer
        Get
            Return _pd
        End Get
    End Property

    ''' <summary> Will return the flow of this message </summary>
    Public ReadOnly Property Flow() As Integer
        Get
            Return _flow
        End Get
    End Property

    ''' <summary> Will return true if any of the fault statuses reported an error </summary>
    Public ReadOnly Property Flt() As Boolean
        Get
            Return _flt
        End Get
    End Property

    ''' <summary> Will return the identification of this message </summary>
    Public ReadOnly Property Link() As String
        Get
            Return _link
        End Get
    End Property

#End Region
#Region "Constructors"

    ''' <summary>
    ''' Creates an instance of a Class that represents an SSR message arranged in the form of a M02 SCOOT message.
    ''' </summary>
    ''' <param name="lineData">The line from the SSR file.</param>
    Public Sub New(ByVal lineData As String)
        _pdFormats = New List(Of String)({"Pd", "PERIOD"})
        _stpFormats = New List(Of String)({"Stops", "STP"})
        _dlyFormats = New List(Of String)({"Del", "DLY*10"})
        _floFormats = New List(Of String)({"Flow", "FLO"})
        _congFormats = New List(Of String)({"Cong", "CONG"})
        _rawFormats = New List(Of String)({"Raw", "RAW"})
        _fltFormats = New List(Of String)({"Flt", "FLTS"})

        _link = String.Empty

        Dim parts() As String = DelimitedSplitter.SplitCollapsingRepeats(lineData.Trim, CChar(" "))

        Dim numbers As New List(Of Integer)

        ' The first token other than "M02" becomes the link, even if it is numeric. Integers are
        ' collected only after that, and non-numeric tokens are skipped.
        For Each part As String In parts
            Dim number As Integer = 0
            If _link <> String.Empty AndAlso Integer.TryParse(part, number) Then
                numbers.Add(number)
            ElseIf Not part = "M02" AndAlso _link = String.Empty Then
                _link = part
            End If
        Next
        ' Extra values are rejected as well as missing ones, so positions 0, 3 and 6 below always
        ' mean the same fields.
        If numbers.Count <> 7 Then '7 Numbers: Pd Stp Del Flo Con Rw Flt
            Throw New ArgumentException(Localisation.Translator.Translate("Cannot parse M02 message - one or more values are not present. This may indicate that the line entry is malformed"))
        End If

        ' Example: "M02 A 1 2 3 4 5 6 0" gives link "A", period 1, flow 4 and no fault, because
        ' any seventh value above 0 sets the flag.
        _pd = numbers.Item(0)
        _flow = numbers.Item(3)
        _flt = numbers.Item(6) > 0
    End Sub

#End Region
#Region "Private Members"
    Private _pdFormats As List(Of String)
    Private _stpFormats As List(Of String)
    Private _dlyFormats As List(Of String)
    Private _floFormats As List(Of String)
    Private _congFormats As List(Of String)
    Private _rawFormats As List(Of String)
    Private _fltFormats As List(Of String)
    Private _link As String
    Private _flt As Boolean
    Private _flow As Integer
    Private _pd As Integer

#End Region

    ''' <summary>
    ''' Will test whether or not the supplied SCOOT message is in M02 format.
    ''' </summary>
    ''' <param name="lineData"></param>
    ''' <returns></returns>
    Public Shared Function IsM02Message(ByVal lineData As String) As Boolean
        Dim parts() As String = DelimitedSplitter.SplitCollapsingRepeats(lineData, CChar(" "))

        ' Or evaluates both sides, so both indexes must exist before the test. "M02" may be the
        ' second or third token.
        If parts.Length < 3 Then
            Return False
        End If

        Return parts(1) = "M02" Or parts(2) = "M02"
    End Function
End Class
End Namespace
