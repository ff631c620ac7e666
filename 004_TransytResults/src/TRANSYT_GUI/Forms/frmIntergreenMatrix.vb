' Shows one controller stream's intergreen elements, or after ShowInterstageMatrix its interstage
' elements, as an editable grid. The constructor binds the grid to a manually filtered item set
' and runs a first refresh. OnRefreshData resolves the stream through the padlock and picks the
' elements and their schema by _showInterstage. It then rebuilds the field layout from that
' schema, hands over the items and redraws the grid. A padlock state change and
' ShowInterstageMatrix both rerun OnRefreshData, and PadLocked reports the padlock's lock state.
Imports Framework.DataFileNS
Imports ActiveDataNavigation
Imports App.Base
Imports App.FileLoading
Imports DataGridFiltering
Imports DataGridLayouts
Imports Localisation

Namespace TRANSYT_GUI.Forms
''' <summary>
''' The intergreen matrix of the selected controller stream (its phase-to-phase intergreens), or
''' after ShowInterstageMatrix its stage-to-stage interstages, as an editable grid.
''' </summary>
Partial Public Class frmIntergreenMatrix
    Inherits frmCommonTemplate

    ''' <summary>
    ''' Last resolved stream. It is passed back into ResolveSelection on every refresh and is
    ''' Nothing when no stream is resolved.
    ''' </summary>
    Private _controllerStream As ActiveElement
    ''' <summary>
    ''' Only ShowInterstageMatrix sets this, and nothing here resets it, so once switched the form
    ''' keeps showing interstages.
    ''' </summary>
    Private _showInterstage As Boolean = False

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, Nothing)

        dgvMatrix.Bind(dataFile, New FilteredGridItems(dataFile))
        ' With manual selection, the rows shown come from FilterItemsNodeList, which OnRefreshData
        ' assigns.
        dgvMatrix.CurrentItemSet.Filter = FilterDefinition.ManualSelection
        dgvMatrix.DefaultGridString = Translator.Translate("No Controller Stream selected.")
        Me.OnRefresh(True, Me)
    End Sub

    Private Sub InitializeComponent()
        Me.padlockControllerStream = New PadlockControls.PadlockControl()
        Me.dgvMatrix = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.SuspendLayout()
        Me.padlockControllerStream.Dock = System.Windows.Forms.DockStyle.Top
        Me.padlockControllerStream.Name = "padlockControllerStream"
        Me.padlockControllerStream.Size = New System.Drawing.Size(600, 32)
        Me.dgvMatrix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMatrix.Name = "dgvMatrix"
        Me.ClientSize = New System.Drawing.Size(600, 420)
        Me.Controls.Add(Me.dgvMatrix)
        Me.Controls.Add(Me.padlockControllerStream)
        Me.Controls.SetChildIndex(Me.dgvMatrix, 0)
        Me.Name = "frmIntergreenMatrix"
        Me.Text = "Intergreen Matrix"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents padlockControllerStream As PadlockControls.PadlockControl
    Friend WithEvents dgvMatrix As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound

    ''' <summary>
    ''' Switches the grid to the interstage matrix of the controller stream.
    ''' </summary>
    Public Sub ShowInterstageMatrix()
        _showInterstage = True
        OnRefreshData()
    End Sub

    Protected Overrides Sub OnRefreshData()
        _controllerStream = UtilityRegistry.UtilSelection.ResolveSelection(dataFile, _controllerStream, padlockControllerStream, New List(Of DataItemKind) From {DataItemKind.ControllerStream})

        ' An empty list empties the grid, so rows from a previously shown stream do not linger.
        If _controllerStream Is Nothing Then
            Me.Text = Translator.Translate("Intergreen Matrix - No Current Controller Stream")
            dgvMatrix.CurrentItemSet.FilterItemsNodeList = New List(Of Core.IModelObject)
            dgvMatrix.RefreshGrid()
            Return
        End If

        Dim controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = DirectCast(_controllerStream.DataNode, TRANSYTDataModel.TRANSYTData.ControllerStream)
        Dim items As IEnumerable(Of Core.IModelObject)
        Dim schema As SchemaModel.SchemaElement
        If _showInterstage Then
            Me.Text = String.Format(Translator.Translate("Interstage Matrix - Controller Stream {0}"), controllerStream.Name.Value)
            items = controllerStream.InterstageMatrix.ISelements
            schema = controllerStream.InterstageMatrix.ISelements.Schema
        Else
            Me.Text = String.Format(Translator.Translate("Intergreen Matrix - Controller Stream {0}"), controllerStream.Name.Value)
            items = controllerStream.IntergreenMatrix.IGelements
            schema = controllerStream.IntergreenMatrix.IGelements.Schema
        End If

        ' The layout is rebuilt on every refresh because the schema depends on which matrix is
        ' shown.
        Dim layout As New FieldLayout(dataFile, schema)
        layout.LoadDefaultFields()
        dgvMatrix.SetDatagridFields(layout)
        dgvMatrix.CurrentItemSet.FilterItemsNodeList = items
        dgvMatrix.RefreshGrid()
    End Sub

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
