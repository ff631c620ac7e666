Imports Framework.DataFileNS

Namespace OptimiserAnalysis
''' <summary>
''' The analyser's graph window: shows a graph the graph factory built, of results against an input
''' swept over its range, or across the time segments.
''' </summary>
Friend Class frmGraph
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private _graph As Graphing.ctrGraphBase

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(640, 440)
        SetTitle(Localisation.Translator.Translate("Graph"))
    End Sub

    Public Sub ShowGraph(ByVal graph As Graphing.ctrGraphBase)
        If _graph IsNot Nothing Then
            Me.Controls.Remove(_graph)
            _graph.Dispose()
        End If
        _graph = graph
        _graph.Dock = DockStyle.Fill
        Me.Controls.Add(_graph)
    End Sub

    ''' <summary>
    ''' The number format of a parameter's field, or the program's default where its schema gives
    ''' none.
    ''' </summary>
    Public Shared Function NumberFormatOf(ByVal parameter As OptimiserAnalysis.ParameterBase) As String
        If parameter IsNot Nothing AndAlso parameter.XSchemaNode.NumberFormatPresent Then Return parameter.XSchemaNode.NumberFormat
        Return App.Common.AppHost.ElvitroApplication.DecimalPlacesDisplayFormat
    End Function

End Class
End Namespace
