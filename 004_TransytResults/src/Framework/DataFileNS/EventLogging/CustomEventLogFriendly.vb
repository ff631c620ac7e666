' Holds one read-only event log entry in a form that can be displayed. Five properties carry
' LocalisedDisplayName attributes that serve as their column captions. EventType carries
' Browsable(False) so it stays out of views that honour that attribute. All values are set once in
' the constructor, and nothing changes them afterwards.
Imports Annotations

Namespace Framework.DataFileNS.EventLogging

    Public Class CustomEventLogFriendly

        Private _eventName As String
        Private _eventDescription As String
        Private _eventUserName As String
        Private _eventActiveSet As String
        Private _eventDate As Date
        Private _eventType As EnumEventType

        ''' <summary>
        ''' Each caption comes from its LocalisedDisplayName attribute rather than the property
        ''' name.
        ''' </summary>
        <LocalisedDisplayName("Date")>
        Public ReadOnly Property EventDate() As Date
            Get
                Return _eventDate
            End Get
        End Property

        <LocalisedDisplayName("Event")>
        Public ReadOnly Property EventName() As String
            Get
                Return _eventName
            End Get
        End Property

        <LocalisedDisplayName("Applies to / description")>
        Public ReadOnly Property EventDescription() As String
            Get
                Return _eventDescription
            End Get
        End Property

        ''' <summary>
        ''' Holds the active-sets label recorded with the event, such as the "[A2,D3]" text built by
        ''' EventLogHelper.
        ''' </summary>
        <LocalisedDisplayName("Active Set")>
        Public ReadOnly Property EventActiveSet() As String
            Get
                Return _eventActiveSet
            End Get
        End Property

        <LocalisedDisplayName("User")>
        Public ReadOnly Property EventUserName() As String
            Get
                Return _eventUserName
            End Get
        End Property

        ''' <summary>
        ''' Hidden from browsers and grids that respect Browsable; it is still readable in code, for
        ''' example for filtering.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property EventType() As EnumEventType
            Get
                Return _eventType
            End Get
        End Property

        ''' <summary>
        ''' eventDataSetsIn becomes EventActiveSet. Note the argument order: user name comes before
        ''' the sets, and the date comes after them.
        ''' </summary>
        Public Sub New(eventNameIn As String, eventDescriptionIn As String, eventUserNameIn As String, eventDataSetsIn As String, eventDateIn As Date, eventTypeIn As EnumEventType)
            _eventName = eventNameIn
            _eventDescription = eventDescriptionIn
            _eventUserName = eventUserNameIn
            _eventActiveSet = eventDataSetsIn
            _eventDate = eventDateIn
            _eventType = eventTypeIn
        End Sub

    End Class


End Namespace
