' Builds composite demand sets for TRANSYT flow data by merging each flow item's stored XML from
' the component demand sets into the composite's own XML. UpdateCompositeDemandSet resolves the
' component sets and parses every stored fragment. It hands the composite fragment and its
' component fragments to the inherited MatchChildNodes. The overrides ApplyToMatchedNodes and
' GetNodeSelector supply the per-element merge rule (sum, maximum, first value, joined names or a
' forced setting) and the key used to pair elements. The merged XML is loaded back into the model
' object and stored, then fixed flows are realigned with their PCU values.
Imports System.Xml
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports App.Serialization
Imports App.Utilities
Imports TransytResults
Imports DemandSets
Imports Cpdm.Units

Namespace TransytAnalysis
    Class TransytFlowFile
        Inherits DemandDataSetManager

        Public Sub New(dataFileIn As Framework.DataFileNS.DataFile)
            MyBase.New(dataFileIn)
        End Sub

        Protected Overrides Function GetDataItems() _
            As IEnumerable(Of ISimpleDataSource)
            ' The data file must be a DataFileTransyt, or CType throws InvalidCastException; the
            ' groups are fetched afresh on each call, including each UpdateCompositeDemandSet run.
            Return DataItemFactory.GetDemandSetDataGroups(CType(DataFile, DataFileTransyt).TransytData)
        End Function

        Protected Overrides Function CreateDataItem(item As IHierarchyNode) _
            As ISimpleDataSource
            Return DataItemFactory.GetDemandSetDataGroup(item)
        End Function

        Protected Overrides Sub ApplyToMatchedNodes(compositeNode As XmlNode,
                                                    targetNodes As IList(Of XmlNode))
            Try
                ' Dispatch is by local name only, so a rule applies wherever the element sits
                ' unless the case checks its ancestors; names not listed leave the composite value
                ' untouched.
                Select Case compositeNode.LocalName
                    Case "NormalJourneyDist", "NormalJourneyTime", "AvgJourneyDist", "AvgJourneyTime", "BusJourneyDist",
                         "BusJourneyTime", "TramJourneyDist", "TramJourneyTime", "PedestrianJourneyDist",
                         "PedestrianJourneyTime", "NormalFlowVeh", "BusFlowVeh", "TramFlowVeh", "FixedFlow",
                         "NormalFlowPCU", "CalculatedTotalFlowPCU", "CalculatedTotalFlowVeh", "TramFlowPCU",
                         "BusFlowPCU", "UpstreamFlow", "PCUFactor"
                        'Copy from base data
                    Case "BusFlowInVeh", "TramFlowInVeh", "NormalFlowInVeh", "PedestrianFlowIn", "BusFlowInPCU",
                         "TramFlowInPCU", "NormalFlowInPCU", "TotalFlowInVeh", "TotalFlowInPCU",
                         "NormalCalculatedFlowVeh", "NormalCalculatedFlowPCU", "PedestrianCalculatedFlow"
                        Dim myTotal As Double = 0
                        For Each node As XmlNode In targetNodes
                            myTotal += XmlHelpers.UtilXmlIO.ReadDouble(node)
                        Next
                    Case "TotalFlowOutVeh", "TotalFlowOutPCU", "NormalFlowOutVeh", "NormalFlowOutPCU", "BusFlowOutVeh",
                         "BusFlowOutPCU", "TramFlowOutVeh", "TramFlowOutPCU", "PedestrianFlowOut",
                         "BusCalculatedFlowVeh", "BusCalculatedFlowPCU", "TramCalculatedFlowVeh", "TramCalculatedFlowPCU"
                        Dim myTotal As Double = 0
                        For Each node As XmlNode In targetNodes
                            myTotal += XmlHelpers.UtilXmlIO.ReadDouble(node)
                        Next
                    ' Written back as the sum of all sources, e.g. sources 100 and 250 give 350;
                    ' with no sources the result is 0.
                    Case "SourceFlow", "TotalFlow", "UniformFlow", "TotalFlowVeh", "TotalFlowPCU"
                        Dim myTotal As Double = 0
                        For Each node As XmlNode In targetNodes
                            myTotal += XmlHelpers.UtilXmlIO.ReadDouble(node)
                        Next
                        compositeNode.InnerText = XmlHelpers.UtilXmlIO.WriteDouble(myTotal)
                    Case "FixedFlowVeh", "FixedFlowPCU"
                        Dim myTotal As Double = 0
                        For Each node As XmlNode In targetNodes
                            myTotal += XmlHelpers.UtilXmlIO.ReadDouble(node)
                        Next
                        compositeNode.InnerText = XmlHelpers.UtilXmlIO.WriteDouble(myTotal)
                    ' Only summed when the grandparent is a Flowelement, so same-named elements
                    ' elsewhere keep the composite's own value.
                    Case "BusFlow", "PedestrianFlow", "TramFlow"
                        If compositeNode.ParentNode.ParentNode.Name = "Flowelement" Then
                            Dim myTotal As Double = 0
                            For Each node As XmlNode In targetNodes
                                myTotal += XmlHelpers.UtilXmlIO.ReadDouble(node)
                            Next
                            compositeNode.InnerText = XmlHelpers.UtilXmlIO.WriteDouble(myTotal)
                        End If
                    ' NormalFlow sits one level deeper than the bus, tram and pedestrian flows, so
                    ' the check is on the great-grandparent.
                    Case "NormalFlow"
                        If compositeNode.ParentNode.ParentNode.ParentNode.Name = "Flowelement" Then
                            Dim myTotal As Double = 0
                            For Each node As XmlNode In targetNodes
                                myTotal += XmlHelpers.UtilXmlIO.ReadDouble(node)
                            Next
                            compositeNode.InnerText = XmlHelpers.UtilXmlIO.WriteDouble(myTotal)
                        End If
                    ' Identity fields take the first source's text and stop; with no sources the
                    ' composite keeps its existing text.
                    Case "FlowMatrix", "FromLocation", "ToLocation"
                        For Each node As XmlNode In targetNodes
                            compositeNode.InnerText = node.InnerText
                            Exit For
                        Next
                    ' Position-wise sum of comma-separated lists, e.g. "1,2" and "3,4,5" give
                    ' "4,6,5"; the result is as long as the longest list.
                    Case "DIRECTFlows"
                        Dim myTotal As New List(Of Double)
                        For Each node As XmlNode In targetNodes
                            Dim flowList As New CommaSeparatedList(node, False)
                            Dim i As Integer = 0
                            For Each item As String In flowList.Items
                                ' Grow the totals as needed so shorter lists add only into the
                                ' leading positions.
                                If myTotal.Count <= i Then myTotal.Add(0)
                                myTotal(i) += XmlHelpers.UtilXmlIO.ParseDouble(item)
                                i += 1
                            Next
                        Next

                        Dim totalList As New CommaSeparatedList(False)
                        For Each Value As Double In myTotal
                            totalList.Add(XmlHelpers.UtilXmlIO.WriteDouble(Value))
                        Next

                        compositeNode.InnerText = totalList.ToString
                    ' The composite is forced to a fixed, direct profile whatever the sources
                    ' hold: calculated flow 0, allocation Fixed, percentage 0, profile DIRECT.
                    Case "CalculatedFlow"
                        compositeNode.InnerText = XmlHelpers.UtilXmlIO.WriteInteger(0)
                    Case "AutoCalculate"
                        'true only if all are true
                        Dim myAuto As Boolean = True
                        For Each node As XmlNode In targetNodes
                            If Not XmlHelpers.UtilXmlIO.ReadBoolean(node) Then
                                myAuto = False
                            End If
                        Next
                        compositeNode.InnerText = XmlHelpers.UtilXmlIO.WriteBoolean(myAuto)

                    Case "AllocationType"
                        compositeNode.InnerText = "Fixed"
                    Case "Percentage"
                        compositeNode.InnerText = XmlHelpers.UtilXmlIO.WriteInteger(0)
                    Case "ProfileType"
                        compositeNode.InnerText = "DIRECT"
                    Case "InitialQueue"
                        'take max
                        Dim myTotal As Double = 0
                        For Each node As XmlNode In targetNodes
                            myTotal = Math.Max(XmlHelpers.UtilXmlIO.ReadDouble(node), myTotal)
                        Next
                        compositeNode.InnerText = XmlHelpers.UtilXmlIO.WriteDouble(myTotal)
                    ' Distinct names in first-seen order joined by " / ", e.g. "A", "B", "A" give
                    ' "A / B"; no sources give an empty string.
                    Case "UniformFlowName"
                        Dim names As New List(Of String)
                        For Each node As XmlNode In targetNodes
                            If Not names.Contains(node.InnerText) Then
                                names.Add(node.InnerText)
                            End If
                        Next
                        Dim text As String = ""
                        If names.Count = 1 Then
                            text = names(0)
                        ElseIf names.Count > 1 Then
                            Dim isFirst As Boolean = True
                            For Each name As String In names
                                If Not isFirst Then text &= " / "
                                text &= name
                                isFirst = False
                            Next
                        End If
                        compositeNode.InnerText = text
                End Select

            Catch ex As Exception
                ' A bare Throw rethrows the same exception with its original stack trace.
                Throw
            End Try
        End Sub

        Protected Overrides Function GetNodeSelector(node As XmlNode) As String
            ' Flow elements are paired by their endpoints, e.g. FromLocation 1 and ToLocation 2
            ' give Flowelement[FromLocation='1'][ToLocation='2'].
            If node.LocalName = "Flowelement" Then
                Return "Flowelement" &
                    "[FromLocation='" & node.SelectSingleNode("FromLocation").InnerText & "']" &
                    "[ToLocation='" & node.SelectSingleNode("ToLocation").InnerText & "']"
            Else
                ' Elements carrying a TimeSegment attribute are paired per segment, e.g.
                ' Flow[@TimeSegment='2']; anything else falls back to the base selector.
                If Not node.Attributes Is Nothing Then
                    Dim cAttribute As XmlAttribute = node.Attributes("TimeSegment")
                    If Not cAttribute Is Nothing Then
                        Return String.Format("{0}[@TimeSegment='{1}']", node.LocalName, cAttribute.InnerText)
                    End If
                End If
                Return MyBase.GetNodeSelector(node)
            End If
        End Function

        ''' <summary>
        ''' For every data item that already holds data for the composite, each stored fragment is
        ''' rebuilt from the same fragment in every component demand set and written back only if it
        ''' changed.
        ''' </summary>
        Protected Overrides Sub UpdateCompositeDemandSet(
            compositeDemandSet As Framework.FrameworkData.IFrameworkDemandSet)
            'get demandsets to update node
            Dim demandSet As Framework.FrameworkData.IFrameworkDemandSet = compositeDemandSet
            Dim demandSets As New List(Of Framework.FrameworkData.IFrameworkDemandSet)
            ' Names come from the composite's CSV list; unresolved names and the composite itself
            ' are skipped, so a composite listing itself is not merged into itself.
            For Each ds As String In demandSet.DemandSets.ValueCsv
                Dim ds2 As Framework.FrameworkData.IFrameworkDemandSet = DataFile.DemandSetManager.FindDemandSet(ds, True)
                If ds2 IsNot Nothing AndAlso
                        ds2.Index.Value <> compositeDemandSet.Index.Value Then
                    demandSets.Add(ds2)
                End If
            Next

            For Each item In GetDataItems()
                ' Items without an entry for the composite index are left alone.
                If item.dataSimple.ContainsKey(compositeDemandSet.Index.Value) Then
                    Dim myItem As Dictionary(Of String, String) = item.dataSimple(compositeDemandSet.Index.Value)

                    Dim myNewItems As New Dictionary(Of String, String)
                    For Each flowItem As KeyValuePair(Of String, String) In myItem
                        Dim actual As XmlNode = ParseXmlFragment(flowItem.Value)

                        Dim myNewItem As New List(Of XmlNode)
                        For Each ds As Framework.FrameworkData.IFrameworkDemandSet In demandSets
                            ' Each component demand set is expected to hold an entry for this item
                            ' and this key.
                            Dim myItem2 As Dictionary(Of String, String) = item.dataSimple(ds.Index.Value)
                            Dim otherNode As XmlNode = ParseXmlFragment(myItem2(flowItem.Key))
                            myNewItem.Add(otherNode)
                        Next

                        ' The merge writes into actual; the result is then loaded, via its parent
                        ' node, into the item's model object and kept as XML text.
                        MatchChildNodes(actual, myNewItem)
                        LoadIntoItem(item.Parent, actual.ParentNode)
                        myNewItems.Add(flowItem.Key, actual.OuterXml)
                    Next

                    ' Changes are applied after the loop because myItem cannot be modified while
                    ' it is being enumerated; unchanged values are not touched.
                    For Each kvp As KeyValuePair(Of String, String) In myNewItems
                        If myItem(kvp.Key) <> kvp.Value Then
                            myItem.Remove(kvp.Key)
                            myItem.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    ' Runs once per item after all keys are merged, so fixed flows follow the
                    ' merged PCU values.
                    UpdateDefaultDataValues(item.Parent)

                End If
            Next

        End Sub

        ''' <summary>
        ''' For normal, bus and tram path flows, FixedFlow is set from the FixedFlowPCU value as a
        ''' FlowValue in Kind.Hours, e.g. FixedFlowPCU 120 makes FixedFlow 120; other model objects
        ''' are unchanged.
        ''' </summary>
        Private Sub UpdateDefaultDataValues(modelObject As IModelObject)
            'look to match vehicle and pcu flows
            If TypeOf modelObject Is ODMatrixPathsPathNormalFlows Then
                Dim normalFlow As ODMatrixPathsPathNormalFlows = CType(modelObject, ODMatrixPathsPathNormalFlows)
                normalFlow.FixedFlow.Value =
                    New FlowValue(XmlHelpers.UtilXmlIO.ParseDouble(normalFlow.FixedFlowPCU.ToXmlValue()),
                                  Cpdm.Units.Kind.Hours)
            End If
            ' Bus and tram flows get the same PCU-to-fixed copy; each check is independent, so
            ' only the matching type is changed.
            If TypeOf modelObject Is ODMatrixPathsPathBusFlows Then
                Dim myElement As ODMatrixPathsPathBusFlows = CType(modelObject, ODMatrixPathsPathBusFlows)
                myElement.FixedFlow.Value =
                    New FlowValue(XmlHelpers.UtilXmlIO.ParseDouble(myElement.FixedFlowPCU.ToXmlValue()), Cpdm.Units.Kind.Hours)
            End If
            If TypeOf modelObject Is ODMatrixPathsPathTramFlows Then
                Dim myElement As ODMatrixPathsPathTramFlows = CType(modelObject, ODMatrixPathsPathTramFlows)
                myElement.FixedFlow.Value =
                    New FlowValue(XmlHelpers.UtilXmlIO.ParseDouble(myElement.FixedFlowPCU.ToXmlValue()), Cpdm.Units.Kind.Hours)
            End If

        End Sub

    End Class
End Namespace
