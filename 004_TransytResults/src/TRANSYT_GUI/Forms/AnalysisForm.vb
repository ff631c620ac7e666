Imports Framework.DataFileNS

Namespace TRANSYT_GUI.Forms
''' <summary>
''' The analyser as the program's tools menu opens it (the "X-Y Analyser").
''' </summary>
Friend Class AnalysisForm
    Inherits OptimiserAnalysis.frmAnalyser

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        SetTitle(Localisation.Translator.Translate("X-Y Analyser"))
    End Sub

End Class
End Namespace
