''' <summary>
''' Holds one signal group's id, name, green periods and signal heads. The id is stored as trimmed
''' text whether it arrives as text or as an integer, and id_int converts it back. The
''' three-argument constructors leave green periods as Nothing. They can be filled in later only
''' from within the same assembly, because setGreenPeriods is Friend; the node calls it when it
''' rebuilds periods from phases.
''' </summary>
Public Class TRANSYT_Aimsun_SignalGroup
    Private _id As String
    Private _name As String
    Private _str_pos_x As Double
    Private _str_pos_y As Double
    Private _end_pos_x As Double
    Private _end_pos_y As Double
    Private _green_periods As List(Of TRANSYT_Aimsun_GreenPeriod)
    Private _signal_heads As List(Of TRANSYT_Aimsun_SignalHead)
    Public ReadOnly Property id As String
        Get
            Return _id
        End Get
    End Property
    Public ReadOnly Property id_int As Integer
        Get
            ' CInt throws InvalidCastException when the stored id is not numeric.
            Return CInt(_id)
        End Get
    End Property
    Public ReadOnly Property name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property green_periods As IList(Of TRANSYT_Aimsun_GreenPeriod)
        Get
            Return _green_periods
        End Get
    End Property

    Public Sub New(id_in As String, name_in As String, green_periods_in As List(Of TRANSYT_Aimsun_GreenPeriod), signal_heads_in As List(Of TRANSYT_Aimsun_SignalHead))
        _id = id_in.Trim
        _name = name_in.Trim
        _signal_heads = signal_heads_in
        _green_periods = green_periods_in
    End Sub

    Public Sub New(id_in As Integer, name_in As String, green_periods_in As List(Of TRANSYT_Aimsun_GreenPeriod), signal_heads_in As List(Of TRANSYT_Aimsun_SignalHead))
        _id = CStr(id_in)
        _name = name_in.Trim
        _signal_heads = signal_heads_in
        _green_periods = green_periods_in
    End Sub

    Public Sub New(id_in As Integer, name_in As String, signal_heads_in As List(Of TRANSYT_Aimsun_SignalHead))
        _id = CStr(id_in)
        _name = name_in.Trim
        _signal_heads = signal_heads_in
        ' A group built this way cannot feed a node that derives phases until its green periods
        ' are assigned.
        _green_periods = Nothing
    End Sub

    Public Sub New(id_in As String, name_in As String, signal_heads_in As List(Of TRANSYT_Aimsun_SignalHead))
        _id = id_in.Trim
        _name = name_in.Trim
        _signal_heads = signal_heads_in
        _green_periods = Nothing
    End Sub


    ''' <summary>
    ''' Stores the given list reference itself, so later changes to that list show through
    ''' green_periods.
    ''' </summary>
    Friend Overloads Sub setGreenPeriods(green_periods_in As List(Of TRANSYT_Aimsun_GreenPeriod))
        _green_periods = green_periods_in
    End Sub

    Public ReadOnly Property SignalHeads As List(Of TRANSYT_Aimsun_SignalHead)
        Get
            Return _signal_heads
        End Get
    End Property
End Class
