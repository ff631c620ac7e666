Namespace App.TrafficStreamValidation
    Partial Friend Class CrossingChangeChecker

        ''' <summary>
        ''' Items under a side's modelling go to the side modelling rules and items under its
        ''' results to the side results rules; any other side item keeps the state it has.
        ''' </summary>
        Private Shared Function ApplySideChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, side As TRANSYTDataModel.TRANSYTData.Side, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            Dim sideModelling As TRANSYTDataModel.TRANSYTData.SideModelling = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.SideModelling)(item.Parent)
            If sideModelling IsNot Nothing Then
                Return ApplySideModellingChanges(dataFile, sideModelling, item, displayState)
            End If
            Dim sideResults As TRANSYTDataModel.TRANSYTData.SideResults = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.SideResults)(item.Parent)
            If sideResults IsNot Nothing Then
                Return ApplySideResultsChanges(dataFile, sideResults, item, displayState)
            End If
            Return displayState
        End Function

    End Class
End Namespace
