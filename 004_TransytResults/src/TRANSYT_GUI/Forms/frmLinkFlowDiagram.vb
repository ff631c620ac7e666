' An MDI child window that shows the flow consistency diagram for the current selection. The
' constructor binds the diagram control to the data file and draws once. Later selection changes
' and data refreshes both go through UpdateDiagram. UpdateDiagram finds the first selected link or
' traffic stream, sets the window title from it and passes it to the diagram.
Option Strict On

Imports System

Imports Framework.DataFileNS
Imports FrameworkGui.Forms
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports App.FileLoading
Imports App.TransytHelpers

Namespace TRANSYT_GUI.Forms
Friend Class frmLinkFlowDiagram
    Inherits frmTemplateMDIChild

#Region "Methods"
    Sub New(ByVal dataFileIn As DataFile)
        MyBase.new(dataFileIn)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.FlowDiagram1.SetDataFile(dataFileIn)
        Me.UpdateDiagram()
    End Sub

    ''' <summary>
    ''' The order sets precedence: a Link found from the selection is used before a TrafficStream.
    ''' </summary>
    Dim _diagramItemKinds As DataItemKind() = {DataItemKind.Link, DataItemKind.TrafficStream}

    Public Overrides ReadOnly Property CanCopy() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Copies the diagram to the clipboard through the control and returns an empty string, because
    ''' there is no text to return.
    ''' </summary>
    Public Overrides Function CopyData(Optional ByVal allDemandSets As Boolean = False) As String
        Me.FlowDiagram1.CopyToClipboard()
        Return ""
    End Function

    Protected Overrides Sub OnActiveItemsChanged(ByVal item As Object)
        MyBase.OnActiveItemsChanged(item)
        Me.UpdateDiagram()
    End Sub

    Protected Overrides Sub OnRefresh(ByVal fullRefresh As Boolean, ByVal changedItem As Object)
        MyBase.OnRefresh(fullRefresh, changedItem)
        Me.UpdateDiagram()
    End Sub

    Private Sub UpdateDiagram()
        ' When neither kind is found, currentItem is Nothing. The title then says so, and Nothing
        ' is still passed to the diagram.
        Dim currentItem As IModelObject = FindDiagramItem(dataFile.SelectedItems.FirstElementOrDefaultElement)

        If currentItem Is Nothing Then
            Me.Text = Localisation.Translator.Translate("Flow Consistency Diagram (No Current Item)")
        Else
            Me.Text = GetDiagramTitle(currentItem)
        End If

        Me.FlowDiagram1.SetSelectedLink(currentItem)
    End Sub

    ''' <summary>
    ''' Resolves the first selected element against each kind in _diagramItemKinds in turn, and
    ''' returns the first match or Nothing.
    ''' </summary>
    Private Function FindDiagramItem(ByVal selectedItem As IModelObject) As IModelObject
        Dim kind As DataItemKind
        For Each kind In _diagramItemKinds
            Dim foundItem As IModelObject = DataFileUtilities.UtilItemFinding.FindItemByKey(dataFile.SelectedItems.FirstElementOrDefaultElement, kind, False, False)
            If Not foundItem Is Nothing Then
                Return foundItem
            End If
        Next kind
        Return Nothing
    End Function

    Private Function GetDiagramTitle(ByVal item As IModelObject) As String
        Dim sZDMSchemaName As String = item.Schema.DisplayName
        Dim identifier As String = ""

        ' Links are identified by UniqueID and traffic streams by their built stream ID. Any other
        ' type leaves the identifier empty, so the title ends with just the schema name.
        If TypeOf item Is Link Then
            identifier = CType(item, Link).UniqueID.Value
        ElseIf TypeOf item Is TrafficStream Then
            identifier = ArmTrafficStreamId.BuildTrafficStreamId(CType(item, TrafficStream), False)
        Else
            identifier = ""
        End If

        Return String.Format(Localisation.Translator.Translate("Flow Consistency Diagram ({0} {1})"), sZDMSchemaName, identifier)
    End Function

#End Region

End Class
End Namespace
