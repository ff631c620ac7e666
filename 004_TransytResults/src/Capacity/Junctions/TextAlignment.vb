Namespace Capacity.Junctions
    ''' <summary>
    ''' Movements of a four-arm priority junction (arms A to D): the twelve turning flows AB to DC,
    ''' then the movements whose capacity MovementCoefficients holds.
    ''' </summary>
    Friend Enum TextAlignment
        AB
        AC
        AD
        BA
        BC
        BD
        CA
        CB
        CD
        DA
        DB
        DC
        CBCapacity
        ADCapacity
        BACapacity
        BCCapacity
        DACapacity
        DCCapacity
        DAAdjustedCapacity
        DCAltCapacity
        BCAdjustedCapacity
        BAAltCapacity
    End Enum
End Namespace
