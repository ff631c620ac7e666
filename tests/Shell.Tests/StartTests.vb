Imports System.Diagnostics
Imports System.IO
Imports System.Threading

''' <summary>
''' The README's start, run as a process on the test's X display: the licence engine finds no
''' licence, so the program asks whether to run the demo, and after its start windows it shows its
''' main window. The start's questions and windows are answered with keys, as a user would (xdotool).
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartAsksForTheDemoAndShowsTheMainWindow()
        Dim demoAsked As Boolean = False
        Dim fileWindowAnswered As Boolean = False
        Using app As Process = Process.Start(ProgramStart())
            Try
                Dim quietPolls As Integer = AnswerStart(app, Sub(window)
                                                                 fileWindowAnswered = True
                                                                 Press(window, "Escape")
                                                             End Sub, demoAsked)

                Assert.False(app.HasExited)
                Assert.True(demoAsked)
                Assert.True(fileWindowAnswered)
                Assert.Equal(3, quietPolls)
            Finally
                If Not app.HasExited Then app.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' File > Exit with a data screen open ends the program: disposing the main window
    ''' releases the screen, whose release refreshed the main window and cleared its grid's menu,
    ''' both failing under Mono before Application.Exit was reached.
    ''' </summary>
    <Fact>
    Public Sub ExitWithADataScreenOpenEndsTheProgram()
        ' The test run's own main window may be on the display too.
        Dim others As List(Of String) = TopWindows().Select(Function(window) window.Key).ToList()
        Using app As Process = Process.Start(ProgramStart())
            Try
                AnswerStart(app, Sub(window) RunTool("mousemove --window " & RunTool("search --name ""^Start a new file$""").Trim() & " 5 5 click 1"), False)
                Dim main As String = TopWindows().Single(Function(window) Not others.Contains(window.Key)).Key
                ' The Main screen's button on the side bar; the screen is a window "Main Data".
                Dim screens As String = RunTool("search --onlyvisible --name ""^Main Data$""")
                RunTool("mousemove --window " & main & " 33 208 click 1")
                Dim deadline As Date = Date.Now.AddSeconds(30)
                Do While RunTool("search --onlyvisible --name ""^Main Data$""") = screens AndAlso Date.Now < deadline
                    Thread.Sleep(500)
                Loop
                Assert.NotEqual(screens, RunTool("search --onlyvisible --name ""^Main Data$"""))

                ' File, then its item E&xit.
                RunTool("mousemove --window " & main & " 29 22 click 1")
                Thread.Sleep(2000)
                RunTool("key x")
                Assert.True(app.WaitForExit(30000))
            Finally
                If Not app.HasExited Then app.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The README's start of the program that these tests were built with.
    ''' </summary>
    Private Shared Function ProgramStart() As ProcessStartInfo
        ' The test runner may run a shadow copy of this assembly; its code base is where it was built.
        Dim testFolder As String = Path.GetDirectoryName(New Uri(GetType(StartTests).Assembly.CodeBase).LocalPath)
        Dim configuration As String = Path.GetFileName(Path.GetDirectoryName(testFolder))
        Dim root As String = Path.GetFullPath(Path.Combine(testFolder, "..", "..", "..", "..", ".."))
        Dim program As String = Path.Combine(root, "004_TransytResults", "src", "bin", configuration, "net48", "App.exe")
        Dim start As New ProcessStartInfo("mono", """" & program & """") With {.UseShellExecute = False, .WorkingDirectory = root}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Return start
    End Function

    ''' <summary>
    ''' Answers the start's windows (the Open File window with openFile) until the main window has
    ''' stood alone for three polls, or three minutes pass; gives those quiet polls.
    ''' </summary>
    Private Shared Function AnswerStart(app As Process, openFile As Action(Of String), ByRef demoAsked As Boolean) As Integer
        ' The main window's title carries the program's version; the start's dialogs do not.
        Dim version As String = GetType(Global.App.Startup.StartupRunner).Assembly.GetName().Version.ToString()
        Dim fileWindowAnswered As Boolean = False
        Dim quietPolls As Integer = 0
        Dim escaped As String = ""
        Dim deadline As Date = Date.Now.AddMinutes(3)
        Do While quietPolls < 3 AndAlso Date.Now < deadline AndAlso Not app.HasExited
            Thread.Sleep(1000)
            Dim windows As List(Of KeyValuePair(Of String, String)) = TopWindows()
            Dim dialogs = windows.Where(Function(window) Not window.Value.Contains(version)).ToList()
            If dialogs.Count = 0 Then
                If fileWindowAnswered AndAlso windows.Count > 0 Then quietPolls += 1
                Continue Do
            End If
            quietPolls = 0
            Dim dialog As KeyValuePair(Of String, String) = dialogs(0)
            Select Case dialog.Value
                Case "Run Demo"
                    demoAsked = True
                    Press(dialog.Key, "Return")
                Case "File Missing"
                    Press(dialog.Key, "Return")
                Case "Open File"
                    fileWindowAnswered = True
                    openFile(dialog.Key)
                Case Else
                    ' The first-start wizard is cancelled with Escape; the usage tracking
                    ' question (third start) has no cancel key, so its focused Cancel button
                    ' is pressed when Escape left it open.
                    Press(dialog.Key, If(dialog.Key = escaped, "space", "Escape"))
                    escaped = dialog.Key
            End Select
        Loop
        Return quietPolls
    End Function

    ''' <summary>
    ''' The shown windows at the top of the display (there is no window manager): id and title.
    ''' </summary>
    Private Shared Function TopWindows() As List(Of KeyValuePair(Of String, String))
        Dim windows As New List(Of KeyValuePair(Of String, String))
        For Each id As String In RunTool("search --maxdepth 1 --onlyvisible --name .").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            windows.Add(New KeyValuePair(Of String, String)(id, RunTool("getwindowname " & id).TrimEnd(vbLf.ToCharArray())))
        Next
        Return windows
    End Function

    Private Shared Sub Press(window As String, key As String)
        RunTool("windowfocus " & window)
        RunTool("key " & key)
    End Sub

    Private Shared Function RunTool(arguments As String) As String
        Dim start As New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using tool As Process = Process.Start(start)
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.StandardError.ReadToEnd()
            tool.WaitForExit()
            Return output
        End Using
    End Function

End Class
