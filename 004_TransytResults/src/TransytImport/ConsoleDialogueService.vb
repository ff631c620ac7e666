Imports TRANSYT.DataFileNS

Namespace TransytImport
Friend Class ConsoleDialogueService

    Public Overridable Sub ShowMessage(ByVal title As String, ByVal message As String)
        Console.WriteLine(title & " - " & message)
    End Sub

    Public Overridable Sub ShowMessageList(ByVal title As String, ByVal message As String, ByVal items As IList)
        ' items must not be Nothing, since its Count is printed.
        Console.WriteLine(title & " - " & message & " - Item Count: " & items.Count)
    End Sub

    Public Overridable Function ConfirmSuppressable(ByVal dialogId As String, ByVal title As String, ByVal message As String) As Boolean
        ' Always answers True, so non-interactive runs carry on past suppressable questions.
        Console.WriteLine(title & " - " & message & " (Returning True) - (Dialog ID: " & dialogId)
        Return True
    End Function

    Public Overridable Function BrowseNetconFile(ByVal defaultImportFilePath As String) As String
        ' An empty string is the same answer a cancelled browse gives in the Windows Forms
        ' version.
        Return ""
    End Function

    Public Overridable Function SelectFlowGroup(ByVal flowGroups As List(Of String)) As Integer
        ' Index 0 picks the first flow group in the list.
        Return 0
    End Function

    ''' <summary>
    ''' A link with no sources takes its entry's SourceTrafficType. A link with sources gets a type
    ''' only when all of them share one kind.
    ''' </summary>
    Public Sub ConvertLinkTrafficTypes(transytDataFile As DataFileTransyt)

        For Each linkIn As TRANSYTDataModel.TRANSYTData.Link In transytDataFile.TransytData.Network.Links.Links

            If linkIn.Sources.Sources.Count = 0 Then
                Select Case linkIn.Sources.Entry.SourceTrafficType.Value
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
                        linkIn.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Normal
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                        linkIn.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Bus
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                        linkIn.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Tram
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Pedestrian
                        linkIn.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian
                    Case Else
                        ' An unmapped value throws mid-loop, so links already processed keep their
                        ' new types and later links are untouched.
                        Throw New NotImplementedException("Unknown Traffic Type")
                End Select
            Else
                Dim hasNormal As Boolean = False
                Dim hasBus As Boolean = False
                Dim hasTram As Boolean = False
                Dim hasPedestrian As Boolean = False

                ' Repeated sources of the same kind set the same flag again, so they still count
                ' as one kind.
                For Each SourceIn In linkIn.Sources.Sources
                    Select Case SourceIn.SourceTrafficType.Value
                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal
                            hasNormal = True
                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                            hasBus = True
                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams
                            hasTram = True
                        Case TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Pedestrian
                            hasPedestrian = True
                        Case Else
                            Throw New NotImplementedException("Unknown Traffic Type")
                    End Select
                Next

                ' Exactly one flag set picks that type. For example, Normal plus Buses sources
                ' match no branch, and the link keeps its existing TrafficType.
                If hasNormal = True And hasBus = False And hasTram = False And hasPedestrian = False Then
                    linkIn.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Normal
                ElseIf hasNormal = False And hasBus = True And hasTram = False And hasPedestrian = False Then
                    linkIn.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Bus
                ElseIf hasNormal = False And hasBus = False And hasTram = True And hasPedestrian = False Then
                    linkIn.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Tram
                ElseIf hasNormal = False And hasBus = False And hasTram = False And hasPedestrian = True Then
                    linkIn.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian
                End If


            End If

        Next

    End Sub

End Class
End Namespace
