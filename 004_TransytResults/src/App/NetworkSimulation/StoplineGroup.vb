' Holds the entry and exit stoplines of one node and, given a flow start second, has each exit
' stopline's state distribute its capacity. The order of those calls depends on the case. A single
' exit is handled alone. With the feature flag on, exits run in list order. Otherwise exits are
' first ranked by their sending capacity through FcrComparer. ToString joins the input ids of both
' sides.
Namespace App.NetworkSimulation
Public Class StoplineGroup
    ''' <summary>
    ''' Both lists are kept by reference as passed to the constructor, so later changes the caller
    ''' makes to them show up here and in ApplyCycleOffset.
    ''' </summary>
    Private _entryStoplines As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)
    Private _exitStoplines As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)
    Public ReadOnly Property EntryStoplines() As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)
        Get
            Return Me._entryStoplines
        End Get
    End Property
    Public ReadOnly Property ExitStoplines() As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach)
        Get
            Return Me._exitStoplines
        End Get
    End Property
    Public Sub New(ByVal entryStoplinesIn As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach), ByVal exitStoplinesIn As System.Collections.Generic.List(Of Cpdm.Stoplines.Approach))
        Me._entryStoplines = entryStoplinesIn
        Me._exitStoplines = exitStoplinesIn
    End Sub
    ''' <summary>
    ''' In every branch, exits whose State is Nothing are skipped, and entry stoplines are never
    ''' touched.
    ''' </summary>
    Public Sub ApplyCycleOffset(ByVal flowStartSecond As Integer)
        If Me._exitStoplines.Count = 1 Then
            Dim stopline As Cpdm.Stoplines.Approach = Me._exitStoplines.Item(0)
            If stopline.State IsNot Nothing Then
                stopline.State.DistributeCapacity(flowStartSecond)
            End If
            Return
        End If
        If FeatureToggles.FeatureFlags.EnableFeature1 Then
            For Each [exit] As Cpdm.Stoplines.Approach In Me._exitStoplines
                If [exit].State IsNot Nothing Then
                    [exit].State.DistributeCapacity(flowStartSecond)
                End If
            Next
            Return
        End If
        ' Every sending capacity is read before any DistributeCapacity call, so the ranking uses
        ' values from before distribution. The same exit listed twice makes Dictionary.Add throw
        ' ArgumentException.
        Dim dictionary As New System.Collections.Generic.Dictionary(Of Cpdm.Stoplines.Approach, Double)()
        For Each exitStopline As Cpdm.Stoplines.Approach In Me._exitStoplines
            If exitStopline.State IsNot Nothing Then
                dictionary.Add(exitStopline, 0.0)
            End If
        Next
        For Each otherEntry As Cpdm.Stoplines.Approach In Me._exitStoplines
            If otherEntry.State IsNot Nothing Then
                dictionary.Item(otherEntry) = otherEntry.State.ComputeSendingCapacity()
            End If
        Next
        Dim list As New System.Collections.Generic.List(Of Cpdm.Stoplines.FcrEntry(Of Cpdm.Stoplines.Approach))()
        For Each pair As System.Collections.Generic.KeyValuePair(Of Cpdm.Stoplines.Approach, Double) In dictionary
            list.Add(New Cpdm.Stoplines.FcrEntry(Of Cpdm.Stoplines.Approach)(pair.Key, pair.Value))
        Next
        ' Distribution then runs in the order FcrComparer gives to the stopline and capacity
        ' pairs.
        list.Sort(New Cpdm.Stoplines.FcrComparer(Of Cpdm.Stoplines.Approach)())
        For Each entry As Cpdm.Stoplines.FcrEntry(Of Cpdm.Stoplines.Approach) In list
            entry.Stopline.State.DistributeCapacity(flowStartSecond)
        Next
    End Sub
    ''' <summary>
    ''' With entries A and B and no exits, this returns "[Node Entry Stoplines: A, B, Exit
    ''' Stoplines: ]". A comma goes in only before the second and later ids.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim entriesText As String = ""
        For Each entry As Cpdm.Stoplines.Approach In Me._entryStoplines
            If entriesText.Length > 0 Then
                entriesText += ", "
            End If
            entriesText += entry.InputData._id
        Next
        Dim text As String = ""
        For Each [exit] As Cpdm.Stoplines.Approach In Me._exitStoplines
            If text.Length > 0 Then
                text += ", "
            End If
            text += [exit].InputData._id
        Next
        Return String.Format("[Node Entry Stoplines: {0}, Exit Stoplines: {1}]", entriesText, text)
    End Function
End Class
End Namespace
