Imports Framework.DataFileNS

Namespace OptimiserAnalysis
''' <summary>
''' The analyser's time graph: each target's value in every time segment, as grouped bars or lines.
''' </summary>
Friend Class frmTimeGraph
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private ctlGraph As Graphing.ctrGraphBar

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(640, 440)
        SetTitle(Localisation.Translator.Translate("Time Graph"))
        ctlGraph = New Graphing.ctrGraphBar With {.Dock = DockStyle.Fill}
        Me.Controls.Add(ctlGraph)
    End Sub

    ''' <summary>
    ''' A common value scale is drawn only when every series has the same units.
    ''' </summary>
    Public Sub ShowSeries(ByVal seriesList As Graphing.GraphSeriesList, ByVal graphType As Graphing.Choice, ByVal sameUnits As Boolean)
        ctlGraph.ShowVerticalAxisScale = sameUnits
        ctlGraph.ShowHorizontalGridLines = sameUnits
        ctlGraph.RenderGraph(Localisation.Translator.Translate("Values over the time segments"), "", "", seriesList)
    End Sub

End Class
End Namespace
