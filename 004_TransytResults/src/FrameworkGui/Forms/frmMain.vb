' Declares part of the main application form: menu items for demand sets plus run and debug
' entries, and the form-level state it reacts to. That state is the open data file, its undo
' manager, a selection navigator, and the licence, update and status managers. Most of these
' fields are WithEvents, so their events can be handled on this class.
Imports Microsoft.ApplicationInsights
Imports Microsoft.VisualBasic.ApplicationServices
Imports ActiveDataNavigation
Imports App.FileLoading
Imports App.FileManagement
Imports App.WindowLayouts
Imports Framework.DataFileNS
Imports Licensing
Imports MdiLayout
Imports NewsUpdates
Imports FrameworkGui.Controls
Imports UndoManagement

Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents mnuDeleteDemandSet As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator26 As ToolStripSeparator
    Friend WithEvents mnuPropertiesDemandSet As ToolStripMenuItem
    Friend WithEvents mnuRunHIDDEN As ToolStripMenuItem
    Friend WithEvents mnuDebugListFilesWithErrors As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator

#Region "DECLARATIONS"

	Private WithEvents _updateInfo As UpdateInfo

	Private WithEvents _currentFileManager As OpenFileManager
	''' <summary>
	''' Unlike the neighbouring fields, this one is not WithEvents, so no Handles clause can bind to
	''' its events.
	''' </summary>
	Private _mdiClientBinder As MdiFormSnapper

	''' <summary>
	''' Because this is WithEvents, assigning a different DataFile detaches Handles-clause handlers
	''' from the previous file and attaches them to the new one.
	''' </summary>
	Private WithEvents _currentFile As DataFile
	Private WithEvents _undoManager As NetworkUndoManager
	Private WithEvents _selectedItems As ActiveDataFieldNavigator

	Private WithEvents _licenceManager As LicenceManager
	Private WithEvents _statusManager As StatusBarManager

	Private CachedImage As Image
	Private _activeChildForm As Form

	Private _focusedControl As Windows.Forms.Control

#End Region 'DECLARATIONS

End Class
End Namespace
