Imports Core
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports DataFileRules

Namespace TRANSYT.Updating

Partial Public Class OnValueChangeTransyt
    Inherits ValueChangeHandlerBase

    ''' <summary>
    ''' Once an item's ID has changed, every field that names the item by its old ID is given the
    ''' new one, using the replace routine for that kind of item. Other changes need nothing here.
    ''' </summary>
    Protected Overrides Sub ApplyAfterValueChange(dataFile As Framework.DataFileNS.DataFile, dataObject As IXmlTextSerializable, oldValue As String, newValue As String, updateSisterItem As Boolean)
        If dataObject.Schema.Name <> "ID" OrElse oldValue = newValue Then Return
        Dim dataFileTransyt As DataFileTransyt = TryCast(dataFile, DataFileTransyt)
        If dataFileTransyt Is Nothing Then Return

        Dim owner As IModelObject = dataObject.Parent
        If TypeOf owner Is Link Then
            ExportNetworkTables(dataFileTransyt, oldValue, newValue)
        ElseIf TypeOf owner Is TrafficStream Then
            ' Streams are named as arm/stream wherever they are referenced.
            Dim armId As String = DirectCast(owner, TrafficStream).DisplayID.Arm
            ExportNetworkTables(dataFileTransyt, armId & "/" & oldValue, armId & "/" & newValue)
        ElseIf TypeOf owner Is Arm Then
            ' Every reference to one of the arm's streams (arm/stream) takes the arm's new ID.
            For Each stream As TrafficStream In DirectCast(owner, Arm).TrafficStreams.TrafficStreams
                ExportNetworkTables(dataFileTransyt, oldValue & "/" & stream.DisplayID.TrafficStream, newValue & "/" & stream.DisplayID.TrafficStream)
            Next
        ElseIf TypeOf owner Is TrafficNode Then
            ReplaceNetworkNodeValues(dataFileTransyt, DirectCast(owner, TrafficNode), oldValue, newValue)
        ElseIf TypeOf owner Is ControllerStream Then
            ExportNetworkValues(dataFileTransyt, oldValue, newValue)
        ElseIf TypeOf owner Is SignalPhase Then
            ExportSignalPhaseValues(dataFileTransyt, DirectCast(owner, SignalPhase), oldValue, newValue)
        ElseIf TypeOf owner Is LibraryStage Then
            ExportStageValues(dataFileTransyt, DirectCast(owner, LibraryStage), oldValue, newValue)
        ElseIf TypeOf owner Is ODMatrixLocationsLocation Then
            ReplaceOdMatrixFlowValues(dataFileTransyt, DirectCast(owner, ODMatrixLocationsLocation), oldValue, newValue)
        ElseIf TypeOf owner Is AssignmentMatrixLocationsLocation Then
            ReplaceAssignmentMatrixValues(dataFileTransyt, oldValue, newValue)
        ElseIf TypeOf owner Is Side Then
            ' Crossing sides are named as crossing:side by the OD locations and the connectors.
            Dim crossingId As String = DirectCast(owner, Side).Parent.UniqueID.Value
            ReplaceOdMatrixLocationValues(dataFileTransyt, crossingId & ":" & oldValue, crossingId & ":" & newValue)
        End If
    End Sub

End Class

End Namespace
