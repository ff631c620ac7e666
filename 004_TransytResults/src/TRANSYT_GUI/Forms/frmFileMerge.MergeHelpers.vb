' Helpers for the file merge form: they copy model items into a target data file under a parent
' item, check prefix and suffix text against id sanitising, combine the optimisation orders of two
' networks, record grid position units and resize the form when the prefix group is shown or
' hidden.
Imports TRANSYT.DataFileNS

Namespace TRANSYT_GUI.Forms
Partial Public Class frmFileMerge
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private Sub CopyGenericItems(Of T As Core.IModelObject, U As Core.IModelObject)(targetFile As DataFileTransyt, sourceFile As DataFileTransyt, parentItem As T, items As IEnumerable(Of U))
        For Each item As U In items

            ' Each item is resolved against parentItem first, so the node that is added is the one
            ' ResolveNode returns, not the item itself.
            Dim transferred As Core.IModelObject = Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.ResolveNode(item, parentItem)
            Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.AddNode(targetFile, transferred, True, False, False, True, Nothing)

        Next

    End Sub

    ''' <summary>
    ''' Holds the X and Y units of the newly selected grid location in the form's interval fields.
    ''' </summary>
    Private Sub OnUnitsChanged(sender As Object, e As LaneSimulationUi.PositionChangedEventArgs) Handles MergePositionButtonGrid1.OnSelectedLocationChanged
        _intervalX = e.XUnit
        _intervalY = e.YUnit
    End Sub

    Private Function ValidatePrefix(value As String, typeName As String) As Boolean

        ' Lists each character that SanitiseId drops or changes, once only. An empty value gives an
        ' empty list, so it passes.
        Dim list = value.Except(Global.Utilities.DataModelUtilities.UtilDataModelId.SanitiseId(value, False)).Distinct()
        If list.Count > 0 Then
            MsgBox(String.Format(Localisation.Translator.Translate("The specified {0} prefix contains banned characters: {1}"), typeName, New App.Utilities.CommaSeparatedList(list.Select(Function(ch As Char) ch.ToString).ToList, False).ToString))
            Return False

        End If
        Return True

    End Function

    Private Function ValidateSuffix(value As String, typeName As String) As Boolean

        ' Same check as ValidatePrefix, but the message shows an exclamation icon; for example, if
        ' sanitising "A B" drops the space, the list holds just the space and the suffix is
        ' rejected.
        Dim list = value.Except(Global.Utilities.DataModelUtilities.UtilDataModelId.SanitiseId(value, False)).Distinct()
        If list.Count > 0 Then
            MsgBox(String.Format(Localisation.Translator.Translate("The specified {0} suffix contains banned characters: {1}"), typeName, New App.Utilities.CommaSeparatedList(list.Select(Function(ch As Char) ch.ToString).ToList, False).ToString), MsgBoxStyle.Exclamation)
            Return False

        End If
        Return True

    End Function

    Private Sub MergeOptimisationOrder()

        'Store the existing network's optimisation order
        Dim info As IList(Of String) = dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv

        ' Union keeps this file's order first, then appends entries from the existing order that
        ' are not already present, so {"A","B"} with {"B","C"} gives {"A","B","C"}.
        Dim list = _transytDataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv.Union(info).ToList

        dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv = list

    End Sub

    Private Sub UpdatePrefixVisibility()

        grpPrefix.Visible = Not chkSameForAllTypes.Checked

        Try

            ' The height changes by the group height on every call, so this should run once per
            ' checkbox change; any error while resizing is swallowed.
            If chkSameForAllTypes.Checked Then

                Me.Height = Me.Height - grpPrefix.Height

            Else

                Me.Height = Me.Height + grpPrefix.Height

            End If

        Catch

        End Try

    End Sub

End Class
End Namespace
