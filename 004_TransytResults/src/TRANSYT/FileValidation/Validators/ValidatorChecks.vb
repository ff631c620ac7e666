Imports Core
Imports Localisation
Imports TRANSYT.DataFileNS
Imports Utilities
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks shared by the file validators.
''' </summary>
Friend Class ValidatorChecks

    ''' <summary>
    ''' Reports each input number of the item, and of its sections, that lies outside the range its
    ''' schema allows. Results are not checked, nor are the items of lists inside the item (lanes,
    ''' sources, streams...), which their own validators check.
    ''' </summary>
    Public Shared Sub ReportValuesOutOfRange(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt, ByVal item As IModelObject, ByVal area As String)
        ReportValuesOutOfRange(errors, dataFile, item, area, ItemName(item))
    End Sub

    Private Shared Sub ReportValuesOutOfRange(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt, ByVal item As IModelObject, ByVal area As String, ByVal itemName As String)
        For Each value As IXmlTextSerializable In DataModelUtilities.UtilDataModelExploring.GetValueProperties(item)
            If value Is Nothing OrElse value.Schema.Result OrElse value.Schema.IntermediateResult Then Continue For

            Dim number As Double
            If TypeOf value Is DataTypes.DoubleField Then
                number = DirectCast(value, DataTypes.DoubleField).Value
            ElseIf TypeOf value Is DataTypes.IntNode Then
                number = DirectCast(value, DataTypes.IntNode).Value
            Else
                Continue For
            End If

            Dim belowMin As Boolean = value.Schema.NumberMinPresent AndAlso number < value.Schema.NumberMin
            Dim aboveMax As Boolean = value.Schema.NumberMaxPresent AndAlso number > value.Schema.NumberMax
            If belowMin Or aboveMax Then
                errors.AddIssue(dataFile, ViewMode.Error2, area,
                                String.Format(Translator.Translate("{0}: {1} is {2}, outside its range ({3} to {4})."),
                                              itemName, value.Schema.DisplayName, number,
                                              If(value.Schema.NumberMinPresent, CStr(value.Schema.NumberMin), "-"),
                                              If(value.Schema.NumberMaxPresent, CStr(value.Schema.NumberMax), "-")),
                                "", item)
            End If
        Next

        For Each child As IModelObject In DataModelUtilities.UtilDataModelExploring.GetChildObjects(item)
            If child.Schema.Result OrElse TypeOf child Is IMembershipItem Then Continue For
            ReportValuesOutOfRange(errors, dataFile, child, area, itemName)
        Next
    End Sub

    ''' <summary>
    ''' The ID, name or connection ID of an item, or its schema name when it has none.
    ''' </summary>
    Public Shared Function ItemName(ByVal item As IModelObject) As String
        If TypeOf item Is IUniquelyIdentified Then Return DirectCast(item, IUniquelyIdentified).UniqueID.Value
        If TypeOf item Is Framework.DataModel.IisConnectableObject Then Return DirectCast(item, Framework.DataModel.IisConnectableObject).ID
        If TypeOf item Is INamedItem Then Return DirectCast(item, INamedItem).Name.Value
        Return item.Schema.DisplayName
    End Function

    ''' <summary>
    ''' The links and traffic streams of the network, the items that sources connect.
    ''' </summary>
    Public Shared Function ConnectableItems(ByVal dataFile As DataFileTransyt) As List(Of Framework.DataModel.IisConnectableObject)
        Dim items As New List(Of Framework.DataModel.IisConnectableObject)
        For Each link As TRANSYTDataModel.TRANSYTData.Link In dataFile.TransytData.Network.Links.Links
            items.Add(link)
        Next
        For Each stream As TRANSYTDataModel.TRANSYTData.TrafficStream In dataFile.TransytData.Network.GetAllTrafficStreams()
            items.Add(stream)
        Next
        Return items
    End Function

End Class
End Namespace
