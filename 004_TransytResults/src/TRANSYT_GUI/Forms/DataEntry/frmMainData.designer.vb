Namespace TRANSYT_GUI.Forms.DataEntry
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmMainData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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

    Friend WithEvents tabResults As TabPage
    Friend WithEvents tabcontrolResults As FrameworkGui.Controls.HideableTabControl
    Friend WithEvents tabResultsSummary As TabPage
    Friend WithEvents TableLayoutPanel10 As TableLayoutPanel
    Friend WithEvents grpResults2 As GroupBox
    Friend WithEvents tblResults2 As TableLayoutPanel
    Friend WithEvents XmlTextbox12 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox19 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox20 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox21 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox25 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox23 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents grpResults1 As GroupBox
    Friend WithEvents tblResults1 As TableLayoutPanel
    Friend WithEvents XmlCheckbox5 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlTextbox22 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox24 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox26 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox27 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox28 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents tabResultsVeh As TabPage
    Friend WithEvents TableLayoutPanel7 As TableLayoutPanel
    Friend WithEvents grpVehicleSummaryResults2 As GroupBox
    Friend WithEvents TableLayoutPanel8 As TableLayoutPanel
    Friend WithEvents XmlTextbox5 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox4 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox6 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox7 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox8 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox11 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents grpVehicleSummaryResults1 As GroupBox
    Friend WithEvents TableLayoutPanel9 As TableLayoutPanel
    Friend WithEvents XmlTextbox13 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox14 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox17 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox18 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox29 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox30 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents tabResultsPed As TabPage
    Friend WithEvents tblSide1Results As TableLayoutPanel
    Friend WithEvents grpPedestrianSummaryResults2 As GroupBox
    Friend WithEvents TableLayoutPanel13 As TableLayoutPanel
    Friend WithEvents XmlTextbox55 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox56 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox57 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox58 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents grpPedestrianSummaryResults1 As GroupBox
    Friend WithEvents TableLayoutPanel14 As TableLayoutPanel
    Friend WithEvents XmlTextbox59 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox60 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox61 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox62 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox63 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents tabDemandSets As TabPage
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents btnDeleteDemandSet As Button
    Friend WithEvents dgvDemandSets As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents btnCreateDemandSet As Button
    Friend WithEvents tabAnalysisSets As TabPage
    Friend WithEvents tblLanes As TableLayoutPanel
    Friend WithEvents btnDeleteAnalysisSet As Button
    Friend WithEvents dgvAnalysisSets As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents btnCreateAnalysisSet As Button
    Friend WithEvents tabMain As TabPage
    Friend WithEvents tblMain As TableLayoutPanel
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents tblMainTrafficModel As TableLayoutPanel
    Friend WithEvents XmlTextbox3 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmLTextbox1228 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmLDropdown322 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents tblMainOptimisation As TableLayoutPanel
    Friend WithEvents XmLCheckbox2213 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlCheckbox1 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmLDropdown1321 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents lnkAdvancedOptimisation As LinkLabel
    Friend WithEvents GroupBox18 As GroupBox
    Friend WithEvents lnkSignalsAdvanced As LinkLabel
    Friend WithEvents tblSignalsOptions As TableLayoutPanel
    Friend WithEvents XmlTextbox15 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox16 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents tblMainGeneral As TableLayoutPanel
    Friend WithEvents XmLTextbox3321 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmLTextbox11321 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmLTextbox1232 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmLTextbox132 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents pnlTitle As Panel
    Friend WithEvents lnkFileDescription As LinkLabel
    Friend WithEvents DataEditorTextbox1 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmLCheckbox2214 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents DataEditorDropdown1 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents lnkDispersion As LinkLabel
    Friend WithEvents lnkTrafficAdvanced As LinkLabel
    Friend WithEvents chkUseChileanPDM As FrameworkGui.Controls.XmlFields.XmlCheckboxField

#Region " Member Variables "

#End Region

End Class
End Namespace
