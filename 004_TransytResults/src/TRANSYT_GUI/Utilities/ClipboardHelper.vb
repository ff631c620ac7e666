''' <summary>
''' Puts a metafile on the clipboard as an enhanced metafile, so pasting gives a vector picture.
''' </summary>
Friend Class ClipboardHelper

    ''' <summary>
    ''' The window handle names the clipboard owner; the clipboard of the running program is used
    ''' whatever handle is passed. Returns False when the clipboard could not take the picture.
    ''' </summary>
    Public Shared Function PutEnhMetafileOnClipboard(ByVal hWnd As IntPtr, ByVal metafile As System.Drawing.Imaging.Metafile) As Boolean
        Try
            Dim data As New System.Windows.Forms.DataObject()
            data.SetData(System.Windows.Forms.DataFormats.EnhancedMetafile, metafile)
            System.Windows.Forms.Clipboard.SetDataObject(data, True)
            Return True
        Catch ex As System.Runtime.InteropServices.ExternalException
            Return False
        End Try
    End Function

End Class
