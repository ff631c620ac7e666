' Parses fixed-column integer cards into one node's header values, a growing list of samples and
' per-key summaries. The constructor reads the header card and its first eleven samples.
' ReadSamples appends fourteen more from a further card, so it must run before any ReadEntries
' call whose indexes reach past those eleven. ReadEntries builds a NodeSummary from an entry card
' and the samples loaded so far.
Namespace TransytImport
Friend Class CardNode
    Public Level As Integer
    Public NodeNumber As Integer
    ''' <summary>
    ''' NodeNumber turned into text by the XML helper and exposed read-only through NodeID.
    ''' </summary>
    Private _nodeId As String
    Public BaseValue As Integer
    Public Limit As Integer
    Public IsEnabled As Boolean
    Public Samples As List(Of Double)
    Public Nodes As Dictionary(Of Integer, NodeSummary) = New Dictionary(Of Integer, NodeSummary)()

    Public ReadOnly Property NodeID As String
        Get
            Return Me._nodeId
        End Get
    End Property

    Public Sub New(cardIn As CardFileReader)
        Me.NodeNumber = cardIn.GetIntField(6, 5)
        Me._nodeId = App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(Me.NodeNumber)
        ' The sign of the first field is dropped before subtracting 10, so -12 and 12 both give
        ' level 2.
        Me.Level = Math.Abs(cardIn.GetIntField(1, 5)) - 10
        Me.BaseValue = cardIn.GetIntField(11, 5)
        Me.Limit = cardIn.GetIntField(16, 5)
        Me.IsEnabled = cardIn.GetIntField(80, 1) = 1
        Me.Samples = New List(Of Double)()

        For i As Integer = 0 To 10
            Dim column As Integer = 21 + i * 1 * 5
            Dim value As Integer = cardIn.GetIntField(column, 5) * 1
            value = Math.Abs(value)

            ' Values above 9999 are divided by 10000 and rounded half-to-even by CInt, so 12345
            ' becomes 1 and 25000 becomes 2.
            If value > 9999 Then
                value = CInt(CDbl(value) / 10000.0)
            End If

            Me.Samples.Add(CDbl(value))
        Next
    End Sub

    Public Sub ReadSamples(reader As CardFileReader)
        ' These samples follow the constructor's eleven, so they fill Samples(11) through
        ' Samples(24).
        For i As Integer = 0 To 13
            Dim column As Integer = 11 + i * 1 * 5
            Dim value As Integer = reader.GetIntField(column, 5) * 1
            value = Math.Abs(value)

            If value > 9999 Then
                value = CInt(CDbl(value) / 10000.0)
            End If

            Me.Samples.Add(CDbl(value))
        Next
    End Sub

    Public Sub ReadEntries(reader As CardFileReader)
        Dim key As Integer = reader.GetIntField(1, 5) - 20
        Dim offsetIndex As Integer = reader.GetIntField(11, 5)
        Dim firstIndex As Integer = reader.GetIntField(21, 5)
        Dim secondIndex As Integer = reader.GetIntField(26, 5)
        Dim total As Integer = reader.GetIntField(31, 5)
        ' baseSum is the first Limit-1 samples less BaseValue; difference compares the first
        ' offsetIndex-1 samples against it.
        Dim baseSum As Integer = Me.SumSamples(Me.NodeNumber, Me.Limit) - Me.BaseValue
        Dim difference As Integer = 0
        Dim firstShare As Integer = 0
        Dim secondShare As Integer = 0

        If offsetIndex <> 0 Then
            difference = Me.SumSamples(Me.NodeNumber, offsetIndex) - baseSum
        End If

        If firstIndex <> 0 Then
            ' Indexes are one-based into Samples, and 0 means no share; an index past the loaded
            ' samples throws.
            firstShare = CInt(Me.Samples(firstIndex - 1))
        End If

        If secondIndex <> 0 Then
            secondShare = CInt(Me.Samples(secondIndex - 1))
        End If

        Dim remainder As Integer = total - firstShare - secondShare
        ' Dictionary.Add throws if an entry card with the same key was already read for this node.
        Me.Nodes.Add(key, New NodeSummary() With {
            .Difference = CDbl(difference),
            .FirstShare = CDbl(firstShare),
            .SecondShare = CDbl(secondShare),
            .Total = CDbl(total),
            .Remainder = CDbl(remainder)
        })
        Dim nonZero As List(Of Integer) = New List(Of Integer)()
        Dim negative As List(Of Integer) = New List(Of Integer)()

        For i As Integer = 0 To 7
            Dim column As Integer = 36 + i * 1 * 5
            Dim value As Integer = reader.GetIntField(column, 5)

            ' A negative field goes into both lists as its absolute value, and zero fields go into
            ' neither.
            If value < 0 Then
                negative.Add(Math.Abs(value))
            End If

            If value <> 0 Then
                nonZero.Add(Math.Abs(value))
            End If
        Next

        Me.Nodes(key).NonZeroValues = nonZero
        Me.Nodes(key).NegativeValues = negative
    End Sub

    Private Function SumSamples(nodeNumber As Integer, count As Integer) As Integer
        Dim sum As Integer = 0

        ' Sums Samples(0) through Samples(count-2), so a count of 4 adds three samples and a count
        ' of 1 or less returns 0.
        For i As Integer = 1 To count - 1
            sum = CInt(CDbl(sum) + Me.Samples(i - 1))
        Next

        Return sum
    End Function
End Class
End Namespace
