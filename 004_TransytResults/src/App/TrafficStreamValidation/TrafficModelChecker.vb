' Makes every field under a traffic node read-only and labelled with a mode tag whenever the
' network's traffic model is VISSIM or AIMSUN. Any other model leaves displayState unchanged.
Namespace App.TrafficStreamValidation
    Friend Class TrafficModelChecker

        Public Shared Function ApplyTrafficModelChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            Dim trafficModel As TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel
            If trafficModel.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM Or trafficModel.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN Then
                displayState.MakeReadOnly()
                ' The format string is translated first and then filled in with the model's text.
                ' So the field shows that text inside the translated mode tag, in place of its
                ' value.
                displayState.OverrideText = String.Format(Localisation.Translator.Translate("[{0} MODE]"), TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.TrafficModelToText(trafficModel.Value))
            End If
            Return displayState
        End Function
    End Class
End Namespace
