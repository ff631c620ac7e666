' Maps the runtime type of a framework form to a fixed layout key string, returning at the first
' matching case and throwing for any type not listed. Derived resolvers override GetFormName, so
' callers get these keys only for types the override passes down to this base version.
Namespace App.Base

    ''' <summary>
    ''' Layout keys for framework forms shared by all applications. Derived resolvers handle their
    ''' own forms first and fall back here.
    ''' </summary>
    Friend Class FormNameResolverBase

        ''' <summary>
        ''' The Type is compared by equality, so passing Nothing matches no case and reaches the
        ''' throw rather than returning a key.
        ''' </summary>
        Public Overridable Function GetFormName(ByVal i As Type) As String

            ' As in derived resolvers, only the exact form type matches.
            Select Case i

                Case GetType(FrameworkGui.Forms.frmDataEditor)
                    Return "FRAMEWORK_FORM_DataEditor"
                Case GetType(FrameworkGui.Forms.frmDataOutline)
                    Return "FRAMEWORK_FORM_DataOutline"
                Case GetType(FrameworkGui.Forms.DataGrid.frmDataGrid)
                    Return "FRAMEWORK_FORM_DataGrid"
                Case GetType(FrameworkGui.Forms.frmDataFieldFinder)
                    Return "FRAMEWORK_FORM_DataFieldFinder"
                Case GetType(FrameworkGui.Forms.frmGridLayoutManager)
                    ' The returned string is used exactly as written, so editing any literal here
                    ' changes the key produced for that form.
                    Return "FRAMEWORK_FORM_GridLayourManager"
                Case GetType(FrameworkGui.Forms.frmGlossary)
                    Return "FRAMEWORK_FORM_Glossary"
                Case GetType(FrameworkGui.Forms.frmWindowLayoutManager)
                    Return "FRAMEWORK_FORM_WindowLayoutManager"
                ' Forms from the NewsUpdates and OptimiserAnalysis namespaces also receive keys
                ' with the FRAMEWORK_FORM_ prefix.
                Case GetType(NewsUpdates.frmUpdate)
                    Return "FRAMEWORK_FORM_NewsFeeder"
                Case GetType(OptimiserAnalysis.frmGraph)
                    Return "FRAMEWORK_FORM_Graph"
                ' The key does not follow the type name, so frmTimeGraph yields
                ' "FRAMEWORK_FORM_GroupGraph".
                Case GetType(OptimiserAnalysis.frmTimeGraph)
                    Return "FRAMEWORK_FORM_GroupGraph"
                Case GetType(OptimiserAnalysis.frmAnalyser)
                    Return "FRAMEWORK_FORM_Optimiser"
                Case GetType(OptimiserAnalysis.frmOptimiserResults)
                    Return "FRAMEWORK_FORM_OptimiserResults"
                Case GetType(FrameworkGui.Forms.frmReportViewer)
                    Return "FRAMEWORK_FORM_ReportViewer"
                Case GetType(FrameworkGui.Forms.frmTaskList)
                    Return "FRAMEWORK_FORM_TaskList"
                Case GetType(FrameworkGui.Forms.frmSummaryResults)
                    Return "FRAMEWORK_FORM_SummaryResults"
                Case GetType(FrameworkGui.Forms.AuditTrail.frmComments_AuditTrail)
                    Return "FRAMEWORK_FORM_AuditTrail_Comments"
                Case GetType(FrameworkGui.Forms.AuditTrail.frmEventLogAuditTrail)
                    Return "FRAMEWORK_FORM_AuditTrail_EventLog"
                Case GetType(FrameworkGui.Forms.frmTranslator)
                    Return "FRAMEWORK_FORM_Translator"
                Case GetType(FrameworkGui.Forms.frmDataFileChangedDebug)
                    Return "FRAMEWORK_FORM_DataFileChangedDebug"
                ' The throw is a plain Exception, so a caller can catch the unknown-form case only
                ' by catching Exception itself or by checking the message text.
                Case Else
                    ' Every form type must be mapped somewhere in the resolver chain. An unmapped
                    ' type throws rather than receiving a default key.
                    Throw New Exception("Unknown Form")

            End Select


        End Function

    End Class


End Namespace
