Namespace TRANSYT_GUI.Forms.ODMatrixData
Partial Class frmODMatrixData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    Friend WithEvents padlockODMatrix As PadlockControls.PadlockControl
    Friend WithEvents lblNothingSelected As System.Windows.Forms.Label
    Friend WithEvents lblAutoGenerate As Label
    Friend WithEvents tooltip As ToolTip
    Friend WithEvents chkAutoCalculate As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents lblNotAutoGenerate As Label
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents TabFlows As FrameworkGui.Controls.HideableTabControl
    Friend WithEvents tabInput As TabPage
    Friend WithEvents tabControlFlows As TabControl
    Friend WithEvents tabFlowsCars As TabPage
    Friend WithEvents tabFlowsBuses As TabPage
    Friend WithEvents tabFlowsTrams As TabPage
    Friend WithEvents iconDemandSet As PictureBox
    Friend WithEvents dmFlowEntry As App.MatrixView.Matrix_Control
    Friend WithEvents tabOutput As TabPage
    Friend WithEvents dmFlowResultant As App.MatrixView.Matrix_Control
    Friend WithEvents tabJourneyTime As TabPage
    Friend WithEvents tabControlJourneyTime As TabControl
    Friend WithEvents tabJourneyTimeAll As TabPage
    Friend WithEvents tabJourneyTimeCars As TabPage
    Friend WithEvents tabJourneyTimeBuses As TabPage
    Friend WithEvents tabJourneyTimeTrams As TabPage
    Friend WithEvents dmJourneyTime As App.MatrixView.Matrix_Control
    Friend WithEvents tabLocations As TabPage
    Friend WithEvents dgvLocations As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents tabPaths As TabPage
    Friend WithEvents tabControlPaths As TabControl
    Friend WithEvents tabPathsAll As TabPage
    Friend WithEvents tabPathsCars As TabPage
    Friend WithEvents tabPathsBuses As TabPage
    Friend WithEvents tabPathsTrams As TabPage
    Friend WithEvents dgvPaths As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents tabGeneral As TabPage
    Friend WithEvents txtOdmatrixID As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents chkAllowLoopOnTrafficNodes As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents chkAllowLoopOnArms As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents chkAllowPathsPastExit As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents grpGeneral As GroupBox
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents lblNoODMatrix As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents cmdCalculatePaths As Button
    Friend WithEvents cmdAllocateFlows As Button
    Friend WithEvents cmdResetFlows As Button
    Friend WithEvents cmdClearPaths As Button
    Friend WithEvents TrackBar1 As TrackBar
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents cboAllocationMode As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents lstOdmatrix As FrameworkGui.Controls.XNodeList
    Friend WithEvents XmlTextbox1 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents lblDestination As Label
    Friend WithEvents lblSource As Label
    Friend WithEvents drpDestination As ComboBox
    Friend WithEvents drpSource As ComboBox
    Friend WithEvents tabFlowsPed As TabPage
    Friend WithEvents tabJourneyTimePeds As TabPage
    Friend WithEvents tabPathsPeds As TabPage
    Friend WithEvents Label1 As Label
    Friend WithEvents chkLimitPathsByLength As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents txtPathLengthLimitMultiplier As FrameworkGui.Controls.XmlFields.XMLTextbox
End Class
End Namespace
