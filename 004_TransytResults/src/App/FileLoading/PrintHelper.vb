Imports App.Common

Namespace App.FileLoading
''' <summary>
''' Prints the shared AppState.PrintDocument. The window printing attaches its PrintPage handler
''' around the call, so each page is drawn by that window.
''' </summary>
Friend Class PrintHelper

    ''' <summary>
    ''' Shows the pages in a preview window, from which they can be printed.
    ''' </summary>
    Public Shared Sub PrintPreview()
        ' Mono's preview and print dialogs leave their print controller on the shared document (after
        ' a preview the next print went to the preview, after a print the next preview went to the
        ' printer): each job starts from the standard controller.
        AppState.PrintDocument.PrintController = New Printing.StandardPrintController()
        Using dialog As New PrintPreviewDialog()
            dialog.Document = AppState.PrintDocument
            dialog.ShowDialog(App.Managers.AppManagers.MainForm)
        End Using
    End Sub

    ''' <summary>
    ''' Asks for the printer and prints; nothing is printed when the dialog is cancelled.
    ''' </summary>
    Public Shared Sub PrintDirect()
        AppState.PrintDocument.PrintController = New Printing.StandardPrintController()
        Using dialog As New PrintDialog()
            dialog.Document = AppState.PrintDocument
            dialog.UseEXDialog = True
            If dialog.ShowDialog(App.Managers.AppManagers.MainForm) = DialogResult.OK Then
                AppState.PrintDocument.Print()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Draws a page's contents within bounds as a picture at twice their hundredths of an inch:
    ''' drawn straight on Mono's printer page, text lands at its coordinates read as points while
    ''' lines follow the page unit, so labels fell off the page.
    ''' </summary>
    Public Shared Sub DrawAsPicture(ByVal gfx As System.Drawing.Graphics, ByVal bounds As Rectangle, ByVal draw As Action(Of System.Drawing.Graphics, Rectangle))
        Using picture As New Bitmap(bounds.Width * 2, bounds.Height * 2)
            Using pictureGfx As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(picture)
                pictureGfx.ScaleTransform(2, 2)
                draw(pictureGfx, New Rectangle(0, 0, bounds.Width, bounds.Height))
            End Using
            gfx.DrawImage(picture, bounds)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the page heading above bounds: the program and version on the left, the title (and
    ''' subtitle) in the middle, the file name and the date on the right.
    ''' </summary>
    Public Shared Sub DrawLogo(ByVal gfx As System.Drawing.Graphics, ByVal bounds As Rectangle, ByVal dataFile As Framework.DataFileNS.DataFile, ByVal title As String, ByVal subtitle As String)
        Dim top As Single = Math.Max(0, bounds.Top - 40)
        Dim heading As New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold)
        Dim small As New Font(FontFamily.GenericSansSerif, 7)
        gfx.DrawString(String.Format("{0} {1}", My.Application.Info.Title, AppHost.ElvitroApplication.Version), small, Brushes.Black, bounds.Left, top)
        Dim centre As New StringFormat With {.Alignment = StringAlignment.Center}
        Dim text As String = If(String.IsNullOrEmpty(subtitle), title, title & " - " & subtitle)
        gfx.DrawString(text, heading, Brushes.Black, bounds.Left + bounds.Width / 2.0F, top, centre)
        Dim fileName As String = Localisation.Translator.Translate("(new file)")
        If dataFile IsNot Nothing AndAlso Not String.IsNullOrEmpty(dataFile.FileName.FileName) Then fileName = dataFile.FileName.FileNameNoPath
        Dim right As New StringFormat With {.Alignment = StringAlignment.Far}
        gfx.DrawString(fileName & vbNewLine & Now.ToString("g"), small, Brushes.Black, bounds.Right, top, right)
        gfx.DrawLine(Pens.Gray, bounds.Left, top + 24, bounds.Right, top + 24)
    End Sub

End Class
End Namespace
