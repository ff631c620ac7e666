' Shows the green periods of one controller stream's phases as an editable grid. Unlike the matrix
' form, the columns come from a single GreenPeriod schema node and are set once in the
' constructor. OnRefreshData resolves the stream through the padlock, then swaps only the title
' and the item list before redrawing. A padlock state change reruns that refresh.
Imports Framework.DataFileNS
Imports ActiveDataNavigation
Imports App.Base
Imports App.Common
Imports App.FileLoading
Imports DataGridFiltering
Imports DataGridLayouts
Imports Localisation

Namespace TRANSYT_GUI.Forms
''' <summary>
''' The green periods of every phase of the selected controller stream, as an editable grid.
''' </summary>
Partial Public Class frmLinkTimingsGrid
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    Private _controllerStream As ActiveElement

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, Nothing)

        dgvTimings.Bind(dataFile, New FilteredGridItems(dataFile))
        dgvTimings.CurrentItemSet.Filter = FilterDefinition.ManualSelection
        dgvTimings.DefaultGridString = Translator.Translate("No Controller Stream selected.")
        ' The path starts with a wildcard and ends at the GreenPeriod node under each phase, so
        ' one set of columns serves every stream.
        Dim layout As New FieldLayout(dataFile, AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/ControllerStreams/ControllerStream/Phases/Phase/GreenPeriods/GreenPeriod"))
        layout.LoadDefaultFields()
        dgvTimings.SetDatagridFields(layout)
        dgvTimings.DisplayBreadcrumbDepth = 1
        Me.OnRefresh(True, Me)
    End Sub

    Private Sub InitializeComponent()
        Me.padlockControllerStream = New PadlockControls.PadlockControl()
        Me.dgvTimings = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.SuspendLayout()
        Me.padlockControllerStream.Dock = System.Windows.Forms.DockStyle.Top
        Me.padlockControllerStream.Name = "padlockControllerStream"
        Me.padlockControllerStream.Size = New System.Drawing.Size(600, 32)
        Me.dgvTimings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvTimings.Name = "dgvTimings"
        Me.ClientSize = New System.Drawing.Size(600, 420)
        Me.Controls.Add(Me.dgvTimings)
        Me.Controls.Add(Me.padlockControllerStream)
        Me.Controls.SetChildIndex(Me.dgvTimings, 0)
        Me.Name = "frmLinkTimingsGrid"
        Me.Text = "Link Timings"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents padlockControllerStream As PadlockControls.PadlockControl
    Friend WithEvents dgvTimings As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound

    Protected Overrides Sub OnRefreshData()
        _controllerStream = UtilityRegistry.UtilSelection.ResolveSelection(dataFile, _controllerStream, padlockControllerStream, New List(Of DataItemKind) From {DataItemKind.ControllerStream})

        ' With no stream, an empty list empties the grid. Both branches reach the single
        ' RefreshGrid below.
        If _controllerStream Is Nothing Then
            Me.Text = Translator.Translate("Link Timings - No Current Controller Stream")
            dgvTimings.CurrentItemSet.FilterItemsNodeList = New List(Of Core.IModelObject)
        Else
            Dim controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = DirectCast(_controllerStream.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
            Me.Text = String.Format(Translator.Translate("Link Timings - Controller Stream {0}"), controllerStream.Name.Value)
            dgvTimings.CurrentItemSet.FilterItemsNodeList = controllerStream.getGreenPeriodsObj()
        End If
        dgvTimings.RefreshGrid()
    End Sub

    ''' <summary>
    ''' Locking or unlocking can change which stream ResolveSelection returns, so the grid is
    ''' rebuilt.
    ''' </summary>
    Private Sub OnPadlockStateChanged() Handles padlockControllerStream.StateChanged
        OnRefreshData()
    End Sub

    ''' <summary>
    ''' Lets the base template read this form's padlock state.
    ''' </summary>
    Public Overrides ReadOnly Property PadLocked As Boolean
        Get
            Return padlockControllerStream.Locked
        End Get
    End Property

End Class
End Namespace
