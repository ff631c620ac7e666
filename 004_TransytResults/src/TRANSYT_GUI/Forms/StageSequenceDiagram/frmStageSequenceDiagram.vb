' Shows the stage sequence of one controller stream in a sequence diagram control. Construction
' gives the diagram the data file. The inherited refresh then calls OnRefreshData, which resolves
' the stream through the padlock and builds a signal controller model for it. It applies the
' stream's chosen sequence, or else its first, and loads that model into the diagram. A padlock
' change reruns OnRefreshData directly.
Imports Framework.DataFileNS
Imports ActiveDataNavigation
Imports App.Base
Imports App.FileLoading
Imports Localisation

Namespace TRANSYT_GUI.Forms.StageSequenceDiagram
''' <summary>
''' The stage sequence of the selected controller stream (the sequence it uses, else its first),
''' drawn as one box per stage with the controller's links, streams and crossings in each.
''' </summary>
Partial Public Class frmStageSequenceDiagram
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    ''' <summary>
    ''' The stream resolved last time; it goes back into the next lookup so that a locked padlock
    ''' can keep it.
    ''' </summary>
    Private _controllerStream As ActiveElement

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, Nothing)
        diagram.ApplyDataFile(dataFile)
        Me.OnRefresh(True, Me)
    End Sub

    Private Sub InitializeComponent()
        Me.padlockControllerStream = New PadlockControls.PadlockControl()
        Me.diagram = New LaneSimulationUi.SignalControllerSequenceDiagram()
        Me.SuspendLayout()
        Me.padlockControllerStream.Dock = System.Windows.Forms.DockStyle.Top
        Me.padlockControllerStream.Name = "padlockControllerStream"
        Me.padlockControllerStream.Size = New System.Drawing.Size(700, 32)
        Me.diagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.diagram.Name = "diagram"
        Me.ClientSize = New System.Drawing.Size(700, 300)
        Me.Controls.Add(Me.diagram)
        Me.Controls.Add(Me.padlockControllerStream)
        Me.Controls.SetChildIndex(Me.diagram, 0)
        Me.Name = "frmStageSequenceDiagram"
        Me.Text = "Stage Sequence Diagram"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents padlockControllerStream As PadlockControls.PadlockControl
    Friend WithEvents diagram As LaneSimulationUi.SignalControllerSequenceDiagram

    Protected Overrides Sub OnRefreshData()
        _controllerStream = UtilityRegistry.UtilSelection.ResolveSelection(dataFile, _controllerStream, padlockControllerStream, New List(Of DataItemKind) From {DataItemKind.ControllerStream})

        If _controllerStream Is Nothing Then
            Me.Text = Translator.Translate("Stage Sequence Diagram - No Current Controller Stream")
            ' The diagram is given Nothing rather than being left with the previous stream's plan.
            diagram.LoadControllerPlan(Nothing)
            Return
        End If

        Dim controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = DirectCast(_controllerStream.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
        Me.Text = String.Format(Translator.Translate("Stage Sequence Diagram - Controller Stream {0}"), controllerStream.Name.Value)
        Dim plan As New SignalModel.SignalControllerModel(dataFile, controllerStream)
        If controllerStream.UseSequenceObj IsNot Nothing Then
            plan.ApplyStageSequence(controllerStream.UseSequenceObj)
        Else
            plan.ApplyFirstStageSequence()
        End If
        diagram.LoadControllerPlan(plan)
    End Sub

    ''' <summary>
    ''' Calls OnRefreshData alone, so the base refresh's field binding and SetupAfterLoad do not run
    ''' on a padlock change.
    ''' </summary>
    Private Sub OnPadlockStateChanged() Handles padlockControllerStream.StateChanged
        OnRefreshData()
    End Sub

    Public Overrides ReadOnly Property PadLocked As Boolean
        Get
            Return padlockControllerStream.Locked
        End Get
    End Property

End Class
End Namespace
