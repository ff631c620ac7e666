' Declares the options form's private state fields and its WithEvents control fields: text-size
' and queue-width sliders, background and selection-highlight controls, and scaling checkboxes.
' With Option Strict Off, implicit narrowing conversions and late binding compile in this file.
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
    ''' These instance fields belong to each form object, unlike the Shared path below.
    ''' </summary>
    Private _appearanceState As AppearanceState
    Private _linkAppearanceState As BackgroundListItem
    ''' <summary>
    ''' Because it is Shared, one value is held for every instance of the form, not one per open
    ''' window.
    ''' </summary>
    Private Shared _cachedPath As String
    Private _applyHandler As ApplyHandler

    ''' <summary>
    ''' This container field follows the designer pattern and stays Nothing until something assigns
    ''' it.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents rebinds any Handles-clause handlers automatically whenever a new control object
    ''' is assigned to the field.
    ''' </summary>
    Friend WithEvents sldLinkQueueWidth As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents tbLinkTextSize As System.Windows.Forms.TabPage
    Friend WithEvents cmdDefaultsTEXTSIZES As System.Windows.Forms.Button
    Friend WithEvents GroupBox14 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents sldArmTextSizeB As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents sldArmTextSizeE As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents sldArmTextSizeC As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents sldArmTextSizeA As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents sldConnectorTextSize As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents sldLinkTextSizeA As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents sldLinkTextSizeB As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents sldLinkTextSizeD As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents sldLinkTextSizeC As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents sldLinkTextSizeE As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents cmdRemAllBkGnd As System.Windows.Forms.Button
    Friend WithEvents GroupBox18 As System.Windows.Forms.GroupBox
    Friend WithEvents sldSelectionHighlightAlpha As FrameworkGui.Controls.AdvancedSlider
    Friend WithEvents chkScaleBackgroundWithDiagram As System.Windows.Forms.CheckBox
    Friend WithEvents chkScale3DModelsWithDiagram As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' This Boolean starts as False in each new form instance.
    ''' </summary>
    Private _isInitialized As Boolean
    Private _diagramData As DiagramRendering.NetconDataBase

End Class
End Namespace
