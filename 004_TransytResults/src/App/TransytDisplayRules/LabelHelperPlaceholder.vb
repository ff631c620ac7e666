Namespace App.TransytDisplayRules
    ''' <summary>
    ''' Report headings of the items inside an OD matrix.
    ''' </summary>
    Friend Class LabelHelperPlaceholder

        ''' <summary>
        ''' A path's or flow element's heading gets the locations it runs from and to. Every other
        ''' item passes through untouched.
        ''' </summary>
        Public Shared Function LabelOdMatrixItem(ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal odMatrix As TRANSYTDataModel.TRANSYTData.ODMatrix, ByVal item As Core.IModelObject, ByVal section As DataEditorFields.ReportSection) As DataEditorFields.ReportSection
            If TypeOf item Is TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath Then
                Dim path As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath = DirectCast(item, TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath)
                section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1} to {2})"), section.Heading, OutlineRulesApp.TransytOutlineRules.ReplaceBlankWithQuestionMark(path.FromLocation.Value), OutlineRulesApp.TransytOutlineRules.ReplaceBlankWithQuestionMark(path.ToLocation.Value))
            ElseIf TypeOf item Is TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement Then
                Dim element As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement = DirectCast(item, TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement)
                section.Heading = String.Format(Localisation.Translator.Translate("{0} ({1} to {2})"), section.Heading, OutlineRulesApp.TransytOutlineRules.ReplaceBlankWithQuestionMark(element.FromLocation.Value), OutlineRulesApp.TransytOutlineRules.ReplaceBlankWithQuestionMark(element.ToLocation.Value))
            End If
            Return section
        End Function

    End Class
End Namespace
