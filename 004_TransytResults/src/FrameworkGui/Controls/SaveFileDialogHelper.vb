' Wraps a Windows Forms save dialog and passes each setting straight through to it. It adds a show
' loop that reopens the dialog whenever reading the chosen file name throws. ShowDialog and
' ShowDialogOwned both run ShowDialogCore and differ only in whether an owner window is passed.
' Dispose releases the wrapped dialog and clears the field, so any member called afterwards fails
' with a null reference.
Namespace FrameworkGui.Controls
Friend Class SaveFileDialogHelper
    ''' <summary>
    ''' Created in the constructor and released only by Dispose.
    ''' </summary>
    Private SaveFileDialogWrapped As System.Windows.Forms.SaveFileDialog

    Public Sub New()
        SaveFileDialogWrapped = New System.Windows.Forms.SaveFileDialog()
    End Sub
    Public Property Title() As String
        Get
            Return SaveFileDialogWrapped.Title
        End Get
        Set(ByVal Value As String)
            SaveFileDialogWrapped.Title = Value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return SaveFileDialogWrapped.Filter
        End Get
        Set(ByVal Value As String)
            SaveFileDialogWrapped.Filter = Value
        End Set
    End Property

    Public Property Filename() As String
        Get
            Return SaveFileDialogWrapped.FileName
        End Get
        Set(ByVal Value As String)
            SaveFileDialogWrapped.FileName = Value
        End Set
    End Property

    Public Property InitialDirectory As String
        Get
            Return SaveFileDialogWrapped.InitialDirectory
        End Get
        Set(value As String)
            SaveFileDialogWrapped.InitialDirectory = value
        End Set
    End Property

    Public Property OverwritePrompt() As Boolean
        Get
            Return SaveFileDialogWrapped.OverwritePrompt
        End Get
        Set(ByVal value As Boolean)
            SaveFileDialogWrapped.OverwritePrompt = value
        End Set
    End Property

    Public Property DefaultExt() As String
        Get
            Return SaveFileDialogWrapped.DefaultExt
        End Get
        Set(ByVal Value As String)
            SaveFileDialogWrapped.DefaultExt = Value
        End Set
    End Property
    Public Property AddExtension() As Boolean
        Get
            Return SaveFileDialogWrapped.AddExtension
        End Get
        Set(ByVal Value As Boolean)
            SaveFileDialogWrapped.AddExtension = Value
        End Set
    End Property
    Public Function ShowDialog() As System.Windows.Forms.DialogResult
        Return ShowDialogCore(False, Nothing)
    End Function

    Public Function ShowDialogOwned(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        Return ShowDialogCore(True, owner)
    End Function

    Private Function ShowDialogCore(ByVal useOwner As Boolean, ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        ' This initial OK is always overwritten, because the loop body runs at least once.
        Dim ReturnStatus As System.Windows.Forms.DialogResult = DialogResult.OK
        Dim KeepLooping As Boolean = False
        Do
            If Not useOwner Then
                ReturnStatus = SaveFileDialogWrapped.ShowDialog()
            Else
                ReturnStatus = SaveFileDialogWrapped.ShowDialog(owner)
            End If
            If ReturnStatus = DialogResult.OK Then
                Try
                    ' Reading FileName is the only check made. If the read throws, the message is
                    ' shown, the name is cleared and the dialog reopens, so OK is returned only
                    ' once the name could be read.
                    Dim chosenFile As String = SaveFileDialogWrapped.FileName
                    KeepLooping = False
                Catch ex As Exception
                    MsgBox(ex.Message, , "Path/File Error")
                    SaveFileDialogWrapped.FileName = ""
                    KeepLooping = True
                End Try
            Else
                ' Cancel or any other result ends the loop and is returned unchanged.
                KeepLooping = False
            End If
        Loop While KeepLooping
        Return ReturnStatus
    End Function
    Public Sub Dispose()
        SaveFileDialogWrapped.Dispose()
        SaveFileDialogWrapped = Nothing
    End Sub
End Class
End Namespace
