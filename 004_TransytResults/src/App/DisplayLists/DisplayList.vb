' Wraps one OpenGL display list whose ID stays zero until it is recorded. The owning
' DisplayListManager holds every instance, so all of them can be invalidated or disposed together.
' Callers check RequiresCalculation, record between BeginRecording and EndRecording, then replay
' the list with Call.
Imports OpenGL
Namespace App.DisplayLists
Public Class DisplayList
    Private _listId As UInteger = 0
    Private _recording As Boolean = False
    Private _manager As DisplayListManager

    Public ReadOnly Property ID As UInteger
        Get
            Return _listId
        End Get
    End Property

    Public ReadOnly Property RequiresCalculation As Boolean
        Get
            Return _listId = 0
        End Get
    End Property

    Public Sub Invalidate()
        _listId = 0
    End Sub

    ''' <summary>
    ''' Drops the previous list, takes a fresh ID and starts compiling. gl_COMPILE stores the
    ''' following GL calls without drawing them, so EndRecording must follow.
    ''' </summary>
    Public Sub BeginRecording()
        _recording = True
        OpenGL.GL.GLDeleteLists(_listId, 1)
        _listId = OpenGL.GL.GLGenLists(1)
        OpenGL.GL.GLNewList(_listId, OpenGL.GL.gl_COMPILE)
    End Sub

    Public Sub EndRecording()
        OpenGL.GL.GLEndList()
        _recording = False
    End Sub

    Public Sub DeleteList()
        If (_listId = 0) Then
            Return
        End If
        OpenGL.GL.GLDeleteLists(_listId, 1)
    End Sub

    Public Sub [Call]()
        OpenGL.GL.GLCallList(_listId)
    End Sub

    Sub New(ByVal displayListManagerIn As DisplayListManager)
        _manager = displayListManagerIn
        _manager.Register(Me)
    End Sub

    Public Sub Dispose()
        DeleteList()
        _manager.Unregister(Me)
    End Sub

End Class
End Namespace
