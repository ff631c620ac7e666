Namespace TRANSYTNetcon.Netcon
Partial Class frmNetconOptions
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Friend WithEvents cmdExportBkGnd As System.Windows.Forms.Button
    Friend WithEvents TabControlJunk As System.Windows.Forms.TabControl
    Friend WithEvents tbArmGeneral As System.Windows.Forms.TabPage
    Friend WithEvents chkArmShowArrows As System.Windows.Forms.CheckBox
    Friend WithEvents chkArmShowID As System.Windows.Forms.CheckBox
    Friend WithEvents sldArmArrowSize As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents sldArmIDSize As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents clrArmPedArrow As FrameworkGui.Controls.AdvancedColour
    Friend WithEvents clrArmID As FrameworkGui.Controls.AdvancedColour
    Friend WithEvents clrArmFlowConeColour As FrameworkGui.Controls.AdvancedColour
    Friend WithEvents chkArmShowName As System.Windows.Forms.CheckBox
    Friend WithEvents ctxFieldSelector As System.Windows.Forms.ContextMenuStrip
    Private WithEvents cmdDropLinkTextAXpath As System.Windows.Forms.Button
    Private WithEvents cmdDropLinkTextDXpath As System.Windows.Forms.Button
    Private WithEvents cmdDropLinkTextBXpath As System.Windows.Forms.Button
    Private WithEvents cmdDropLinkTextCXpath As System.Windows.Forms.Button
    Private WithEvents cmdDropLinkTextEXpath As System.Windows.Forms.Button
    Private WithEvents cmdDropArmTextEXpath As System.Windows.Forms.Button
    Private WithEvents cmdDropArmTextCXpath As System.Windows.Forms.Button
    Private WithEvents cmdDropArmTextBXpath As System.Windows.Forms.Button
    Private WithEvents cmdDropArmTextAXpath As System.Windows.Forms.Button
    Friend WithEvents cmdTextSetAdd As System.Windows.Forms.LinkLabel
    Friend WithEvents cmbTextSet As System.Windows.Forms.ComboBox
    Friend WithEvents tabTextSets As System.Windows.Forms.TabControl
    Friend WithEvents tabLinkTexts As System.Windows.Forms.TabPage
    Friend WithEvents tabArmTexts As System.Windows.Forms.TabPage
    Friend WithEvents grpTextSet As System.Windows.Forms.GroupBox
    Friend WithEvents tbModels As System.Windows.Forms.TabPage
    Friend WithEvents listModels As System.Windows.Forms.ListBox
    Friend WithEvents cmdRemModel As System.Windows.Forms.Button
    Friend WithEvents cmdAddModel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents clrArmArrow As FrameworkGui.Controls.AdvancedColour
    Friend WithEvents chk3DLinkB As System.Windows.Forms.CheckBox
    Friend WithEvents chk3DLinkE As System.Windows.Forms.CheckBox
    Friend WithEvents chk3DLinkC As System.Windows.Forms.CheckBox
    Friend WithEvents chk3DLinkA As System.Windows.Forms.CheckBox
    Friend WithEvents chk3DLinkD As System.Windows.Forms.CheckBox
    Friend WithEvents chk3DStreamC As System.Windows.Forms.CheckBox
    Friend WithEvents chk3DStreamA As System.Windows.Forms.CheckBox
    Friend WithEvents chk3DStreamB As System.Windows.Forms.CheckBox
    Friend WithEvents chk3DStreamE As System.Windows.Forms.CheckBox
    Friend WithEvents grpLinkTextConnector As GroupBox
    Friend WithEvents FlowLayoutPanel2 As FlowLayoutPanel
    Friend WithEvents cmdLinkTextConnectorXpath As Button
    Private WithEvents cmdDropLinkTextConnectorXpath As Button
    Friend WithEvents strLinkTextConnectorName As TextBox
    Friend WithEvents chkLinkTextConnectorEnabled As CheckBox
    Friend WithEvents chkLinkTextConnectorUnits As CheckBox
    Friend WithEvents grpArmTextConnector As GroupBox
    Friend WithEvents FlowLayoutPanel3 As FlowLayoutPanel
    Friend WithEvents cmdArmTextConnectorXpath As Button
    Private WithEvents cmdDropArmTextConnectorXpath As Button
    Friend WithEvents strArmTextConnectorName As TextBox
    Friend WithEvents chkArmTextConnectorEnabled As CheckBox
End Class
End Namespace
