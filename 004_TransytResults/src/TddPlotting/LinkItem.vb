' Adapts a Link to the ControlItem shape by forwarding each property to the link's own fields.
' Signal data comes from its Signals group. Nothing is cached, so every read reflects the link's
' current values.
Imports TRANSYTDataModel.TRANSYTData

Namespace TddPlotting
Class LinkItem
    Inherits ControlItem

    ''' <summary>
    ''' Set only by the constructor. If it is Nothing, every property throws on first access.
    ''' </summary>
    Private link As Link

    Public Overrides ReadOnly Property DataNode As Core.IModelObject
        Get
            Return link
        End Get
    End Property

    Public Overrides ReadOnly Property ID As String
        Get
            ' A link uses its own UniqueID, while traffic stream and path segment items build
            ' their ID through BuildTrafficStreamId.
            Return link.UniqueID.Value
        End Get
    End Property

    Public Sub New(ByVal xlinkIn As Link)
        Me.link = xlinkIn
    End Sub

    Public Overrides ReadOnly Property Phase As String
        Get
            Return link.Signals.Phase.Value
        End Get
    End Property

    ''' <summary>
    ''' Read independently of Phase2Enabled, so a value comes back even when the second phase is
    ''' switched off.
    ''' </summary>
    Public Overrides ReadOnly Property Phase2 As String
        Get
            Return link.Signals.Phase2.Value
        End Get
    End Property

    Public Overrides ReadOnly Property Phase2Enabled As Boolean
        Get
            Return link.Signals.Phase2Enabled.Value
        End Get
    End Property

    Public Overrides ReadOnly Property LinkLength As FrameworkModelUnits.UnitDistance
        Get
            ' Returned in model distance units. ControlItem.LinkLengthDisplay converts it for
            ' display.
            Return link.Length.Value
        End Get
    End Property

    Public Overrides ReadOnly Property IsSignalControlled As Boolean
        Get
            Return link.IsSignalControlled.Value
        End Get
    End Property

    Public Overrides ReadOnly Property ControllerStreamID As String
        Get
            Return link.Signals.ControllerStream.Value
        End Get
    End Property
End Class
End Namespace
