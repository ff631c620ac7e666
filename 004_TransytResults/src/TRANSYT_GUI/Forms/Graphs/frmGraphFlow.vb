' Plots one of eight flow profiles for the selected object, picked in a drop-down added to the
' base form's option panel. The drop-down index and the FlowGraphType value are the same number,
' and GraphType, the constructor and the change handler all rely on that. The choice feeds the
' graph name, the y-axis label and BuildGraph, and a change triggers a redraw.
Imports Framework.DataFileNS
Imports NetworkModel

Namespace TRANSYT_GUI.Forms.Graphs
''' <summary>
''' The flow graph: a flow profile (cyclic flow profile) of the selected link or traffic stream over
''' one cycle, from the last run.
''' </summary>
Friend Class frmGraphFlow
    Inherits TRANSYT_GUI.Forms.Graphs.frmGraphSpecialised

    ''' <summary>
    ''' The profile plotted.
    ''' </summary>
    Public Enum FlowGraphType
        ''' <summary>
        ''' This order is the drop-down order: items are added in value order and SelectedIndex is
        ''' cast straight back to this type, so inserting or renumbering members shifts every
        ''' mapping.
        ''' </summary>
        Flow_InProfile
        Flow_OutProfile
        Flow_EntryProfile
        Flow_GoProfile
        Flow_GoProfileBlocked
        Flow_Occupancy
        Flow_InProfileCell
        Flow_InProfile_Change
    End Enum

    Private _graphType As FlowGraphType = FlowGraphType.Flow_InProfile
    Private WithEvents cboGraphType As ComboBox

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        cboGraphType = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
        For Each value As FlowGraphType In [Enum].GetValues(GetType(FlowGraphType))
            cboGraphType.Items.Add(GraphTypeName(value))
        Next
        ' Raises SelectedIndexChanged, so the handler stores the type and calls RedrawGraph while
        ' the form is still being built.
        cboGraphType.SelectedIndex = CInt(_graphType)
        pnlOptions.Controls.Add(New Label With {.Text = Localisation.Translator.Translate("Graph:"), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)})
        pnlOptions.Controls.Add(cboGraphType)
    End Sub

    Public Property GraphType As FlowGraphType
        Get
            Return _graphType
        End Get
        Set(ByVal value As FlowGraphType)
            _graphType = value
            ' Only a different index raises SelectedIndexChanged, so setting the current type
            ' again does not redraw.
            If cboGraphType.SelectedIndex <> CInt(value) Then cboGraphType.SelectedIndex = CInt(value)
        End Set
    End Property

    Private Shared Function GraphTypeName(ByVal value As FlowGraphType) As String
        Select Case value
            Case FlowGraphType.Flow_InProfile : Return Localisation.Translator.Translate("IN profile")
            Case FlowGraphType.Flow_OutProfile : Return Localisation.Translator.Translate("OUT profile")
            Case FlowGraphType.Flow_EntryProfile : Return Localisation.Translator.Translate("Entry profile")
            Case FlowGraphType.Flow_GoProfile : Return Localisation.Translator.Translate("GO profile")
            Case FlowGraphType.Flow_GoProfileBlocked : Return Localisation.Translator.Translate("GO profile with blocking")
            Case FlowGraphType.Flow_Occupancy : Return Localisation.Translator.Translate("Occupancy")
            Case FlowGraphType.Flow_InProfileCell : Return Localisation.Translator.Translate("Cell flow profile")
            ' Flow_InProfile_Change, and any member added without its own case, fall through to
            ' here.
            Case Else : Return Localisation.Translator.Translate("IN profile change")
        End Select
    End Function

    Protected Overrides ReadOnly Property GraphName As String
        Get
            Return GraphTypeName(_graphType)
        End Get
    End Property

    Protected Overrides ReadOnly Property YAxisLabel As String
        Get
            ' Occupancy is always shown in PCU; the other profiles follow the flow-units setting,
            ' per hour or per step.
            If _graphType = FlowGraphType.Flow_Occupancy Then Return Localisation.Translator.Translate("Occupancy (PCU)")
            If App.Startup.AppState.settings.FlowGraphUnits = TRANSYT.Utilities.App_Options_TRANSYT.EnumFlowGraphUnits.FlowPerHour Then Return Localisation.Translator.Translate("Flow (PCU/hr)")
            Return Localisation.Translator.Translate("Flow (PCU/step)")
        End Get
    End Property

    Protected Overrides Function BuildGraph(ByVal network As SignalizedNetwork, ByVal graphObject As Object) As Graphing.XYGraphSeriesList
        ' The same units setting drives both this build and YAxisLabel, so the label and the
        ' values agree.
        Return App.Graphs.FlowGraphBuilder.BuildFlowGraph(TransytFile, network, _graphType, App.Startup.AppState.settings.FlowGraphUnits, 0, TimeSegment, graphObject, 0.5)
    End Function

    Private Sub cboGraphType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboGraphType.SelectedIndexChanged
        _graphType = CType(cboGraphType.SelectedIndex, FlowGraphType)
        RedrawGraph()
    End Sub

End Class
End Namespace
