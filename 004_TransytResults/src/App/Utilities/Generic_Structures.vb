' Small shared helpers: a dictionary pair that maps keys to values and back, a start and end pair
' for text, a message filter that sends mouse wheel input to the window under the cursor, and a
' temporary folder removed when its object is finalized.
Imports System.Runtime.InteropServices

Namespace App.Utilities

''' <summary>
''' Both dictionaries hold the same pairs, so each key and each value must be unique; looking up a
''' missing key throws KeyNotFoundException.
''' </summary>
Public Class TwoWayMap(Of T, U)
    Dim forwardMap As New System.Collections.Generic.Dictionary(Of T, U)
    Dim backwardMap As New System.Collections.Generic.Dictionary(Of U, T)

    Default Public ReadOnly Property forwards(ByVal key As T) As U
        Get

            Return forwardMap(key)
        End Get
    End Property

    Public ReadOnly Property backwards(ByVal key As U) As T
        Get
            Return backwardMap(key)

        End Get
    End Property

    Public Sub Add(ByVal key As T, ByVal value As U)
        ' A duplicate key throws here, before either map changes.
        forwardMap.Add(key, value)
        Try
            backwardMap.Add(value, key)
        Catch
            ' Undo the forward entry when the value is already present, so the two maps never
            ' disagree, then rethrow the original exception.
            forwardMap.Remove(key)
            Throw
        End Try
    End Sub
End Class

''' <summary>
''' Stores start and end as given, with no check that start comes first.
''' </summary>
Public Class TextRange
    Private _start As Integer
    Public ReadOnly Property Start As Integer
        Get
            Return _start
        End Get

    End Property
    Private _end As Integer
    Public ReadOnly Property [End] As Integer
        Get
            Return _end
        End Get

    End Property

    Sub New(ByVal startIn As Integer, ByVal endIn As Integer)
        _start = startIn
        _end = endIn
    End Sub

End Class

' How to Reroute Mouse Wheel Messages

Class WheelFilter
    Implements System.Windows.Forms.IMessageFilter
    Private Class MouseWheel
        Public Const WmMouseWheel As Integer = CInt(522)
    End Class

    <DllImport("user32.dll", EntryPoint:="WindowFromPoint")>
    Private Shared Function WindowFromPoint(ByVal pt As System.Drawing.Point) As System.IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Private Shared Function SendMessage(ByVal hWnd As System.IntPtr, ByVal msg As Integer, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As System.IntPtr
    End Function

   ''' <summary>
   ''' Takes effect only once registered with Application.AddMessageFilter. A wheel message is
   ''' forwarded to the window under the cursor when that is a different control of this
   ''' application, and True is returned so the original target never receives it.
   ''' </summary>
   Private Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
      If m.Msg = MouseWheel.WmMouseWheel Then
         Dim wndUnderCursor As IntPtr = WindowFromPoint(Cursor.Position)
         ' WindowFromPoint gives zero when no window is there, and Control.FromHandle is Nothing
         ' for handles that belong to no Windows Forms control here, so windows of other programs
         ' are skipped.
         If wndUnderCursor <> IntPtr.Zero AndAlso wndUnderCursor <> m.HWnd AndAlso Windows.Forms.Control.FromHandle(wndUnderCursor) IsNot Nothing Then
            SendMessage(wndUnderCursor, m.Msg, m.WParam, m.LParam)
            Return True
         End If
      End If

      Return False
   End Function

End Class


Class TempDirectory


   Public ReadOnly Property TempFolder() As String
      Get
         Return _tempFolder
      End Get
   End Property

   Private _tempFolder As String
   Public Sub New()
      ' The folder name is a new GUID under the user's temp path, so each instance gets its own
      ' folder.
      _tempFolder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid().ToString())
      System.IO.Directory.CreateDirectory(_tempFolder)
   End Sub

   ''' <summary>
   ''' Deletes the folder and everything in it when the garbage collector finalizes the object, so
   ''' the timing cannot be predicted; errors are swallowed because an exception escaping a
   ''' finalizer ends the process.
   ''' </summary>
   Protected Overrides Sub Finalize()
      Try
         System.IO.Directory.Delete(_tempFolder, True)
      Catch ex As Exception
      End Try

      MyBase.Finalize()
   End Sub

End Class

End Namespace
