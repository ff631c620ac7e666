' Stand-in for the Windows file manager, which the program starts by name to open a document with its
' viewer ("explorer.exe <file>") or to show a folder ("explorer.exe <folder>", "explorer.exe /select,<file>"
' for the folder holding the file). App.vbproj builds it into the program's folder as explorer.exe, where
' Mono finds it when the program starts "explorer.exe". It hands the document or folder to the desktop's
' opener, xdg-open (Debian xdg-utils), and returns its exit code; without xdg-open it says so and returns 1.

Module Program

    Function Main(args As String()) As Integer
        ' A path with spaces arrives split into several arguments; the program writes Windows separators.
        Dim target As String = String.Join(" ", args).Trim().Replace("\"c, "/"c)
        If target.StartsWith("/select,", StringComparison.OrdinalIgnoreCase) Then
            target = IO.Path.GetDirectoryName(target.Substring("/select,".Length).Trim(""""c))
        End If
        target = target.Trim(""""c)
        Console.WriteLine("explorer stand-in: opening {0}", target)
        Try
            Using opener As Process = Process.Start(New ProcessStartInfo("xdg-open", """" & target & """") With {.UseShellExecute = False})
                opener.WaitForExit()
                Return opener.ExitCode
            End Using
        Catch ex As ComponentModel.Win32Exception
            Console.WriteLine("explorer stand-in: xdg-open is not installed ({0})", ex.Message)
            Return 1
        End Try
    End Function

End Module
