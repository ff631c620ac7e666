' Walks a data file's whole model tree, clamping each numeric value to its schema minimum and
' maximum and each string to its schema maximum length, and records every change in a ChangeLog.
' CheckMinMax brackets the walk with a status message. It then passes the log to
' XmlUpgrader.ShowChanges together with the file's last-saved version and bFix negated. Values are
' modified in place as the walk goes.
Namespace Utilities
Friend Class RangeChecker

    Protected Friend Sub New()
    End Sub

    ''' <summary>
    ''' Check if any values in the datafile are set to an invalid number and fix if possible
    ''' </summary>
    Public Sub CheckMinMax(ByVal currentFile As Framework.DataFileNS.DataFile, ByVal bFix As Boolean)

        ' Status bar
        App.Common.AppState.StatusManager.ShowStatus(Localisation.Translator.Translate("Checking min/max values..."), True)

        ' Create new Alert
        Dim oAlert As New App.Serialization.XmlDocumentNormalizer.ChangeLog

        ' Check number values
        Call _checkMinMaxNode(currentFile, currentFile.Data, oAlert)

        ' Reset the status
        App.Common.AppState.StatusManager.ResetStatus()

        ' Display the alerts
        App.Serialization.XmlUpgrader.ShowChanges(currentFile.Data.AttVersionLastSavedFrom.Value, Not bFix, oAlert)

    End Sub

    ''' <summary>
    ''' Empty hook for subclasses to present a change log.
    ''' </summary>
    Protected Overridable Sub ShowReport(ByVal oAlerts As App.Serialization.XmlDocumentNormalizer.ChangeLog)

    End Sub

    ''' <summary>
    '''     Step through the datanodes children recursively checking each item
    ''' </summary>
    Private Sub _checkMinMaxNode(ByVal currentFile As Framework.DataFileNS.DataFile, ByVal dataItem As Core.IModelObject, ByVal oAlert As App.Serialization.XmlDocumentNormalizer.ChangeLog)

        ' Check values of variables
        For Each dataInterface As Core.IXmlTextSerializable In DataModelUtilities.UtilDataModelExploring.GetValueProperties(dataItem)
            ' Value properties are clamped before the recursion into child objects, so a parent's
            ' fields are logged ahead of its descendants'.
            _checkMinMaxItem(currentFile, dataInterface, oAlert)
        Next

        ' Step through child nodes
        For Each childItem As Core.IModelObject In DataModelUtilities.UtilDataModelExploring.GetChildObjects(dataItem)
            ' Recursion ends at nodes with no child objects, so the depth of the call stack
            ' follows the depth of the model tree.
            _checkMinMaxNode(currentFile, childItem, oAlert)
        Next

    End Sub

    ''' <summary>
    ''' If this item has min/max values then check them and fix if necessary
    ''' </summary>
    Private Sub _checkMinMaxItem(ByVal currentFile As Framework.DataFileNS.DataFile, ByVal dataInterface As Core.IXmlTextSerializable, ByVal oAlert As App.Serialization.XmlDocumentNormalizer.ChangeLog)
        Try
            ' Each type test is a separate If rather than an ElseIf, so an item that satisfies
            ' several TypeOf tests passes through each matching block.
            If TypeOf dataInterface Is DataTypes.DoubleField Then
                Dim oMetaNumber As DataTypes.DoubleField = DirectCast(dataInterface, DataTypes.DoubleField)
                ' Check for max value on decimals
                If dataInterface.Schema.NumberMaxPresent Then
                    Dim dMaxValue As Double = dataInterface.Schema.NumberMax
                    If oMetaNumber.Value > dMaxValue Then
                        oAlert.AddChange(DataModelUtilities.UtilDataModelDisplay.GetAncestorSchemaPath(dataInterface.Parent, True, False), dataInterface.Schema.Name, dataInterface.Schema.ElementType, oMetaNumber.Value, String.Format(Localisation.Translator.Translate("Max = {0}"), dMaxValue), dMaxValue)
                        oMetaNumber.Value = dMaxValue
                    End If
                End If
                ' Check for min value on decimals
                If dataInterface.Schema.NumberMinPresent Then
                    Dim dMinValue As Double = dataInterface.Schema.NumberMin
                    If oMetaNumber.Value < dMinValue Then
                        oAlert.AddChange(DataModelUtilities.UtilDataModelDisplay.GetAncestorSchemaPath(dataInterface.Parent, True, False), dataInterface.Schema.Name, dataInterface.Schema.ElementType, oMetaNumber.Value, String.Format(Localisation.Translator.Translate("Min = {0}"), dMinValue), dMinValue)
                        oMetaNumber.Value = dMinValue
                    End If
                End If
            End If
            If TypeOf dataInterface Is DataTypes.IntNode Then
                Dim oMetaNumber As DataTypes.IntNode = DirectCast(dataInterface, DataTypes.IntNode)
                If dataInterface.Schema.NumberMaxPresent Then
                    ' CInt rounds the schema limit to the nearest integer, with halves going to
                    ' the even neighbour, so a maximum of 2.5 becomes 2 and 3.5 becomes 4. For
                    ' limits outside the Integer range, CInt throws an OverflowException, which
                    ' the Catch below rewraps.
                    Dim dMaxValue As Integer = CInt(dataInterface.Schema.NumberMax)
                    If oMetaNumber.Value > dMaxValue Then
                        oAlert.AddChange(DataModelUtilities.UtilDataModelDisplay.GetAncestorSchemaPath(dataInterface.Parent, True, False), dataInterface.Schema.Name, dataInterface.Schema.ElementType, oMetaNumber.Value, String.Format(Localisation.Translator.Translate("Max = {0}"), dMaxValue), dMaxValue)
                        oMetaNumber.Value = dMaxValue
                    End If
                End If
                If dataInterface.Schema.NumberMinPresent Then
                    Dim dMinValue As Integer = CInt(dataInterface.Schema.NumberMin)
                    If oMetaNumber.Value < dMinValue Then
                        oAlert.AddChange(DataModelUtilities.UtilDataModelDisplay.GetAncestorSchemaPath(dataInterface.Parent, True, False), dataInterface.Schema.Name, dataInterface.Schema.ElementType, oMetaNumber.Value, String.Format(Localisation.Translator.Translate("Min = {0}"), dMinValue), dMinValue)
                        oMetaNumber.Value = dMinValue
                    End If
                End If
            End If
            If TypeOf dataInterface Is Framework.DataModel.Types.MetaString Then
                Dim oMetaString As Framework.DataModel.Types.MetaString = DirectCast(dataInterface, Framework.DataModel.Types.MetaString)
                If dataInterface.Schema.StringMaxLengthPresent Then
                    Dim iMaxLength As Integer = dataInterface.Schema.StringMaxLength
                    ' Length counts UTF-16 characters, and Left keeps the first iMaxLength of
                    ' them: with a limit of 5, Abcdefg becomes Abcde. The log gets an empty string
                    ' where the numeric checks put the old value, and the untruncated text in the
                    ' last argument.
                    If oMetaString.Value.Length > iMaxLength Then
                        oAlert.AddChange(DataModelUtilities.UtilDataModelDisplay.GetAncestorSchemaPath(dataInterface.Parent, True, False), dataInterface.Schema.Name, dataInterface.Schema.ElementType, "", String.Format(Localisation.Translator.Translate("Max Length = {0}"), iMaxLength), oMetaString.Value)
                        oMetaString.Value = Left(oMetaString.Value, iMaxLength)
                    End If
                End If
            End If
        Catch oEx As Exception
            ' Any failure is rethrown as a new exception whose message is the element type, a
            ' colon and the original message, so the report names the kind of element that failed.
            Throw New Exception(String.Format("{0}:{1}", dataInterface.Schema.ElementType, oEx.Message))
        End Try

    End Sub

End Class
End Namespace
