' Lets the user build two lists from the data editor's active field, inputs and results, and run
' analyses on them. Each add button checks the active field through ActiveNumericField and wraps
' it as an XParameter or a ResultTarget. Each run button first checks through HaveInputsAndResults
' that the needed lists are not empty. It then passes the lists to the optimiser, the scatter
' sampler, the graph factory or the time graph builder. Optimise, Scatter and Graph run through
' RunWithWaitCursor, which refreshes both grids afterwards so changed values show.
Imports System.ComponentModel
Imports Framework.DataFileNS

Namespace OptimiserAnalysis
''' <summary>
''' The analyser: inputs (file values it varies over a range) and results (file values it reads
''' after each run, with targets), taken from the field active in the data editor. It optimises the
''' inputs towards the targets, samples random inputs, graphs the results against the first input,
''' and shows the results across the time segments. Every run is made on a copy of the file.
''' </summary>
Public Class frmAnalyser
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Binding lists let the grids bound to them by DataSource show adds and removes at once.
    ''' Changes to an item's own values are not pushed to the grid, which is why RunWithWaitCursor
    ''' refreshes the grids after a run.
    ''' </summary>
    Private ReadOnly _variables As New BindingList(Of XParameter)
    Private ReadOnly _targets As New BindingList(Of ResultTarget)

    Private WithEvents cmdAddVariable As Button
    Private WithEvents cmdAddTarget As Button
    Private WithEvents cmdRemove As Button
    Private WithEvents cmdOptimise As Button
    Private WithEvents cmdScatter As Button
    Private WithEvents cmdGraph As Button
    Private WithEvents cmdTimeGraph As Button
    Private WithEvents cmdTimeTable As Button
    Private grdVariables As DataGridView
    Private grdTargets As DataGridView
    Private nudAccuracy As NumericUpDown
    Private nudSamples As NumericUpDown
    Private chkWriteSamples As CheckBox
    Private chkFavourExtremes As CheckBox

    ''' <summary>
    ''' Builds no controls; only the constructor taking a file lays out the form.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(760, 520)
        SetTitle(Localisation.Translator.Translate("Analyser"))

        grdVariables = NewGrid(_variables)
        grdTargets = NewGrid(_targets)
        ' Horizontal orientation puts inputs in the top panel and results in the bottom one. In
        ' each panel the label is added after the grid, so it docks to the top first and the
        ' filled grid takes the space left.
        Dim grids As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        grids.Panel1.Controls.Add(grdVariables)
        grids.Panel1.Controls.Add(New Label With {.Text = Localisation.Translator.Translate("Inputs"), .Dock = DockStyle.Top})
        grids.Panel2.Controls.Add(grdTargets)
        grids.Panel2.Controls.Add(New Label With {.Text = Localisation.Translator.Translate("Results"), .Dock = DockStyle.Top})

        cmdAddVariable = NewButton("Add active field as input")
        cmdAddTarget = NewButton("Add active field as result")
        cmdRemove = NewButton("Remove")
        Dim editing As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        editing.Controls.AddRange(New System.Windows.Forms.Control() {cmdAddVariable, cmdAddTarget, cmdRemove})

        ' Both boxes take whole numbers from 1 to 7 and are passed as integers to the run methods:
        ' accuracy starts at 3 and samples at 1.
        nudAccuracy = New NumericUpDown With {.Minimum = 1, .Maximum = 7, .Value = 3, .Width = 40}
        nudSamples = New NumericUpDown With {.Minimum = 1, .Maximum = 7, .Value = 1, .Width = 40}
        chkWriteSamples = New CheckBox With {.Text = Localisation.Translator.Translate("Write samples to file"), .AutoSize = True}
        chkFavourExtremes = New CheckBox With {.Text = Localisation.Translator.Translate("Favour extremes"), .AutoSize = True}
        cmdOptimise = NewButton("Optimise")
        cmdScatter = NewButton("Scatter")
        cmdGraph = NewButton("Graph against first input")
        cmdTimeGraph = NewButton("Time graph")
        cmdTimeTable = NewButton("Time table")
        Dim running As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        running.Controls.AddRange(New System.Windows.Forms.Control() {New Label With {.Text = Localisation.Translator.Translate("Accuracy"), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}, nudAccuracy, cmdOptimise,
                                                 New Label With {.Text = Localisation.Translator.Translate("Samples"), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}, nudSamples, chkWriteSamples, chkFavourExtremes, cmdScatter,
                                                 cmdGraph, cmdTimeGraph, cmdTimeTable})

        ' The filled split container is added first so that it is docked last. The top and bottom
        ' button rows then claim their edges before it takes the remaining space.
        Me.Controls.Add(grids)
        Me.Controls.Add(editing)
        Me.Controls.Add(running)
    End Sub

    Public ReadOnly Property Variables As IList(Of XParameter)
        Get
            Return _variables
        End Get
    End Property

    Public ReadOnly Property Targets As IList(Of ResultTarget)
        Get
            Return _targets
        End Get
    End Property

    Private Shared Function NewGrid(ByVal source As Object) As DataGridView
        Return New DataGridView With {.Dock = DockStyle.Fill, .DataSource = source, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    End Function

    Private Shared Function NewButton(ByVal text As String) As Button
        Return New Button With {.Text = Localisation.Translator.Translate(text), .AutoSize = True}
    End Function

    ''' <summary>
    ''' The numeric field active in the data editor, or Nothing with a message.
    ''' </summary>
    Private Function ActiveNumericField() As Core.IXmlTextSerializable
        ' Only a DoubleField or an IntNode passes. No active field, or a field of any other kind,
        ' fails both type tests and shows the message.
        Dim field As Core.IDataItem = dataFile.SelectedItems.ActiveDataField
        If TypeOf field Is DataTypes.DoubleField OrElse TypeOf field Is DataTypes.IntNode Then Return field
        MsgBox(Localisation.Translator.Translate("Select a numeric field in the data editor first."), MsgBoxStyle.Information)
        Return Nothing
    End Function

    Private Sub cmdAddVariable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddVariable.Click
        Dim field As Core.IXmlTextSerializable = ActiveNumericField()
        ' Nothing stops the same field being added twice, and each copy is a separate row.
        If field IsNot Nothing Then _variables.Add(New XParameter(dataFile, field))
    End Sub

    Private Sub cmdAddTarget_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddTarget.Click
        Dim field As Core.IXmlTextSerializable = ActiveNumericField()
        If field IsNot Nothing Then _targets.Add(New ResultTarget(dataFile, field))
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemove.Click
        ' Input rows are removed only while the inputs grid holds the focus. Otherwise the current
        ' row of the results grid is removed, wherever the focus is. With no current row in either
        ' grid, nothing happens.
        If grdVariables.CurrentRow IsNot Nothing AndAlso grdVariables.ContainsFocus Then
            _variables.RemoveAt(grdVariables.CurrentRow.Index)
        ElseIf grdTargets.CurrentRow IsNot Nothing Then
            _targets.RemoveAt(grdTargets.CurrentRow.Index)
        End If
    End Sub

    ''' <summary>
    ''' Results are always required. The time graph and time table pass False because they use only
    ''' the results.
    ''' </summary>
    Private Function HaveInputsAndResults(ByVal needInputs As Boolean) As Boolean
        If (needInputs AndAlso _variables.Count = 0) OrElse _targets.Count = 0 Then
            MsgBox(Localisation.Translator.Translate("Add the inputs and results to analyse first."), MsgBoxStyle.Information)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The action runs on the UI thread, so the form does not respond until it returns. Finally
    ''' restores the cursor and refreshes the grids even when the action throws, and the exception
    ''' still propagates.
    ''' </summary>
    Private Sub RunWithWaitCursor(ByVal action As Action)
        Me.Cursor = Cursors.WaitCursor
        Try
            action()
        Finally
            Me.Cursor = Cursors.Default
            grdVariables.Refresh()
            grdTargets.Refresh()
        End Try
    End Sub

    Private Sub cmdOptimise_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOptimise.Click
        If Not HaveInputsAndResults(True) Then Return
        ' The accuracy box value is converted to an integer as the run is started.
        RunWithWaitCursor(Sub() Optimiser.RunOptimisation(dataFile, _variables, _targets, CInt(nudAccuracy.Value), Nothing))
    End Sub

    Private Sub cmdScatter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdScatter.Click
        If Not HaveInputsAndResults(True) Then Return
        RunWithWaitCursor(Sub() ScatterSampler.RunScatter(dataFile, _variables, _targets, CInt(nudSamples.Value), chkWriteSamples.Checked, chkFavourExtremes.Checked, Nothing))
    End Sub

    Private Sub cmdGraph_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdGraph.Click
        If Not HaveInputsAndResults(True) Then Return
        ' The window is loaded before the graph is built, so its ClientSize can size the graph.
        ' Only the first input is swept; any other inputs are not used by this graph. The progress
        ' reporter has no outer runner, so its reports are dropped.
        Dim graphWindow As OptimiserAnalysis.frmGraph = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(dataFile, GetType(OptimiserAnalysis.frmGraph), True, True, True), OptimiserAnalysis.frmGraph)
        RunWithWaitCursor(Sub() graphWindow.ShowGraph(Graphing.GraphFactory.CreateGraph(New ProgressReporting.ProgressReporter(Nothing, 1), graphWindow.ClientSize, dataFile, _variables(0), _targets.ToList(), Graphing.Choice.Line)))
    End Sub

    Private Sub cmdTimeGraph_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTimeGraph.Click
        If Not HaveInputsAndResults(False) Then Return
        ' Not wrapped in the wait cursor, so the grids are not refreshed afterwards.
        TimeGraphBuilder.BuildTimeGraph(dataFile, Graphing.Choice.Bar, _targets.ToList(), False)
    End Sub

    Private Sub cmdTimeTable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTimeTable.Click
        If Not HaveInputsAndResults(False) Then Return
        ' A graph type other than bars or lines gives the table.
        TimeGraphBuilder.BuildTimeGraph(dataFile, Nothing, _targets.ToList(), False)
    End Sub

End Class
End Namespace
