' Declares the fields of a Windows Forms designer partial class and its disposal logic. The fields
' are the form's option checkboxes and textboxes, tab pages that host a matrix control, two
' buttons, a warning label, and private string-keyed dictionaries and selection elements shared by
' the rest of the class. Dispose releases the designer component container before handing off to
' the base form.
Imports TRANSYT_GUI.Forms.ODMatrixData
Imports FrameworkGui
Imports FrameworkGui.FormsHelper
Imports FrameworkGui.ApplicationContextHelper
Imports FrameworkGui.Utilities
Imports FrameworkGui.Controls.ProjectObjectDataGrid
Imports FrameworkGui.Controls.DataGridFileBound
Imports TransytFlowAllocation
Imports TransytFlowAllocation.AllocationNetwork

Imports FrameworkModel
Imports FrameworkModel.Queries
Imports FrameworkModel.Interfaces

Imports TRANSYT
Imports TRANSYT.Utilities
Imports TRANSYT.FormsHelper
Imports TRANSYT.DataGridFileBound

Imports FrameworkToTRANSYTConvertor
Imports TRANSYT_GUI.Controls
Imports TrafficModel.InfrastructureModel

Imports TRANSYT.Forms.CustomCodeForms

Imports FrameworkGui.FilesAndDirectories

Namespace TRANSYT_GUI.Forms.ODMatrixData
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmODMatrixData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers in other parts of the class attach to these controls through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents chkLimitPathsByNumber As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents txtPathNumberLimit As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents chkCopyFlows As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents txtMatrixToCopyFlowsFrom As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents UECalculate As System.Windows.Forms.Button
    Friend WithEvents tabJourneyDist As System.Windows.Forms.TabPage
    Friend WithEvents dmJourneyDist As App.MatrixView.Matrix_Control
    Friend WithEvents tabControlJourneyDist As System.Windows.Forms.TabControl
    Friend WithEvents tabJourneyDistAll As System.Windows.Forms.TabPage
    Friend WithEvents tabJourneyDistCars As System.Windows.Forms.TabPage
    Friend WithEvents tabJourneyDistBuses As System.Windows.Forms.TabPage
    Friend WithEvents tabJourneyDistTrams As System.Windows.Forms.TabPage
    Friend WithEvents tabJourneyDistPeds As System.Windows.Forms.TabPage
    Friend WithEvents chkLimitPathsByFlow As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents txtLowPathFlowThreshold As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents ODMUEstimate As System.Windows.Forms.Button
    Friend WithEvents lblWarningForUE As System.Windows.Forms.Label

    ''' <summary>
    ''' String-keyed lookups shared across the partial class; they stay Nothing until assigned
    ''' elsewhere in the class.
    ''' </summary>
    Private _pathItemsByKey As Dictionary(Of String, ODMatrixPathItem)
    Private _matricesByKey As Dictionary(Of String, ODMatrix)
    Private _originSet As ActiveDataNavigation.ActiveElement
    Private _destinationSet As ActiveDataNavigation.ActiveElement
    Private _pendingSelection As ActiveDataNavigation.ActiveElement

    Private _pasteAllMatrices As Boolean
    ''' <summary>
    ''' Stores a MsgBoxResult, meaning an answer from a message box such as Yes, No or Cancel, so a
    ''' later step can reuse it.
    ''' </summary>
    Private _copyAllChoice As MsgBoxResult

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs if disposing the container throws.
        Try
            ' Managed components are released only when disposing is True. A False call comes from
            ' the finalizer path, where other managed objects must not be touched. The null check
            ' covers a form that has no designer components.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The base form then releases its own resources and child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
