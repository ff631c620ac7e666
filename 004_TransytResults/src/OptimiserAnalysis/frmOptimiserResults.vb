' Displays a results table that is given as a finished HTML string in a browser docked to fill the
' window. The constructor taking only a file shows an empty page.
Imports Framework.DataFileNS

Namespace OptimiserAnalysis
''' <summary>
''' Shows a table of analyser results, written as an HTML page.
''' </summary>
Friend Class frmOptimiserResults
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private webResults As WebBrowser

    Public Sub New(ByVal dataFileIn As DataFile)
        Me.New(dataFileIn, "")
    End Sub

    Public Sub New(ByVal dataFileIn As DataFile, ByVal html As String)
        MyBase.New(dataFileIn)
        Me.Size = New Size(640, 300)
        SetTitle(Localisation.Translator.Translate("Results"))
        ' Turning off drops stops a file dragged onto the window from replacing the shown table.
        webResults = New WebBrowser With {.Dock = DockStyle.Fill, .AllowWebBrowserDrop = False}
        Me.Controls.Add(webResults)
        webResults.DocumentText = html
    End Sub

End Class
End Namespace
