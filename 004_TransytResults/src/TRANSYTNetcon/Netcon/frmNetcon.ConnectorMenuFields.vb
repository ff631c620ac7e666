' Declares the ctxPedCrossingConnector context menu, its delete item, and a connector-view toggle
' menu item.
Namespace TRANSYTNetcon.Netcon
Partial Class frmNetcon
    Inherits Global.App.Interaction.FrmNetcon


    ''' <summary>
    ''' WithEvents lets methods bind to these controls' events through Handles clauses.
    ''' </summary>
    Public WithEvents ctxPedCrossingConnector As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuDeletePedCrossingConnector As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents cmdToggleConnectorView As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
