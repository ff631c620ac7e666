' Diagram node for a roundabout model item. When raised, it fills only the entering lists from the
' roundabout's entries table, so its exiting lists stay empty after each raise.
Option Strict On

Namespace TransytDiagram
    ''' <summary>
    '''     Currently applies to TRANSYT only.
    ''' </summary>
    Public Class RoundaboutNode
        Inherits JunctionNodeBase

        Private xDataRoundabout As TRANSYTDataModel.TRANSYTData.Roundabout

        Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
            Get
                Return xDataRoundabout
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemRoundabout As TRANSYTDataModel.TRANSYTData.Roundabout
            Get
                Return xDataRoundabout
            End Get
        End Property

        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As TransytNetwork, ByVal xroundaboutIn As TRANSYTDataModel.TRANSYTData.Roundabout)
            MyBase.New(diagramDataIn, parentIn)

            Me.xDataRoundabout = xroundaboutIn

        End Sub

        Protected Overrides Sub OnDisposing()
            MyBase.OnDisposing()
            Me.xDataRoundabout = Nothing
        End Sub


        Protected Overrides Sub OnPreRaise()
            ' Each entry adds two items, its entry ID and its circulating ID, both treated as
            ' entering and resolved with that entry's own Type. One roundabout can therefore mix
            ' links and traffic streams. AddEnteringItem drops IDs that do not resolve.
            ClearLists()

            For Each entryEntry As TRANSYTDataModel.TRANSYTData.EntriesEntry In Me.XDataNodeItemRoundabout.Entries.Entrys
                Me.AddEnteringItem(entryEntry.Entry.Value, entryEntry.Type.Value)
                Me.AddEnteringItem(entryEntry.Circulating.Value, entryEntry.Type.Value)
            Next
        End Sub

    End Class
End Namespace
