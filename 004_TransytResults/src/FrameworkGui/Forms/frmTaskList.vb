' Reads the data file's validator and lists each issue it holds as one detail row. The rows are
' rebuilt when the form opens, when the file's windows refresh, and after the Validate button runs
' validation again.
Imports Framework.DataFileNS
Imports Localisation

Namespace FrameworkGui.Forms
''' <summary>
''' The problems the file's validation found: severity, area, item and problem, one row each,
''' refreshed with the file. Validate runs the validation again.
''' </summary>
Partial Public Class frmTaskList
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, Nothing)
        LoadIssues()
    End Sub

    Private Sub InitializeComponent()
        Me.lstIssues = New System.Windows.Forms.ListView()
        Me.btnValidate = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lstIssues.Columns.Add("Severity", 80)
        Me.lstIssues.Columns.Add("Area", 140)
        Me.lstIssues.Columns.Add("Item", 120)
        Me.lstIssues.Columns.Add("Problem", 360)
        Me.lstIssues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstIssues.FullRowSelect = True
        Me.lstIssues.Name = "lstIssues"
        Me.lstIssues.View = System.Windows.Forms.View.Details
        Me.btnValidate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnValidate.Name = "btnValidate"
        Me.btnValidate.Text = "Validate"
        Me.ClientSize = New System.Drawing.Size(700, 300)
        Me.Controls.Add(Me.lstIssues)
        Me.Controls.Add(Me.btnValidate)
        Me.Name = "frmTaskList"
        Me.Text = "Task List"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents lstIssues As System.Windows.Forms.ListView
    Friend WithEvents btnValidate As System.Windows.Forms.Button

    Private Sub LoadIssues()
        ' Clearing first stops repeated loads from adding the same rows twice.
        lstIssues.Items.Clear()
        For Each issue As Framework.FileValidation.FileValidatorIssue In dataFile.Validator.AllIssues
            Dim row As New System.Windows.Forms.ListViewItem(issue.Severity)
            row.SubItems.Add(issue.Area)
            row.SubItems.Add(issue.Item)
            row.SubItems.Add(issue.Problem)
            lstIssues.Items.Add(row)
        Next
    End Sub

    Protected Overrides Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object)
        MyBase.OnRefresh(shouldActivate, sender)
        LoadIssues()
    End Sub

    Private Sub OnValidateClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnValidate.Click
        ' Validation runs before reloading, so the rebuilt rows show the file's current problems
        ' instead of the previous run's.
        dataFile.Validator.Revalidate(False, Nothing)
        LoadIssues()
    End Sub

End Class
End Namespace
