' Maps a form's runtime type to the fixed name string that identifies it, adding this
' application's forms on top of the base resolver. A type listed here gets its own string, and any
' other type is passed to the base class, so the base mapping still covers forms not listed. Each
' string is written out per case rather than built from the type, so it cannot be derived from the
' class name and has to be looked up here.
Namespace App.Presentation

    Friend Class TransytFormNameResolver
        Inherits App.Base.FormNameResolverBase

        Public Overrides Function GetFormName(ByVal i As System.Type) As String

            ' Each Case compares the whole Type, namespace included, using =. The two frmNetcon
            ' classes from different namespaces therefore get different names, and a subclass of a
            ' listed form does not match its parent's case. No type appears twice, so the order of
            ' the cases has no effect.
            Select Case i

                Case GetType(App.Controls.frmNetConViewManager)
                    Return "FRAMEWORK_FORM_DiagramViewManager"
                ' This type and frmCommonTemplate get the numbered INVISIBLE names, which are
                ' returned exactly as written.
                Case GetType(App.Interaction.FrmNetcon)
                    Return "FRAMEWORK_FORM_INVISIBLE1"
                Case GetType(TRANSYT_GUI.Forms.AssignmentTool.frmAssignmentTool)
                    Return "TRANSYT_FORM_FlowAssignmentTool"
                Case GetType(TRANSYT_GUI.Forms.ODMatrixData.frmODMatrixData)
                    Return "TRANSYT_FORM_FlowAllocationTool"
                Case GetType(TRANSYT_GUI.Forms.frmFileMerge)
                    Return "TRANSYT_FORM_FileMerge"
                Case GetType(TRANSYT_GUI.Forms.frmAnimationControl)
                    Return "TRANSYT_FORM_AnimationControl"
                Case GetType(TRANSYT_GUI.Forms.frmIntergreenMatrix)
                    Return "TRANSYT_FORM_IntergreenMatrix"
                ' The returned name does not repeat the class name, so searching for the class
                ' name alone will not find its key.
                Case GetType(TRANSYT_GUI.Forms.frmLinkTimingsGrid)
                    Return "TRANSYT_FORM_PhaseTimingsGrid"
                Case GetType(TRANSYT_GUI.Forms.frmPhaseTimingsDiagram)
                    Return "TRANSYT_FORM_PhaseTimingsDiagram"
                Case GetType(TRANSYT_GUI.Forms.StageSequenceDiagram.frmStageSequenceDiagram)
                    Return "TRANSYT_FORM_StageSequenceDiagram"
                Case GetType(TRANSYT_GUI.Forms.Graphs.frmCYOP)
                    Return "TRANSYT_FORM_CycletimeOptimiser"
                Case GetType(TRANSYT_GUI.Forms.Graphs.frmGraphFlow)
                    Return "TRANSYT_FORM_GraphFlow"
                Case GetType(TRANSYT_GUI.Forms.Graphs.frmGraphPIOffset)
                    Return "TRANSYT_FORM_GraphPIOffset"
                Case GetType(TRANSYT_GUI.Forms.Graphs.frmGraphSpatial)
                    Return "TRANSYT_FORM_GraphSpatial"
                Case GetType(TRANSYT_GUI.Forms.Graphs.frmGraphSpecialised)
                    Return "TRANSYT_FORM_GraphSpecialised"
                Case GetType(TRANSYT_GUI.Forms.frmLinkFlowDiagram)
                    Return "TRANSYT_FORM_FlowDiagram"
                Case GetType(TRANSYT_GUI.Forms.frmSummaryResultsAPP)
                    Return "TRANSYT_FORM_SummaryResults"
                Case GetType(TRANSYT_GUI.Forms.DataEntry.frmMainData)
                    Return "TRANSYT_FORM_MainData"
                Case GetType(TRANSYT_GUI.Forms.DataEntry.frmFuelParameters)
                    Return "TRANSYT_FORM_FuelParameters"
                Case GetType(TRANSYT_GUI.Forms.DataEntry.frmLinkData)
                    Return "TRANSYT_FORM_LinksData"
                Case GetType(TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData)
                    Return "TRANSYT_FORM_SignalsData"
                Case GetType(TRANSYT_GUI.Forms.DataEntry.frmTrafficStreamData)
                    Return "TRANSYT_FORM_TrafficStreamData"
                Case GetType(TRANSYT_GUI.Forms.DataEntry.frmPedestrianData)
                    Return "TRANSYT_FORM_PedestrianData"
                Case GetType(TRANSYT_GUI.Forms.TimeDistance.frmTimeDistance)
                    Return "TRANSYT_FORM_TimeDistanceDiagram"
                Case GetType(TRANSYTNetcon.Netcon.frmNetcon)
                    Return "TRANSYT_FORM_Netcon"
                Case GetType(TRANSYTNetcon.Netcon.frmNetconOptions)
                    Return "TRANSYT_FORM_NetconOptions"
                Case GetType(FlowOverlay.frmNetconFlythroughs)
                    Return "TRANSYT_FORM_NetconFlythroughs"
                Case GetType(FlowOverlay.frmFlowOptions)
                    Return "TRANSYT_FORM_FlowOptions"
                ' Settings forms from the simulator integration namespaces are mapped here too,
                ' alongside the GUI forms.
                Case GetType(Aimsun.AIMSUN_settings)
                    Return "TRANSYT_FORM_AIMSUNSettings"
                Case GetType(App.VissimIntegration.VissimSettings)
                    Return "TRANSYT_FORM_VISSIMSettings"
                Case GetType(TRANSYT_GUI.Forms.frmCommonTemplate)
                    Return "TRANSYT_FORM_INVISIBLE2"
                Case GetType(TRANSYT_GUI.Forms.frmReportConfigurator)
                    Return "TRANSYT_FORM_ReportConfigurator"
                Case GetType(TRANSYT_GUI.Forms.frmAutomaticNamingTool)
                    Return "TRANSYT_FORM_AutomaticNamingTool"
                Case GetType(TRANSYT_GUI.Forms.frmAutomaticNamingPreview)
                    Return "TRANSYT_FORM_AutomaticNamingPreview"
                Case GetType(TRANSYT_GUI.Forms.frmRunAllStageSequences)
                    Return "TRANSYT_FORM_RunAllStageSequences"
                ' As with the timings grid, this key does not follow the class name.
                Case GetType(TRANSYT_GUI.Forms.frmSimulation)
                    Return "TRANSYT_FORM_LaneAnalysis"
                ' This key uses a different prefix and casing from its neighbours and is returned
                ' verbatim.
                Case GetType(TRANSYT_GUI.Forms.frmSignalsCheck)
                    Return "TRANSYT_FORMS_SIGNALSCHECK"
                Case GetType(TRANSYT_GUI.Forms.frmBatchRunner)
                    Return "TRANSYT_FORM_BatchRun"
                Case GetType(TRANSYT_GUI.Forms.AnalysisForm)
                    Return "TRANSYT_FORM_AnalysisTRANSYT"
                Case GetType(TRANSYT_GUI.Forms.frmExcelRefs)
                    Return "TRANSYT_FORM_ExcelRefs"

                ' Any type not listed is sent to FormNameResolverBase, and its result is returned
                ' unchanged.
                Case Else
                    Return MyBase.GetFormName(i)
            End Select

        End Function


    End Class

End Namespace
