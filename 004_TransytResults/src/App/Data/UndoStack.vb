' Keeps named snapshots of type T on an undo stack and a redo stack, and disposes every snapshot
' it drops. Pushing a new point disposes and clears all redo points. Undo and redo each take the
' caller's current data, push it onto the other stack under the popped point's name, and hand back
' the popped snapshot, which the stacks no longer hold. Undo depth is capped at the size given to
' the constructor, and the oldest points beyond it are disposed.
Imports App.Common

Namespace App.Data
Public Class UndoStack(Of T As IDisposable)
    Private _undoStack As New Stack(Of NamedData(Of T))()
    Private _redoStack As New Stack(Of NamedData(Of T))()
    Private _maxPoints As Integer = 20

    Public ReadOnly Property UndoEnabled As Boolean
        Get
            If Me._undoStack.Count = 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property RedoEnabled As Boolean
        Get
            If Me._redoStack.Count = 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Throws when the stack is empty; check UndoEnabled first.
    ''' </summary>
    Public ReadOnly Property UndoName() As String
        Get
            If Me._undoStack.Count = 0 Then
                Throw New Exception("Error, No Undo Point")
            End If
            Return Me._undoStack.Peek().name
        End Get
    End Property

    Public ReadOnly Property RedoName() As String
        Get
            If Me._redoStack.Count = 0 Then
                Throw New Exception("Error, No Undo Point")
            End If
            Return Me._redoStack.Peek().name
        End Get
    End Property

    ''' <summary>
    ''' Returns a copy with the most recent point first; changing it does not affect the stack.
    ''' </summary>
    Public ReadOnly Property UndoPoints As ICollection(Of NamedData(Of T))
        Get
            Return Me._undoStack.ToArray()
        End Get
    End Property
    Public ReadOnly Property RedoPoints As ICollection(Of NamedData(Of T))
        Get
            Return Me._redoStack.ToArray()
        End Get
    End Property

    Public Sub New(ByVal maxPointsIn As Integer)
        Me._maxPoints = maxPointsIn
    End Sub

    Public Sub PushUndoPoint(ByVal undoName As String, ByVal data As T)
        AppHost.ElvitroApplication.Log.WriteEntry(String.Format("User Store Undo: {0}", undoName), True)
        Me._undoStack.Push(New NamedData(Of T)(undoName, data))
        'remove old undo points
        If Me._undoStack.Count > Me._maxPoints Then
            ' Example with a cap of 20 and 21 points: the 20 newest are popped into a temporary
            ' stack (reversed), the one left is disposed, and pushing them back restores the
            ' original order.
            Dim undoPointsToFilter = New Stack(Of NamedData(Of T))()
            While undoPointsToFilter.Count < Me._maxPoints
                undoPointsToFilter.Push(Me._undoStack.Pop())
            End While

            For Each undoPoint As NamedData(Of T) In Me._undoStack
                undoPoint.data.Dispose()
            Next

            Me._undoStack.Clear()

            While undoPointsToFilter.Count > 0
                Me._undoStack.Push(undoPointsToFilter.Pop())
            End While

        End If
        ' Any new point makes the redo history invalid.
        For Each redoPoint As NamedData(Of T) In Me._redoStack
            redoPoint.data.Dispose()
        Next
        Me._redoStack.Clear()
    End Sub

    Public Function PopUndo(ByVal currentData As T) As T
        If Me._undoStack.Count = 0 Then
            Throw New Exception("No Undo Point")
        End If
        Dim undoPoint As NamedData(Of T) = Me._undoStack.Pop()
        AppHost.ElvitroApplication.Log.WriteEntry(String.Format("User Called Undo: {0}", undoPoint.name), True)
        ' The current data is stored under the undone point's name, so RedoName names the step
        ' that redo would restore.
        Me._redoStack.Push(New NamedData(Of T)(undoPoint.name, currentData))
        Return undoPoint.data
    End Function

    Public Function PopRedo(ByVal currentData As T) As T
        If Me._redoStack.Count = 0 Then
            Throw New Exception("No Redo Point")
        End If
        Dim redoPoint As NamedData(Of T) = Me._redoStack.Pop()
        AppHost.ElvitroApplication.Log.WriteEntry(String.Format("User Called Redo: {0}", redoPoint.name), True)
        Me._undoStack.Push(New NamedData(Of T)(redoPoint.name, currentData))
        Return redoPoint.data
    End Function

    Public Overridable Sub Reset()
        For Each undoPoint As NamedData(Of T) In Me._undoStack
            undoPoint.data.Dispose()
        Next
        For Each redoPoint As NamedData(Of T) In Me._redoStack
            redoPoint.data.Dispose()
        Next
        Me._undoStack.Clear()
        Me._redoStack.Clear()
    End Sub

End Class

End Namespace
