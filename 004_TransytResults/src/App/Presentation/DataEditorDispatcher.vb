' Routes a request to open a model item to the right window for this program's results files.
' OpenItem first drops summary settings and label items, and sends results, parameter and property
' items straight to the base dispatcher. Any other item is marked active, and in Special mode an
' ordered chain of ancestor tests picks an MDI child form, which frmTemplateMDIChild.LoadForm
' loads and which is then asked to select the item. Items that match no test, and calls in any
' other mode, fall back to the base dispatcher. The about-box and splash-box factories return this
' program's own about box in two modes.
Imports FrameworkGui.Forms

Namespace App.Presentation
Friend Class DataEditorDispatcher
    Inherits App.Base.DataEditorDispatcherBase

    ''' <summary>
    ''' Results summary and NetconLabelItem items open nothing. The listed results and parameter types go
    ''' straight to the base handler. Everything else is selected first. In Special mode the form is
    ''' then picked by the first ancestor test that matches.
    ''' </summary>
    Public Overrides Sub OpenItem(ByVal currentFile As Framework.DataFileNS.DataFile, ByVal editorOrGridMode As Framework.Utilities.App_Options.EnumShowDataEditorOrGrid, ByVal dataItem As Core.IModelObject, Optional ByVal specificDataInterface As Core.IXmlTextSerializable = Nothing)
        'Special cases here for the simplified results data
        If (TypeOf dataItem Is TransytResults.SummaryResultsSettings) Then
            ' Returning here leaves the active node and every window unchanged for summary
            ' settings.
            Return
        End If

        ' Label items are dropped the same way, so nothing is selected or opened.
        If (TypeOf dataItem Is TransytResults.NetconLabelItem) Then
            Return
        End If


        ' These types never reach the Special-mode form lookup, so even in Special mode they get
        ' the base behaviour: editor, grid or both, chosen by the mode. VB Or does not
        ' short-circuit, so every TypeOf test runs.
        If (TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.IResultsFlowsAndSignals Or
               TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays Or
               TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.IResultsQueuesAndBlocking Or
               TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption Or
               TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.IResultsJourneyTimes Or
               TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.IResultsFlare Or
               TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.IResultsAdvanced Or
               TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.OptimisationOptionsAdvanced Or
           TypeOf dataItem Is TransytResults.AdvancedParameters Or
           TypeOf dataItem Is TransytResults.NormalParameters Or
           TypeOf dataItem Is TransytResults.BusParameters Or
           TypeOf dataItem Is TransytResults.TramParameters Or
            TypeOf dataItem Is TransytResults.AdvancedSettings Or
            TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.Properties) Then

            MyBase.OpenItem(currentFile, editorOrGridMode, dataItem, specificDataInterface)
        Else
            ' The item becomes the active node before any form is chosen, so it is selected even
            ' when no Special form matches.
            currentFile.SelectedItems.SetActiveDataNode(Me, dataItem)

            'Only do special version of this methos if called from the data editor events
            If (editorOrGridMode = Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.Special) Then
                ' Order decides the form: an item with both a FileDescription ancestor and a
                ' LinkCollection ancestor opens in frmMainData, because this test comes first. All
                ' six ancestor lookups in this condition run even after an early match, since Or
                ' evaluates every operand.
                If (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.FileDescription)(dataItem) IsNot Nothing) Or
                   (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.NetworkOptionsSection)(dataItem) IsNot Nothing) Or
                   (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.AnalysisSetNode)(dataItem) IsNot Nothing) Or
                   (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.DemandSetNode)(dataItem) IsNot Nothing) Or
                   (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.UnitSettings)(dataItem) IsNot Nothing) Or
                   (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.NetworkResults)(dataItem) IsNot Nothing) Then
                    ' LoadForm returns the base MDI child type, so DirectCast recovers
                    ' frmMainData; the cast succeeds only when LoadForm hands back an instance of
                    ' the requested type.
                    Dim childForm As TRANSYT_GUI.Forms.DataEntry.frmMainData = DirectCast(frmTemplateMDIChild.LoadForm(currentFile, GetType(TRANSYT_GUI.Forms.DataEntry.frmMainData), False, True, True), TRANSYT_GUI.Forms.DataEntry.frmMainData)
                    ' specificDataInterface passes unchanged from the caller to the form, and it
                    ' stays Nothing when the caller omitted it.
                    childForm.SyncSelection(dataItem, specificDataInterface) 'Just select the correct node in the tree here

                ElseIf (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.NetworkOdMatrices)(dataItem) IsNot Nothing) Then
                    'OD MATRIX DATA
                    Dim childForm As TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData = DirectCast(frmTemplateMDIChild.LoadForm(currentFile, GetType(TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData), False, True, True), TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)
                    ' Each branch calls its own form's selection method; the method names differ
                    ' from form to form, but each receives the same item and field pair.
                    childForm.ShowInputTab(dataItem, specificDataInterface) 'Just select the correct node in the tree here

                ElseIf (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.NetworkAssignmentMatrices)(dataItem) IsNot Nothing) Then
                    Dim childForm As TRANSYT_GUI.Forms.AssignmentTool.frmAssignmentTool = DirectCast(frmTemplateMDIChild.LoadForm(currentFile, GetType(TRANSYT_GUI.Forms.AssignmentTool.frmAssignmentTool), False, True, True), TRANSYT_GUI.Forms.AssignmentTool.frmAssignmentTool)
                    childForm.SelectNode(dataItem, specificDataInterface) 'Just select the correct node in the tree here

                ElseIf (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.ControllerStreamContainer)(dataItem) IsNot Nothing) Then
                    Dim childForm As TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData = DirectCast(frmTemplateMDIChild.LoadForm(currentFile, GetType(TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData), False, True, True), TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData)
                    childForm.NavigateToDataNode(dataItem, specificDataInterface) 'Just select the correct node in the tree here

                ElseIf (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.LinkCollection)(dataItem) IsNot Nothing) Then
                    Dim childForm As TRANSYT_GUI.Forms.DataEntry.frmLinkData = DirectCast(frmTemplateMDIChild.LoadForm(currentFile, GetType(TRANSYT_GUI.Forms.DataEntry.frmLinkData), False, True, True), TRANSYT_GUI.Forms.DataEntry.frmLinkData)
                    childForm.SelectTabForItem(dataItem, specificDataInterface) 'Just select the correct node in the tree here

                ElseIf (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.Approach)(dataItem) IsNot Nothing) Then
                    Dim childForm As TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData = DirectCast(frmTemplateMDIChild.LoadForm(currentFile, GetType(TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData), False, True, True), TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData)
                    childForm.SelectTabForObject(dataItem, specificDataInterface) 'Just select the correct node in the tree here

                ElseIf (Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TransytResults.NetworkPedestrianCrossings)(dataItem) IsNot Nothing) Then
                    Dim childForm As TRANSYT_GUI.Forms.DataEntry.frmPedestrianData = DirectCast(frmTemplateMDIChild.LoadForm(currentFile, GetType(TRANSYT_GUI.Forms.DataEntry.frmPedestrianData), False, True, True), TRANSYT_GUI.Forms.DataEntry.frmPedestrianData)
                    childForm.SelectPedestrianItem(dataItem, specificDataInterface) 'Just select the correct node in the tree here

                Else
                    ' Example of the fallback: a Special-mode item with none of the listed
                    ' ancestors reaches the base with Special. Special is neither DataGrid nor
                    ' DataEditorAndDataGrid, so only the data editor is requested.
                    MyBase.OpenItem(currentFile, editorOrGridMode, dataItem, specificDataInterface)
                End If
            Else
                'Call the base method to do all the file tyoe independenit stuff
                MyBase.OpenItem(currentFile, editorOrGridMode, dataItem, specificDataInterface)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Both factories build the same about-box class; only the AboutMode argument differs, Standard
    ''' here and LicenceCheck for the splash box.
    ''' </summary>
    Public Overrides Function CreateAboutBox() As FrameworkGui.Forms.frmAboutBox
        Return New TRANSYT_GUI.Forms.frmAboutBoxTRANSYT(FrameworkGui.Forms.frmAboutBox.AboutMode.Standard)
    End Function

    Public Overrides Function CreateSplashBox() As FrameworkGui.Forms.frmAboutBox
        Return New TRANSYT_GUI.Forms.frmAboutBoxTRANSYT(FrameworkGui.Forms.frmAboutBox.AboutMode.LicenceCheck)
    End Function

End Class
End Namespace
