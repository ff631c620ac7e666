Option Strict Off
Option Explicit On
Imports System
Imports System.Xml.Serialization
Imports DateTime = System.DateTime
Imports Type = System.Type

Namespace TRANSYTNetcon.Netcon
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmNetconOptions
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Also Nothing until assigned, like every other reference field here.
    ''' </summary>
    Private _appearanceState As AppearanceState
    Private _linkAppearanceState As BackgroundListItem
    ''' <summary>
    ''' Shared, so one value serves every instance of this window and outlives any single window for
    ''' the life of the application domain. It is Nothing until first assigned, so every reader has
    ''' to allow for that.
    ''' </summary>
    Private Shared _cachedPath As String
    Private _applyHandler As ApplyHandler

    Private _components As System.ComponentModel.IContainer
    Friend WithEvents sldLinkQueueWidth As ns134.AdvancedSlider
    Friend WithEvents tbLinkTextSize As System.Windows.Forms.TabPage
    Friend WithEvents cmdDefaultsTEXTSIZES As System.Windows.Forms.Button
    Friend WithEvents GroupBox14 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Text sizes are held per slot, with separate sliders for arm texts, link texts and connector
    ''' texts, so changing one slot's size leaves the others unchanged.
    ''' </summary>
    Friend WithEvents sldArmTextSizeB As ns134.AdvancedSlider
    Friend WithEvents sldArmTextSizeE As ns134.AdvancedSlider
    Friend WithEvents sldArmTextSizeC As ns134.AdvancedSlider
    Friend WithEvents sldArmTextSizeA As ns134.AdvancedSlider
    Friend WithEvents sldConnectorTextSize As ns134.AdvancedSlider
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents sldLinkTextSizeA As ns134.AdvancedSlider
    Friend WithEvents sldLinkTextSizeB As ns134.AdvancedSlider
    Friend WithEvents sldLinkTextSizeD As ns134.AdvancedSlider
    Friend WithEvents sldLinkTextSizeC As ns134.AdvancedSlider
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents sldLinkTextSizeE As ns134.AdvancedSlider
    Friend WithEvents cmdRemAllBkGnd As System.Windows.Forms.Button
    Friend WithEvents GroupBox18 As System.Windows.Forms.GroupBox
    Friend WithEvents sldSelectionHighlightAlpha As ns134.AdvancedSlider
    Friend WithEvents chkScaleBackgroundWithDiagram As System.Windows.Forms.CheckBox
    Friend WithEvents chkScale3DModelsWithDiagram As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Boolean fields start as False, so a newly built window counts as not set up until code sets
    ''' this flag.
    ''' </summary>
    Private _isInitialized As Boolean
    ''' <summary>
    ''' Reference fields start as Nothing, so any member that reads the diagram data before it is
    ''' assigned gets Nothing, not an empty object.
    ''' </summary>
    Private _diagramData As DiagramRendering.NetconDataBase

End Class
End Namespace
