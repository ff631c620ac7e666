' Draws a spatial graph of the selected object showing one of four cell values, chosen in a
' drop-down added to the base form's option panel, with source links turned off on the graph
' control. The drop-down index equals the SpatialGraphValue value, and the choice sets the title,
' the axis label and the graph that is built. Changing the choice redraws through the base form.
Imports Framework.DataFileNS
Imports NetworkModel

Namespace TRANSYT_GUI.Forms.Graphs
''' <summary>
''' The spatial graph: the cells of the selected link or traffic stream over one cycle, time across
''' and distance up, each cell coloured by the chosen value, with the queue drawn over density and
''' speed views.
''' </summary>
Friend Class frmGraphSpatial
    Inherits TRANSYT_GUI.Forms.Graphs.frmGraphSpecialised

    ''' <summary>
    ''' The cell value shown.
    ''' </summary>
    Public Enum SpatialGraphValue
        ''' <summary>
        ''' Member names differ from the labels shown: flow_In_Green is listed as Density,
        ''' flow_At_End as Flow, capacity_Saturation as Queue and velocity as Speed. The order must
        ''' match the drop-down, since SelectedIndex is cast back to this type.
        ''' </summary>
        flow_In_Green
        flow_At_End
        capacity_Saturation
        velocity
    End Enum

    Private _graphType As SpatialGraphValue = SpatialGraphValue.flow_In_Green
    Private WithEvents cboGraphType As ComboBox

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        ctlGraph.DrawSourceLinks = False
        cboGraphType = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
        For Each value As SpatialGraphValue In [Enum].GetValues(GetType(SpatialGraphValue))
            cboGraphType.Items.Add(GraphTypeName(value))
        Next
        ' Raises SelectedIndexChanged, so the handler redraws while the form is still being built.
        cboGraphType.SelectedIndex = CInt(_graphType)
        pnlOptions.Controls.Add(New Label With {.Text = Localisation.Translator.Translate("Show:"), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)})
        pnlOptions.Controls.Add(cboGraphType)
    End Sub

    Public Property GraphType As SpatialGraphValue
        Get
            Return _graphType
        End Get
        Set(ByVal value As SpatialGraphValue)
            _graphType = value
            ' Setting the current value again leaves the index alone and does not redraw.
            If cboGraphType.SelectedIndex <> CInt(value) Then cboGraphType.SelectedIndex = CInt(value)
        End Set
    End Property

    Private Shared Function GraphTypeName(ByVal value As SpatialGraphValue) As String
        Select Case value
            Case SpatialGraphValue.flow_In_Green : Return Localisation.Translator.Translate("Density")
            Case SpatialGraphValue.flow_At_End : Return Localisation.Translator.Translate("Flow")
            Case SpatialGraphValue.capacity_Saturation : Return Localisation.Translator.Translate("Queue")
            ' velocity, and any member added without its own case, show as Speed.
            Case Else : Return Localisation.Translator.Translate("Speed")
        End Select
    End Function

    Protected Overrides ReadOnly Property GraphName As String
        Get
            Return String.Format(Localisation.Translator.Translate("Spatial graph ({0})"), GraphTypeName(_graphType))
        End Get
    End Property

    Protected Overrides ReadOnly Property YAxisLabel As String
        Get
            ' The PCU setting gives a PCU distance axis; otherwise the file's distance units label
            ' is used. The same setting is passed to BuildSpatialGraph.
            If App.Startup.AppState.settings.SpatialGraphUnits = TRANSYT.Utilities.App_Options_TRANSYT.EnumSpatialGraphUnits.PCU Then Return Localisation.Translator.Translate("Distance (PCU)")
            Return String.Format(Localisation.Translator.Translate("Distance ({0})"), TransytFile.UnitManager.Distance.GetUnitsLabel())
        End Get
    End Property

    Protected Overrides Function BuildGraph(ByVal network As SignalizedNetwork, ByVal graphObject As Object) As Graphing.XYGraphSeriesList
        Return App.Graphs.SpatialGraphBuilder.BuildSpatialGraph(TransytFile, network, _graphType, App.Startup.AppState.settings.SpatialGraphUnits, 0, TimeSegment, graphObject)
    End Function

    Private Sub cboGraphType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboGraphType.SelectedIndexChanged
        _graphType = CType(cboGraphType.SelectedIndex, SpatialGraphValue)
        RedrawGraph()
    End Sub

End Class
End Namespace
