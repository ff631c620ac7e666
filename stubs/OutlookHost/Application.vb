' Stand-in for the e-mail program the program drives through COM as
' CreateObject("Outlook.Application") (e-mail the data file, automated error reports). There is no
' COM here: CreateObject makes the class whose ProgId fits from the assemblies beside the program,
' so this library is built into the program's folder. It offers only what the program calls late
' bound: GetNamespace("MAPI").GetDefaultFolder, CreateItem(0) and the mail item's To, Subject,
' Body, Attachments.Add and Display. Display writes the message with its attachments as a MIME
' .eml file, which any mail program opens, into the folder named by the environment variable
' OUTLOOK_STANDIN_OUTBOX, or else the "Outbox" folder in the temporary folder.

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

<ProgId("Outlook.Application")>
Public Class Application

    Public Function GetNamespace(ByVal type As String) As MailNamespace
        Return New MailNamespace()
    End Function

    ''' <summary>
    ''' Item type 0 is a mail item, the only kind there is here.
    ''' </summary>
    Public Function CreateItem(ByVal itemType As Integer) As MailItem
        If itemType <> 0 Then Throw New ArgumentException("Only mail items (0) can be created.")
        Return New MailItem()
    End Function

End Class

Public Class MailNamespace

    Public Function GetDefaultFolder(ByVal folderType As Integer) As String
        Return MailItem.OutboxFolder
    End Function

End Class

Public Class Attachments

    Friend ReadOnly Files As New List(Of String)

    Public Sub Add(ByVal source As String)
        If Not File.Exists(source) Then Throw New FileNotFoundException("Cannot attach a missing file.", source)
        Files.Add(source)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Files.Count
        End Get
    End Property

End Class

Public Class MailItem

    Public Property [To] As String = ""
    Public Property Subject As String = ""
    Public Property Body As String = ""
    Public ReadOnly Property Attachments As New Attachments

    ''' <summary>
    ''' The .eml file Display wrote, or Nothing before it is called.
    ''' </summary>
    Public Property SavedFile As String

    Friend Shared ReadOnly Property OutboxFolder As String
        Get
            Dim folder As String = Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_OUTBOX")
            If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "Outbox")
            Return folder
        End Get
    End Property

    ''' <summary>
    ''' Writes the message as a MIME .eml file into the outbox folder.
    ''' </summary>
    Public Sub Display()
        Directory.CreateDirectory(OutboxFolder)
        Dim boundary As String = "----=_Part_" & Guid.NewGuid().ToString("N")
        Dim mime As New StringBuilder()
        mime.Append("To: ").Append([To]).Append(vbCrLf)
        mime.Append("Subject: ").Append(Subject).Append(vbCrLf)
        mime.Append("Date: ").Append(DateTime.Now.ToString("r")).Append(vbCrLf)
        mime.Append("X-Unsent: 1").Append(vbCrLf)
        mime.Append("MIME-Version: 1.0").Append(vbCrLf)
        mime.Append("Content-Type: multipart/mixed; boundary=""").Append(boundary).Append("""").Append(vbCrLf).Append(vbCrLf)
        mime.Append("--").Append(boundary).Append(vbCrLf)
        mime.Append("Content-Type: text/plain; charset=utf-8").Append(vbCrLf)
        mime.Append("Content-Transfer-Encoding: base64").Append(vbCrLf).Append(vbCrLf)
        mime.Append(Base64Lines(Encoding.UTF8.GetBytes(Body))).Append(vbCrLf)
        For Each attachment As String In Attachments.Files
            Dim name As String = Path.GetFileName(attachment)
            mime.Append("--").Append(boundary).Append(vbCrLf)
            mime.Append("Content-Type: application/octet-stream; name=""").Append(name).Append("""").Append(vbCrLf)
            mime.Append("Content-Disposition: attachment; filename=""").Append(name).Append("""").Append(vbCrLf)
            mime.Append("Content-Transfer-Encoding: base64").Append(vbCrLf).Append(vbCrLf)
            mime.Append(Base64Lines(File.ReadAllBytes(attachment))).Append(vbCrLf)
        Next
        mime.Append("--").Append(boundary).Append("--").Append(vbCrLf)
        SavedFile = Path.Combine(OutboxFolder, DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") & ".eml")
        File.WriteAllText(SavedFile, mime.ToString(), Encoding.ASCII)
    End Sub

    Private Shared Function Base64Lines(ByVal data As Byte()) As String
        Dim text As String = Convert.ToBase64String(data)
        Dim lines As New StringBuilder()
        For start As Integer = 0 To text.Length - 1 Step 76
            lines.Append(text.Substring(start, Math.Min(76, text.Length - start))).Append(vbCrLf)
        Next
        Return lines.ToString()
    End Function

End Class
