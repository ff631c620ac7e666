Namespace App.SignalDefaults
    ''' <summary>
    ''' The state a signal phase shows at the animated time, as drawn on the diagram. The values
    ''' keep the order PhaseStateQueries returns them in.
    ''' </summary>
    Public Enum Status
        ''' <summary>
        ''' Red: the phase is in none of its green, blackout or amber windows.
        ''' </summary>
        Red = 0
        Green = 1
        ''' <summary>
        ''' The blackout that follows a pedestrian green.
        ''' </summary>
        FlashingAmber = 2
        ''' <summary>
        ''' No controller stream drives the item, so no signal is running for it.
        ''' </summary>
        NotRunning = 3
        ''' <summary>
        ''' The phase is not one of the controller's phases, or no state could be decided.
        ''' </summary>
        Unknown = 4
        ''' <summary>
        ''' The starting red-with-amber before a green. It is drawn amber only when the file asks
        ''' for the starting amber time to be displayed, and red otherwise.
        ''' </summary>
        GoingFromRedToGreen = 5
        ''' <summary>
        ''' The amber after a (non-pedestrian) green.
        ''' </summary>
        Amber = 6
        ''' <summary>
        ''' Red and amber shown together; always drawn amber.
        ''' </summary>
        RedAmber = 7
        ''' <summary>
        ''' Same value as NotRunning: the state of an item with no controller.
        ''' </summary>
        None = NotRunning
    End Enum
End Namespace
