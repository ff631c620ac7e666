Namespace TRANSYT_GUI.Forms.DataEntry
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Partial Class frmPedestrianData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents tabControlMain As FrameworkGui.Controls.HideableTabControl
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents padlockCrossing As PadlockControls.PadlockControl
    Friend WithEvents lblNoLinks As System.Windows.Forms.Label
    Friend WithEvents tabConflicts As System.Windows.Forms.TabPage
    Friend WithEvents lstCrossings As FrameworkGui.Controls.XNodeList
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents lblNotGiveWay2 As System.Windows.Forms.Label
    Friend WithEvents tabResults1 As System.Windows.Forms.TabPage
    Friend WithEvents tabSignals As System.Windows.Forms.TabPage
    Friend WithEvents tblSignals As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents tblGeneralSignals As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkLinkPhase2 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox1 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlCheckbox1 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlTextbox2 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents lblNotSignalled As System.Windows.Forms.Label
    Friend WithEvents btnViewControllerStream As System.Windows.Forms.Button
    Friend WithEvents tblGeneral As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tblLinkGeneral2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkLinkHasRestrictedFlow As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents txtLinkCellSaturationFlow As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents txtLinkSaturationFlow As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents tblLinkGeneral As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox29 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents txtLinkId As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents txtLinkName As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents txtLinkDescription As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox8 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents tabSide1 As System.Windows.Forms.TabPage
    Friend WithEvents tblSide1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents tabSide2 As System.Windows.Forms.TabPage
    Friend WithEvents tblConflicts As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnAddConflict As System.Windows.Forms.Button
    Friend WithEvents btnDelConflict As System.Windows.Forms.Button
    Friend WithEvents dgvConflicts As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents XmlTextbox4 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox3 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents tabResults2 As System.Windows.Forms.TabPage
    Friend WithEvents tabConnectors As System.Windows.Forms.TabPage
    Friend WithEvents tblConnectors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnAddConnector As System.Windows.Forms.Button
    Friend WithEvents btnDelConnector As System.Windows.Forms.Button
    Friend WithEvents dgvConnectors As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents tblSide2Results As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpSide2Results2 As System.Windows.Forms.GroupBox
    Friend WithEvents tblSide2Results2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox16 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox30 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox31 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox32 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents grpSide2Results1 As System.Windows.Forms.GroupBox
    Friend WithEvents tblSide2Results1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox33 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox35 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox37 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox38 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox39 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents tblSide2ResultsLinks As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lnkSide2FlowsAndSignals As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide2StopsAndDelays As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide2Advanced As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide2JourneyTimes As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide2QueuesAndBlocking As System.Windows.Forms.LinkLabel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlDropdown1 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents XmlDropdown3 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents XmlDropdown4 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents XmlTextbox9 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox10 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox11 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents tblSide1Modelling As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox14 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox12 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlCheckbox2 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlTextbox13 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlCheckbox5 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlTextbox5 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox6 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlCheckbox6 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlTextbox7 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlDropdown2 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents XmlDropdown5 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents XmlDropdown6 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents XmlTextbox40 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox41 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox42 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox43 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox44 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlCheckbox3 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlTextbox45 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlCheckbox4 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlTextbox46 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox47 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlCheckbox7 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlTextbox48 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents tblSide1Results As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpSide1Results2 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox15 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox17 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox18 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox19 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents grpSide1Results1 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox20 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox21 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox22 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox23 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox24 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lnkSide1FlowsAndSignals As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide1StopsAndDelays As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide1Advanced As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide1JourneyTimes As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide1QueuesAndBlocking As System.Windows.Forms.LinkLabel
    Friend WithEvents XmlTextBox95 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox25 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox26 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents DataEditorDropdown2 As FrameworkGui.Controls.XmlFields.XMLDropdown

    Private _currentSelection As ActiveDataNavigation.ActiveElement

End Class
End Namespace
