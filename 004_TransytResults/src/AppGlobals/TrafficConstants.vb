' Holds fixed integer values and one ratio as named constants in an assembly-only class, with no
' methods or shared state.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Management

Namespace AppGlobals
    ''' <summary>
    ''' Several constants share a value (15, 200) but are separate, so changing one leaves the
    ''' others unchanged.
    ''' </summary>
    Friend Class TrafficConstants

        ''' <summary>
        ''' Const members are implicitly Shared, so callers read them as TrafficConstants.Name
        ''' without an instance, and each value is compiled into the calling code.
        ''' </summary>
        Public Const DefaultSeven As Integer = 7
        Public Const MaxFifteen As Integer = 15
        Public Const MaxFifteenAlt As Integer = 15
        Public Const MaxTwoFortyPerCycle As Integer = 240
        Public Const MaxTwoHundred As Integer = 200
        Public Const SixteenSlots As Integer = 16

        Public Const FourSlots As Integer = 4
        Public Const EightSlots As Integer = 8
        Public Const TwoHundredLimit As Integer = 200
        Public Const OneSeventyFive As Integer = 175
        Public Const TwoHundredSecondary As Integer = 200

        Public Const OneUnit As Integer = 1
        Public Const FiveHundred As Integer = 500
        Public Const ZeroValue As Integer = 0
        Public Const ThirtyValue As Integer = 30
        ''' <summary>
        ''' This is the only Double constant, so arithmetic mixing it with the Integer constants
        ''' produces a Double.
        ''' </summary>
        Public Const PointTwoRatio As Double = 0.2
        Public Const FiftyValue As Integer = 50

    End Class
End Namespace
