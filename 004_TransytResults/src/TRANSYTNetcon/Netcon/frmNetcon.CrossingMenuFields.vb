' Declares, within the partial frmNetcon form, the fields for two pedestrian crossing context
' menus: one for a whole crossing, with copy, delete, add, segment, straighten and properties
' items grouped by separators, and one for a crossing node.
Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetcon
    Inherits App.Interaction.FrmNetcon

    Public WithEvents ToolStripSeparator42 As ToolStripSeparator
    '$AI Add Pedestrian Crossing $AI
    Public WithEvents ctxPedCrossing As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuCopyPedCrossing As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDeletePedCrossing As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator62 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuAddnewPedCrossing As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAddNewPedCrossingSegment As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDeletePedCrossingSegment As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuStraightedPedCrossing As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator64 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripSeparator65 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPedCrossingProperties As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A separate menu from ctxPedCrossing. Its only item declared here is
    ''' mnuDeletePedCrossingBendHandle.
    ''' </summary>
    Public WithEvents ctxPedCrossingNode As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuDeletePedCrossingBendHandle As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
