' Writes a plain-text debug log in the temp folder and can gather it into an error-report email.
' The constructor replaces any earlier log and writes a header. WriteEntry and LogException then
' append timestamped lines, flushing after each one. Sinks added with AddSink supply extra text,
' reset hooks and attachment files. Dispose closes the writer and deletes the log, so
' SendErrorReport needs to run before it.
Namespace DebugLogging
Friend Class DebugLog

	Private _logFileName As String
	Private _logWriter As System.IO.StreamWriter
	Private _sinks As New System.Collections.Generic.List(Of IStringProvider)()
	' The application log of the thread that made this log: each thread's My.Application has a log
	' of its own on the same file, and under Mono a second one cannot open the file while the first
	' holds it (a run logs its error on its worker thread, the error log window on the main one).
	Private ReadOnly applicationLog As Microsoft.VisualBasic.Logging.Log = My.Application.Log


	Public Sub New(ByVal tempFolder As App.Utilities.TempDirectory, ByVal version As App.Utilities.AppVersion, ByVal description As String)
		Me._logFileName = tempFolder.TempFolder & String.Format("\{0}_log.txt", My.Application.Info.Title)

		'Delete the log file if it exists
		Try
			' A failed delete is ignored, because the writer opened below overwrites the file
			' anyway.
			System.IO.File.Delete(Me._logFileName)
		Catch
		End Try

		Dim smodDescription As String = App.FileLoading.SystemInfo.PlatformDescription()

		Me._logWriter = New System.IO.StreamWriter(Me._logFileName)
		Me._logWriter.WriteLine(String.Format("{0} {1} Debug Log File", My.Application.Info.Title, smodDescription))
		Me._logWriter.WriteLine(String.Format("Log Created On: {0}", System.DateTime.Now.ToString()))
		Me._logWriter.WriteLine(String.Format("Application Version: {0}", version))
		Me._logWriter.WriteLine(String.Format("Application Description: {0}", description))
		' GetCallingAssembly gives the assembly whose code called this constructor, so that
		' assembly's build time is the one logged.
		Me._logWriter.WriteLine(String.Format("Application Build: {0}", Me.GetBuildDate(System.Reflection.Assembly.GetCallingAssembly().Location).ToUniversalTime()))
		Me._logWriter.WriteLine("")
		Me._logWriter.Flush()
	End Sub

	Public ReadOnly Property LogFileName() As String
		Get
			Return Me._logFileName
		End Get
	End Property

	Public Function GetBuildDate(ByVal filePath As String) As System.DateTime
		Dim buff(0 To 2048 - 1) As Byte
		Dim stream As System.IO.Stream = Nothing

		Try
			stream = New System.IO.FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
			stream.Read(buff, 0, 2048)
		Finally
			If stream IsNot Nothing Then stream.Close()
		End Try

		' Following the Portable Executable format, the Int32 at 0x3C gives the header position,
		' and the Int32 eight bytes past it holds the link time in seconds from the epoch set
		' below, so a value of 3600 adds one hour. Only 2048 bytes were read, so a header lying
		' beyond the buffer makes BitConverter throw.
		Dim offset As Int32 = System.BitConverter.ToInt32(buff, &H3C)
		Dim second As Int32 = System.BitConverter.ToInt32(buff, offset + 8)
		Dim debug_info As New System.DateTime(1970, 1, 1, 0, 0, 0)

		debug_info = debug_info.AddSeconds(CDbl(second))
		' The full local offset is added, including any minutes, so a +5:30 zone adds 5:30.
		debug_info = debug_info.Add(System.TimeZone.CurrentTimeZone.GetUtcOffset(debug_info))

		Return debug_info
	End Function

	Public Sub AddSink(ByVal debugLogListener As IStringProvider)
		Me._sinks.Add(debugLogListener)
	End Sub

	''' <summary>
	''' The writer is closed before the delete so that the file is released. WriteEntry must not be
	''' called after this.
	''' </summary>
	Public Sub Dispose()
		Me._logWriter.Close()

		Try
			System.IO.File.Delete(Me._logFileName)
		Catch
		End Try
	End Sub


	''' <summary>
	''' Passing True means the XPath line is written to the log file only in debug mode, and never
	''' to the application log.
	''' </summary>
	Public Sub LogDataNodeXPath(ByVal message As String, ByVal file As SchemaModel.SchemaLoader, ByVal dataItem As Core.IModelObject, ByVal unknownFalseBool As Boolean)

		Me.WriteEntry(String.Format("{0} Xpath: {1}", message, Utilities.DataModelUtilities.UtilDataModelXPathHelper.GetXPath(dataItem)), True)
	End Sub

	''' <summary>
	''' With nonInteractiveBool False, an entry goes to both the application log and this file. With
	''' True, it goes to the file only while DebugMode is on, and is otherwise dropped.
	''' </summary>
	Public Overloads Sub WriteEntry(ByVal logString As String, ByVal nonInteractiveBool As Boolean)

		If nonInteractiveBool = False Then
			' Do this first as this can throw an Exception.
			Me.applicationLog.WriteEntry(logString)
		End If

		If nonInteractiveBool = False Or App.Common.AppState.DebugMode Then
			Me._logWriter.WriteLine(String.Format("{0}: {1}", System.DateTime.Now.ToString(), logString))
			Me._logWriter.Flush()
		End If
	End Sub

	Public Sub LogException(ByVal exception As System.Exception, Optional ByVal unknownBool As Boolean = False)
		Dim innerText As String = "Main Exception"
		If unknownBool = True Then
			innerText = "Inner Exception"
		End If

		Dim targetInfo As String = ""
		If exception.TargetSite IsNot Nothing Then
		targetInfo = targetInfo & exception.TargetSite.Module.Name

		targetInfo = targetInfo & " - " & exception.TargetSite.Name
		End If

		Me.WriteEntry(vbCrLf & vbTab & innerText & ": " & exception.Message & vbCrLf & vbTab & "Source: " & exception.Source & vbCrLf & vbTab & "Assembly: " & If(exception.TargetSite Is Nothing, "", exception.TargetSite.Module.Assembly.FullName) & vbCrLf & vbTab & "Module: " & If(exception.TargetSite Is Nothing, "", exception.TargetSite.Module.Name) & vbCrLf & vbTab & "Method: " & If(exception.TargetSite Is Nothing, "", exception.TargetSite.Name) & vbCrLf & vbTab & "Stack Trace: " & exception.StackTrace & vbCrLf & vbTab & "Target Info: " & targetInfo & vbCrLf & vbCrLf, False)

		' Each inner exception becomes its own entry headed "Inner Exception", so two levels of
		' nesting give three entries, with the outer one first.
		If exception.InnerException IsNot Nothing Then
			Me.LogException(exception.InnerException, True)
		End If
	End Sub

	Public Sub DumpSinkInfo()
		For Each debugLogListener As IStringProvider In Me._sinks
			Me.WriteEntry(debugLogListener.GetText(), False)
		Next
	End Sub

	Public Sub ResetSinks()
		For Each debugLogListener As IStringProvider In Me._sinks
			debugLogListener.Reset()
		Next
	End Sub

	Private Sub CollectAttachments(ByVal fileList As System.Collections.Generic.List(Of String))
		For Each debugLogListener As IStringProvider In Me._sinks
			debugLogListener.LoadItems(fileList)
		Next
	End Sub

	''' <summary>
	''' Attachments go in this order: the log file, then each sink's files, then a copy of the open
	''' data file when there is one.
	''' </summary>
	Public Sub SendErrorReport()

		Dim fileList As New System.Collections.Generic.List(Of String)

		' Add the log file.
		fileList.Add(Me.LogFileName)

		Me.CollectAttachments(fileList)

		' Any failure while copying the data file is swallowed, so the email is still created with
		' the other attachments.
		Try
			If App.Common.AppState.FileManager.CurrentFile IsNot Nothing Then
				' Create a copy of the current data file and attach this.
				Dim fileExtension As String = App.Common.AppHost.ElvitroApplication.FileExtension
				Dim fileName As String = App.Common.AppState.FileManager.CurrentFile.FileName.FileName
				Dim dataFile As String = App.Common.AppHost.ElvitroApplication.TempFolder.TempFolder & "\" & "Error_Report_File" & fileExtension
				' The name read next is the one the file holds after SaveAs. The original name is
				' then restored and SetDirty called, so the open document keeps its own path.
				App.Common.AppState.FileManager.CurrentFile.SaveAs(dataFile, False)
				fileList.Add(App.Common.AppState.FileManager.CurrentFile.FileName.FileName)
				App.Common.AppState.FileManager.CurrentFile.FileName.FileName = fileName
				App.Common.AppState.FileManager.CurrentFile.SetDirty()
			End If
		Catch
		End Try

		Dim smodDescription As String = App.FileLoading.SystemInfo.PlatformDescription()

		App.FileLoading.OutlookMailer.CreateAndDisplayEmail("error-reports@vendor.example", App.Common.AppHost.ElvitroApplication.ApplicationDisplayName & " " & smodDescription & " Automated Error Report", "", fileList)
	End Sub
End Class
End Namespace
