Namespace ns32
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
    Friend WithEvents chkLinkPhase2 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox1 As ns135.XMLTextbox
    Friend WithEvents XmlCheckbox1 As ns135.XmlCheckboxField
    Friend WithEvents XmlTextbox2 As ns135.XMLTextbox
    Friend WithEvents lblNotSignalled As System.Windows.Forms.Label
    Friend WithEvents btnViewControllerStream As System.Windows.Forms.Button
    Friend WithEvents tblGeneral As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tblLinkGeneral2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkLinkHasRestrictedFlow As ns135.XmlCheckboxField
    Friend WithEvents txtLinkCellSaturationFlow As ns135.XMLTextbox
    Friend WithEvents txtLinkSaturationFlow As ns135.XMLTextbox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents tblLinkGeneral As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox29 As ns135.XMLTextbox
    Friend WithEvents txtLinkId As ns135.XMLTextbox
    Friend WithEvents txtLinkName As ns135.XMLTextbox
    Friend WithEvents txtLinkDescription As ns135.XMLTextbox
    Friend WithEvents XmlTextbox8 As ns135.XMLTextbox
    Friend WithEvents tabSide1 As System.Windows.Forms.TabPage
    Friend WithEvents tblSide1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents tabSide2 As System.Windows.Forms.TabPage
    Friend WithEvents tblConflicts As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnAddConflict As System.Windows.Forms.Button
    Friend WithEvents btnDelConflict As System.Windows.Forms.Button
    Friend WithEvents dgvConflicts As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents XmlTextbox4 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox3 As ns135.XMLTextbox
    Friend WithEvents tabResults2 As System.Windows.Forms.TabPage
    Friend WithEvents tabConnectors As System.Windows.Forms.TabPage
    Friend WithEvents tblConnectors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnAddConnector As System.Windows.Forms.Button
    Friend WithEvents btnDelConnector As System.Windows.Forms.Button
    Friend WithEvents dgvConnectors As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents tblSide2Results As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpSide2Results2 As System.Windows.Forms.GroupBox
    Friend WithEvents tblSide2Results2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox16 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox30 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox31 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox32 As ns135.XMLTextbox
    Friend WithEvents grpSide2Results1 As System.Windows.Forms.GroupBox
    Friend WithEvents tblSide2Results1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox33 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox35 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox37 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox38 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox39 As ns135.XMLTextbox
    Friend WithEvents tblSide2ResultsLinks As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lnkSide2FlowsAndSignals As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide2StopsAndDelays As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide2Advanced As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide2JourneyTimes As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide2QueuesAndBlocking As System.Windows.Forms.LinkLabel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlDropdown1 As ns135.XMLDropdown
    Friend WithEvents XmlDropdown3 As ns135.XMLDropdown
    Friend WithEvents XmlDropdown4 As ns135.XMLDropdown
    Friend WithEvents XmlTextbox9 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox10 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox11 As ns135.XMLTextbox
    Friend WithEvents tblSide1Modelling As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox14 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox12 As ns135.XMLTextbox
    Friend WithEvents XmlCheckbox2 As ns135.XmlCheckboxField
    Friend WithEvents XmlTextbox13 As ns135.XMLTextbox
    Friend WithEvents XmlCheckbox5 As ns135.XmlCheckboxField
    Friend WithEvents XmlTextbox5 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox6 As ns135.XMLTextbox
    Friend WithEvents XmlCheckbox6 As ns135.XmlCheckboxField
    Friend WithEvents XmlTextbox7 As ns135.XMLTextbox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlDropdown2 As ns135.XMLDropdown
    Friend WithEvents XmlDropdown5 As ns135.XMLDropdown
    Friend WithEvents XmlDropdown6 As ns135.XMLDropdown
    Friend WithEvents XmlTextbox40 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox41 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox42 As ns135.XMLTextbox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox43 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox44 As ns135.XMLTextbox
    Friend WithEvents XmlCheckbox3 As ns135.XmlCheckboxField
    Friend WithEvents XmlTextbox45 As ns135.XMLTextbox
    Friend WithEvents XmlCheckbox4 As ns135.XmlCheckboxField
    Friend WithEvents XmlTextbox46 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox47 As ns135.XMLTextbox
    Friend WithEvents XmlCheckbox7 As ns135.XmlCheckboxField
    Friend WithEvents XmlTextbox48 As ns135.XMLTextbox
    Friend WithEvents tblSide1Results As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpSide1Results2 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox15 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox17 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox18 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox19 As ns135.XMLTextbox
    Friend WithEvents grpSide1Results1 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox20 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox21 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox22 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox23 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox24 As ns135.XMLTextbox
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lnkSide1FlowsAndSignals As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide1StopsAndDelays As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide1Advanced As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide1JourneyTimes As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSide1QueuesAndBlocking As System.Windows.Forms.LinkLabel
    Friend WithEvents XmlTextBox95 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox25 As ns135.XMLTextbox
    Friend WithEvents XmlTextbox26 As ns135.XMLTextbox
    Friend WithEvents DataEditorDropdown2 As ns135.XMLDropdown

    Private _currentSelection As ActiveDataNavigation.ActiveElement

End Class
End Namespace
