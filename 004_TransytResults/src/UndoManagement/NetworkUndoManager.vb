' Connects UndoStack to a data file's network data. Snapshots are the INetworkFile returned by
' Merge(Nothing) on the data root, and restoring attaches a snapshot with AddChild. Each operation
' raises its own event for listeners. Storing is skipped while the data file has validation
' suppressed, unless StoreUndoPoint is called with noTripStore. Undo and Redo turn UpdatesEnabled
' off around the restore; UndoTo and RedoTo do not, and they raise one event after their whole
' loop.
Imports App.Data
Imports BendContracts

Namespace UndoManagement
Public Class NetworkUndoManager
    Inherits UndoStack(Of INetworkFile)

    Public Event EventUndoStackStore As UndoStoreHandler
    Public Event EventUndoStackUndo As UndoUndoHandler
    Public Event EventUndoStackRedo As UndoRedoHandler
    Public Event EventUndoStackReset As UndoResetHandler

    Public Delegate Sub UndoStoreHandler()
    Public Delegate Sub UndoUndoHandler()
    Public Delegate Sub UndoRedoHandler()
    Public Delegate Sub UndoResetHandler()

    Private _dataFile As Framework.DataFileNS.DataFile

    Sub New(maxStoredPointsIn As Integer, ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(maxStoredPointsIn)
        _dataFile = dataFileIn
    End Sub


    Public Sub StoreUndoPoint(ByVal undoName As String, Optional noTripStore As Boolean = False)
        ' noTripStore overrides suppression only here; StoreUndoPointData always skips while
        ' validation is suppressed.
        If Me._dataFile.ValidationSuppressed And Not noTripStore Then
            Return
        End If

        Dim currentData As INetworkFile = DirectCast(Me._dataFile.Data.Merge(Nothing), INetworkFile)
        Me.PushUndoPoint(undoName, currentData)
        RaiseEvent EventUndoStackStore()
    End Sub

    Public Sub StoreUndoPointData(ByVal undoName As String, ByVal data As INetworkFile)
        ' When skipped, the data is not pushed and stays with the caller.
        If Me._dataFile.ValidationSuppressed Then
            Return
        End If
        Me.PushUndoPoint(undoName, data)
        RaiseEvent EventUndoStackStore()
    End Sub

    Public Sub Undo()
        Dim currentData As INetworkFile = DirectCast(Me._dataFile.Data.Merge(Nothing), INetworkFile)
        Dim restoredData As INetworkFile = Me.PopUndo(currentData)
        ' UpdatesEnabled is false only for the single AddChild that attaches the restored data.
        Me._dataFile.UpdatesEnabled = False
        Me._dataFile.Data.AddChild(restoredData)
        Me._dataFile.UpdatesEnabled = True
        RaiseEvent EventUndoStackUndo()
    End Sub

    Public Sub Redo()
        Dim currentData As INetworkFile = DirectCast(Me._dataFile.Data.Merge(Nothing), INetworkFile)
        Dim restoredData As INetworkFile = Me.PopRedo(currentData)
        Me._dataFile.UpdatesEnabled = False
        Me._dataFile.Data.AddChild(restoredData)
        Me._dataFile.UpdatesEnabled = True
        RaiseEvent EventUndoStackRedo()
    End Sub

    Public Sub UndoTo(ByVal undoPoint As NamedData(Of INetworkFile))
        If Me.UndoPoints.Contains(undoPoint) Then
            ' Pops until the chosen point has left the stack, so it is the last one restored; e.g.
            ' with C above B, choosing B undoes C and then B, pushing two entries onto redo.
            While Me.UndoPoints.Contains(undoPoint)
                Dim currentData As INetworkFile = DirectCast(Me._dataFile.Data.Merge(Nothing), INetworkFile)
                Dim restoredData As INetworkFile = Me.PopUndo(currentData)
                Me._dataFile.Data.AddChild(restoredData)
            End While
            RaiseEvent EventUndoStackUndo()
        Else
            Throw New Exception("Undo Point Does not exist")
        End If
    End Sub

    Public Sub RedoTo(ByVal redoPoint As NamedData(Of INetworkFile))
        If Me.RedoPoints.Contains(redoPoint) Then
            ' Mirror of UndoTo: redoes step by step until the chosen point has been restored.
            While RedoPoints.Contains(redoPoint)
                Dim currentData As INetworkFile = DirectCast(Me._dataFile.Data.Merge(Nothing), INetworkFile)
                Dim restoredData As INetworkFile = Me.PopRedo(currentData)
                Me._dataFile.Data.AddChild(restoredData)
            End While
            RaiseEvent EventUndoStackRedo()
        Else
            Throw New Exception("Undo Point Does not exist")
        End If
    End Sub

    Public Overrides Sub Reset()
        ' The base class disposes every stored snapshot before listeners are told.
        MyBase.Reset()
        RaiseEvent EventUndoStackReset()
    End Sub

End Class
End Namespace
