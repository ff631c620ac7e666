' Supplies the network grid's filter menu and the items and columns each filter shows.
' GetFilterItems builds the menu, each real entry pairing a display style with a number in a
' FilterDefinition. GetSelectedItems turns a chosen index into model objects, resolving index 1 to
' the members of a collection. GetDataGridFields extends the base column list with a total-flow
' and a PCU-factor column per time segment for link source and link flow grids. The TRANSYT data
' file is reached by casting the generic data file, so these methods expect a DataFileTransyt.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataFileNS
Imports FrameworkGui.Controls.DataGridFileBound
Imports App.Base
Imports App.Common
Imports App.FileLoading
Imports App.TransytHelpers
Imports Core
Imports SchemaModel
Imports ActiveDataNavigation
Imports DataGridFiltering

Namespace App.Presentation

Friend Class NetworkFilterProvider
    Inherits FilterProviderBase

    Public Overrides Function GetFilterItems(dataFile As DataFile) As List(Of FilterProviderBase.IFilterItem)

        ' The refresh entry alone passes False and carries no FilterDefinition; the other entries
        ' pair a display style with the number 0 or 1.
        Return New List(Of FilterProviderBase.IFilterItem) From {
        New FilterProviderBase.FilterEntry("No Filter (default)",
                        "",
                        True,
                        New FilterDefinition(DisplayStyle.Solid, 0)),
        New FilterProviderBase.FilterSeparator(),
        New FilterProviderBase.FilterEntry("Current Collection only",
                        "",
                        True,
                        New FilterDefinition(DisplayStyle.Hidden, 1)),
        New FilterProviderBase.FilterSeparator(),
        New FilterProviderBase.FilterEntry("Refresh current filter/query",
                        "",
                        False,
                        Nothing),
        New FilterProviderBase.FilterSeparator(),
        New FilterProviderBase.FilterEntry("Show only items in current Diagram selection",
                        "",
                        True,
                        New FilterDefinition(DisplayStyle.Dashed, 0))
        }
    End Function

    Public Overrides Function GetSelectedItems(dataFile As DataFile, index As Int32, currentItems As List(Of IModelObject)) As List(Of IModelObject)
        Dim df As DataFileTransyt = DirectCast(dataFile, DataFileTransyt)
        Dim lookupIndex As Integer = index
        'pass as arg for clarity

        Dim resultList As New List(Of IModelObject)


        ' Only index 1 produces items; every other index returns an empty list.
        If lookupIndex = 1 Then
            Dim kindList As New List(Of DataItemKind)({DataItemKind.Collection}) ' get by label type
            ' A collection found by the selection utility is preferred. If none resolves to a
            ' Collection, the network's first collection is used, and a network with no
            ' collections yields an empty list.
            Dim filterResult As ActiveElement = UtilityRegistry.UtilSelection.ResolveSelection(df, Nothing, Nothing, kindList)
            Dim collectionToSelect As Collection = Nothing

            If filterResult IsNot Nothing Then
                collectionToSelect = TryCast(filterResult.DataNode, Collection)
            End If

            If collectionToSelect Is Nothing Then
                collectionToSelect = df.TransytData.Network.Collections.Collections.FirstOrDefault()
            End If


            If collectionToSelect IsNot Nothing Then

                ' Each stored entry is tried first as a traffic-stream id and then as a link. An
                ' entry matching neither is skipped, so the result can be shorter than the
                ' collection.
                For Each s As String In collectionToSelect.CollectionItems.ValueCsv
                    'Get TrafficStream from collection
                    Dim trafficStreamId As ArmTrafficStreamId = New ArmTrafficStreamId(s)
                    Dim stream As TrafficStream = df.TransytData.Network.FindTrafficStream(trafficStreamId)
                    If stream IsNot Nothing Then
                        resultList.Add(stream)
                    Else
                        'Get Link from collection
                        Dim foundLink As Link = df.TransytData.Network.FindLink(s)
                        If foundLink IsNot Nothing Then
                            resultList.Add(foundLink)
                        End If
                    End If
                Next
            End If



        End If

        Return resultList

    End Function

    Public Overrides Function GetDataGridFields(dataFile As DataFile, schema As SchemaElement) As List(Of DataGridXmlField)
        Dim dataGridFieldPropertyList As List(Of DataGridXmlField) = MyBase.GetDataGridFields(dataFile, schema)

        ' Only link source and link flow grids gain per-segment columns; each field path selects
        ' the Flows element by its TimeSegment attribute.
        If schema.Lookup = "*/TRANSYTNetwork/Links/Link/Sources/Source" Then
            Dim totalFlowBase As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode(String.Format("{0}/Flows/TotalFlow", schema.Lookup))
            Dim pcuFactorBase As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode(String.Format("{0}/Flows/PCUFactor", schema.Lookup))

            Dim timeSegments As Integer = dataFile.TimeSegmentManager.NumberOfTimeSegments
            ' The loop runs from 0 to the segment count inclusive and skips 0 only when there is a
            ' single segment. With one segment it adds columns for segment 1 only; with three it
            ' covers segments 0 to 3, eight columns in all.
            For i As Integer = 0 To timeSegments
                If Not ((i = 0) And (dataFile.TimeSegmentManager.NumberOfTimeSegments = 1)) Then
                    Dim newDisplayName As String

                    ' Each column name joins the schema node's display name with the formatted
                    ' segment, so both schema nodes must resolve for this step.
                    newDisplayName = String.Format("{0} {1}", totalFlowBase.DisplayName, dataFile.TimeSegmentManager.FormatTimeSegment(i, False))
                    dataGridFieldPropertyList.Add(New DataGridXmlField(String.Format("Flows[@TimeSegment='{0}']/TotalFlow", i), newDisplayName))

                    newDisplayName = String.Format("{0} {1}", pcuFactorBase.DisplayName, dataFile.TimeSegmentManager.FormatTimeSegment(i, False))
                    dataGridFieldPropertyList.Add(New DataGridXmlField(String.Format("Flows[@TimeSegment='{0}']/PCUFactor", i), newDisplayName))
                End If
            Next

        End If

        If schema.Lookup = "*/TRANSYTNetwork/Links/Link/Flows" Then
            Dim totalFlowBase As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode(String.Format("{0}/Flows/TotalFlow", schema.Lookup))
            Dim pcuFactorBase As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode(String.Format("{0}/Flows/PCUFactor", schema.Lookup))

            Dim timeSegments As Integer = dataFile.TimeSegmentManager.NumberOfTimeSegments
            For i As Integer = 0 To timeSegments
                If Not ((i = 0) And (dataFile.TimeSegmentManager.NumberOfTimeSegments = 1)) Then
                    Dim newDisplayName As String

                    newDisplayName = String.Format("{0} {1}", totalFlowBase.DisplayName, dataFile.TimeSegmentManager.FormatTimeSegment(i, False))
                    dataGridFieldPropertyList.Add(New DataGridXmlField(String.Format("Flows[@TimeSegment='{0}']/TotalFlow", i), newDisplayName))

                    newDisplayName = String.Format("{0} {1}", pcuFactorBase.DisplayName, dataFile.TimeSegmentManager.FormatTimeSegment(i, False))
                    dataGridFieldPropertyList.Add(New DataGridXmlField(String.Format("Flows[@TimeSegment='{0}']/PCUFactor", i), newDisplayName))
                End If
            Next
        End If

        If schema.Lookup = "*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing/Side/EntryLink/Flows" Then
            Dim totalFlowBase As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode(String.Format("{0}/Flows/TotalFlow", schema.Lookup))
        End If

        ' Base columns always come first, followed by any added time-segment columns.
        Return dataGridFieldPropertyList
    End Function
End Class
End Namespace
