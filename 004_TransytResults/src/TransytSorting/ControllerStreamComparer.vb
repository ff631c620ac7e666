' Orders model objects by the UniqueID of the ControllerStream that FindAncestorByType finds for
' each of them, using the application-wide comparer. Objects under the same controller stream
' compare as equal.
Namespace TransytSorting
    Class ControllerStreamComparer : Implements IComparer(Of Core.IModelObject)
        Private Function GetSignalController(ByVal item As Core.IModelObject) As TRANSYTDataModel.TRANSYTData.ControllerStream
            Return Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ControllerStream)(item)

        End Function
        Public Function Compare(ByVal x As Core.IModelObject, ByVal y As Core.IModelObject) As Integer Implements IComparer(Of Core.IModelObject).Compare
            'Get controller streams
            Dim ControllerStream1 As TRANSYTDataModel.TRANSYTData.ControllerStream
            Dim ControllerStream2 As TRANSYTDataModel.TRANSYTData.ControllerStream
            ControllerStream1 = GetSignalController(x)
            ControllerStream2 = GetSignalController(y)
            ' Or evaluates both lookups. An ArgumentException is thrown if either object has no
            ' ControllerStream, so the comparer only suits lists made entirely of
            ' controller-stream items.
            If ControllerStream1 Is Nothing Or ControllerStream2 Is Nothing Then
                Throw New ArgumentException("Not a Node!")
            End If
            Dim ControllerStreamName1 As String
            Dim ControllerStreamName2 As String
            ControllerStreamName1 = ControllerStream1.UniqueID.Value
            ControllerStreamName2 = ControllerStream2.UniqueID.Value
            ' Identical IDs return 0 at once, without consulting the shared comparer.
            If ControllerStreamName1 = ControllerStreamName2 Then
                Return 0
            End If
            Return App.Common.AppState.Comparer.Compare(ControllerStreamName1, ControllerStreamName2)
        End Function
    End Class
End Namespace
