Namespace Core

    ''' <summary>
    ''' Marker for the change arguments passed with DataChangedEvent (value changes, items added
    ''' and removed).
    ''' </summary>
    Public Interface IDataChangeArgs

    End Interface

End Namespace
