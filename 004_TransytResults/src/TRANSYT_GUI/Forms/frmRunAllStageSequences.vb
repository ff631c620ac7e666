' Builds a results list, then RunAllSequences, which needs ActiveControllerStream set first,
' switches the stream's UseSequence through each stage sequence in turn. After each switch it runs
' the model in the caller's run mode and adds one row per sequence. The row holds either the
' network performance index or a failure text.
Imports Framework.DataFileNS
Imports Localisation

Namespace TRANSYT_GUI.Forms
''' <summary>
''' Runs the model once with each stage sequence of a controller stream in use, and lists the
''' network performance index each run gives. The stream's own sequence is put back afterwards.
''' </summary>
Partial Public Class frmRunAllStageSequences
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Public Property ActiveControllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, Nothing)
    End Sub

    Private Sub InitializeComponent()
        Me.lstResults = New System.Windows.Forms.ListView()
        Me.SuspendLayout()
        Me.lstResults.Columns.Add("Stage Sequence", 160)
        Me.lstResults.Columns.Add("Performance Index", 160)
        Me.lstResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstResults.FullRowSelect = True
        Me.lstResults.Name = "lstResults"
        Me.lstResults.View = System.Windows.Forms.View.Details
        Me.ClientSize = New System.Drawing.Size(360, 300)
        Me.Controls.Add(Me.lstResults)
        Me.Name = "frmRunAllStageSequences"
        Me.Text = "Run All Stage Sequences"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents lstResults As System.Windows.Forms.ListView

    Private ReadOnly Property dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return DirectCast(dataFile, TRANSYT.DataFileNS.DataFileTransyt)
        End Get
    End Property

    Public Sub RunAllSequences(ByVal runType As Animation.ModelRunner.RunMode)
        lstResults.Items.Clear()
        ' Read once before the loop, so every row reports the same time segment even if a run
        ' changes the current one.
        Dim timeSegment As Integer = dataFile.TimeSegmentManager.CurrentTimeSegment
        ' Kept so the loop, which overwrites UseSequence on every pass, can restore the user's
        ' choice afterwards.
        Dim sequenceInUse As String = ActiveControllerStream.UseSequence.Value

        For Each sequence As TRANSYTDataModel.TRANSYTData.StageSequence In ActiveControllerStream.StageSequences.StageSequences
            ActiveControllerStream.UseSequence.Value = sequence.UniqueID.Value
            Dim result As New System.Windows.Forms.ListViewItem(sequence.UniqueID.Value)
            If dataFile.Runner.Execute(True, runType, False) Then
                ' Two decimals, e.g. 123.456 is listed as "123.46".
                result.SubItems.Add(dataFileTransyt.TransytData.Network.NetworkResultss(timeSegment).Advanced.PerformanceIndex.Value.ToString("0.00"))
            Else
                result.SubItems.Add(Translator.Translate("Run failed"))
            End If
            lstResults.Items.Add(result)
        Next

        ActiveControllerStream.UseSequence.Value = sequenceInUse
        ' The refresh comes after the restore, so other views show the original sequence rather
        ' than the last one tried.
        dataFile.RaiseRefresh(True, Me)
    End Sub

End Class
End Namespace
