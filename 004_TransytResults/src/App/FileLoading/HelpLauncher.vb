Namespace App.FileLoading
''' <summary>
''' Opens the program's guides, which are installed in the program folder, with the program the
''' system uses for their file type.
''' </summary>
Friend Class HelpLauncher

    ''' <summary>
    ''' description names the kind of document in messages, such as "help file". namedDestination and
    ''' page name the place in the guide the caller wants; the guide opens at its start.
    ''' </summary>
    Public Shared Sub OpenHelpFile(ByVal fileName As String, ByVal description As String, ByVal namedDestination As String, ByVal page As Integer)
        Dim path As String = IO.Path.Combine(App.Common.SharedHelpers.ApplicationLocation, fileName)

        If Not IO.File.Exists(path) Then
            MsgBox(String.Format(Localisation.Translator.Translate("Unable to find the {0}: {1}"), description, path), MsgBoxStyle.Exclamation)
            Return
        End If

        Try
            Process.Start(path)
        Catch ex As Exception
            MsgBox(String.Format(Localisation.Translator.Translate("Unable to open the {0}:{1}{2}"), description, vbNewLine, ex.Message), MsgBoxStyle.Exclamation)
        End Try
    End Sub

End Class
End Namespace
