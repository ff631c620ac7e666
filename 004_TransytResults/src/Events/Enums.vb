' Seven Friend enums, StateA to StateG, sort event kinds into groups: simulation start, pausing,
' stage and cycle changes, green periods, vehicle movement, time-segment reporting and vehicle
' entry.
Namespace Events

    Friend Enum StateA
        generateVehicles
        start
    End Enum

    Friend Enum StateB
        pause
        unpause
    End Enum

    Friend Enum StateC
        stageStarts
        stageEnds
        startCycle
        noteStartOfMethodOfControlStage
    End Enum

    Friend Enum StateD
        actualGreenBegins
        effectiveGreenBegins
        actualGreenEnds
        effectiveGreenEnds
    End Enum

    ''' <summary>
    ''' Values are implicit and start at zero.
    ''' </summary>
    Friend Enum StateE
        arrive
        signalsGoGreen
        depart
    End Enum

    Friend Enum StateF
        animationResults
        timeSegmentStart
        timeSegmentEnd
        timeSegmentMidpoint
        timePeriodEnds
    End Enum

    Friend Enum StateG
        vehicleEnters
    End Enum

End Namespace
