' Supplies diagnostic material for support reports through IStringProvider. GetText writes a
' plain-text snapshot of the current file's windows, the main form, the selection, the mouse
' position and the registered licences, one line per entry. Reset saves a screenshot of the main
' form to a fixed temp path. LoadItems adds that path when the file exists, so a report includes
' the image only after Reset has run at least once.
Imports App.Common
Imports App.Managers
Imports DebugLogging
Imports Framework.DataFileNS
Imports FrameworkGui.Forms

Namespace App.Diagnostics
Friend Class SupportReportProvider
    Implements IStringProvider

    Public Function GetText() As String Implements IStringProvider.GetText
        ' With no current file the report is empty, even though main form and licence details
        ' exist.
        If AppState.FileManager.CurrentFile Is Nothing Then
            Return ""
        End If

        Dim currentFile As DataFile = AppState.FileManager.CurrentFile
        Dim str As String = ""

        For Each window As frmTemplateMDIChild In AppManagers.WindowManagerManager.GetWindowManager(currentFile).windows
            ' Window locations are relative to their parent, so they are converted to screen
            ' coordinates. Windows without a parent form are left out.
            If window.ParentForm IsNot Nothing Then
                str += String.Format("Open Window: {0}, Position ({1},{2}), Size: ({3},{4})", window.Text, window.ParentForm.PointToScreen(window.Location).X, window.ParentForm.PointToScreen(window.Location).Y, window.Size.Width, window.Size.Height)
                str += vbNewLine
            End If
        Next

        If AppManagers.MainForm IsNot Nothing Then

            Dim activeMainForm As Form = AppManagers.MainForm
            str += String.Format("Active Main Form: {0}, Position ({1},{2}), Size: ({3},{4})", activeMainForm.Text, activeMainForm.Location.X, activeMainForm.Location.Y, activeMainForm.Size.Width, activeMainForm.Size.Height)
            str += vbNewLine
        Else
            str += String.Format("Active Main Form: [None]")
            str += vbNewLine
        End If

        If AppManagers.MainForm IsNot Nothing Then
            ' When a main form exists but has no active MDI child, no Active Window line is
            ' written at all.
            If AppManagers.MainForm.ActiveMdiChild IsNot Nothing Then

                Dim activeWindow As Form = AppManagers.MainForm.ActiveMdiChild

                If (activeWindow.ParentForm IsNot Nothing) Then
                    str += String.Format("Active Window: {0}, Position ({1},{2}), Size: ({3},{4})", activeWindow.Text, activeWindow.ParentForm.PointToScreen(activeWindow.Location).X, activeWindow.ParentForm.PointToScreen(activeWindow.Location).Y, activeWindow.Size.Width, activeWindow.Size.Height)
                Else
                    str += String.Format("Active Window: {0}, Position ({1},{2}), Size: ({3},{4})", activeWindow.Text, activeWindow.Location.X, activeWindow.Location.Y, activeWindow.Size.Width, activeWindow.Size.Height)
                End If
                str += vbNewLine
            End If
        Else
            str += String.Format("Active Window: [None]")
            str += vbNewLine
        End If

        For Each activeItem In currentFile.SelectedItems.ActiveDataItems
            str += String.Format("Active Item: {0}", activeItem.XPath)
            str += vbNewLine
        Next

        If currentFile.SelectedItems.ActiveDataField IsNot Nothing Then
            str += String.Format("Active Data Field: {0}", currentFile.SelectedItems.ActiveDataField.Schema.Name)
            str += vbNewLine
        Else
            str += String.Format("Active Data Field: [None]")
            str += vbNewLine
        End If

        str += String.Format("Mouse Position: ({0},{1})", Windows.Forms.Cursor.Position.X, Windows.Forms.Cursor.Position.Y)
        str += vbNewLine

        ' Licence status
        For Each lic In AppHost.ElvitroApplication.Licences.Licences.Values
            ' Unregistered licences are left out.
            If lic.Registered Then
                str += String.Format("{0} - {1}", lic.ProductName, lic.RegistrationStatus)
                str += vbNewLine
            End If
        Next

        Return str

    End Function

#Region " Screen Shot "
    ''' <summary>
    ''' The same name is used for every capture, so each Reset overwrites the previous screenshot.
    ''' </summary>
    Private ReadOnly Property ScreenShotFilename As String
        Get
            Return IO.Path.Combine(AppHost.ElvitroApplication.TempFolder.TempFolder, AppHost.ElvitroApplication.ApplicationDisplayName & "_screenshot.jpg")
        End Get

    End Property

    Public Sub Reset() Implements IStringProvider.Reset

        Try

            Dim frm As Form = AppManagers.MainForm

            Dim bmp As New Bitmap(frm.Width, frm.Height)

            Dim g = System.Drawing.Graphics.FromImage(bmp)

            ' Copies the screen area under the form, so any window overlapping it is captured too.
            g.CopyFromScreen(frm.Location, New Point(0, 0), frm.Size)

            Dim x, y As Integer

            ' Converts the cursor to bitmap coordinates. A form at Left 100 with the cursor at X
            ' 350 gives x = 250, where a 40-pixel circle and crosshair are centred.
            x = Cursor.Position.X - frm.Left

            y = Cursor.Position.Y - frm.Top

            g.DrawEllipse(Pens.Red, x - 20, y - 20, 40, 40)
            g.DrawLine(Pens.Red, x, y - 20, x, y + 20)
            g.DrawLine(Pens.Red, x - 20, y, x + 20, y)

            ' A failed save is swallowed, and the outer handler swallows any other failure, such
            ' as a missing main form, so Reset does not raise errors to its caller.
            Try
                bmp.Save(Me.ScreenShotFilename, Imaging.ImageFormat.Jpeg)
            Catch

            End Try

            bmp.Dispose()
            g.Dispose()


        Catch

        End Try

    End Sub

    Public Sub LoadItems(ByVal list As List(Of String)) Implements IStringProvider.LoadItems

        If IO.File.Exists(Me.ScreenShotFilename) Then
            list.Add(Me.ScreenShotFilename)
        End If

    End Sub

#End Region

End Class
End Namespace
