' Holds the figures ReadEntries derives for one keyed entry, plus its eight fields split by sign.
Namespace TransytImport
Friend Class NodeSummary
    Public Difference As Double
    Public FirstShare As Double
    Public SecondShare As Double
    Public Total As Double
    Public Remainder As Double
    Public NonZeroValues As List(Of Integer)
    Public NegativeValues As List(Of Integer)
End Class
End Namespace
