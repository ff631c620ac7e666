' Builds one flow arrow from this box's location to each other location in the same local matrix.
' Locations whose first entry connection belongs to a pedestrian crossing are skipped. Each arrow
' receives editors for the normal, bus and tram PCU flows that the OD matrix holds for the current
' time segment.
Imports DataTypes
Imports ItemEditors
Imports TransytDiagram
Imports TransytResults

Namespace DiagramModel

    Public Class LocationFlowInfoBox
        Inherits FlowInfoBox

        Public Sub New(ByVal netconDataIn As TransytDiagramData, ByVal parentLocationIn As LocalLocation)
            MyBase.New(netconDataIn, parentLocationIn)
        End Sub

        Protected Overrides Sub BuildArrows()

            Dim currentTimeSegment As Integer = DiagramData3.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment
            Dim flowInfoArrowsTemp As New List(Of FlowInfoArrow)

            For Each currentLocation In LocalLocation.ParentLocalMatrix.Locations.Values

                ' A location with no entry connections is never skipped here.
                If currentLocation.EntryConnections.Count > 0 Then
                    If currentLocation.EntryConnections.First.Value.PedestrianCrossing IsNot Nothing Then
                        Continue For
                    End If
                End If

                Dim currentFromLocation As String = LocalLocation.ID
                Dim currentToLocation As String = currentLocation.ID

                ' This check stops an arrow from a location to itself.
                If currentFromLocation <> currentToLocation Then
                    ' Selects the matrix flow elements whose from and to IDs match this ordered
                    ' pair of locations.
                    Dim flowElements = LocalLocation.ParentLocalMatrix.xDataNodeItemOdMatrix.FlowMatrix.Flowelements.Where(Function(value1) value1.FromLocation.Value = currentFromLocation And value1.ToLocation.Value = currentToLocation)
                    ' Only the first matching element is used, indexed by the current time
                    ' segment. Every ordered pair of distinct locations needs a matching element,
                    ' because the members of flowsAndResults are read straight away.
                    Dim flowsAndResults As OdMatrixFlowResult = flowElements.Select(Function(value1) value1.FlowsAndResultss(currentTimeSegment)).FirstOrDefault()

                    Dim normalFlowPCU As FlowPcuNode = flowsAndResults.NormalFlowPCU
                    Dim busFlowPCU As FlowPcuNode = flowsAndResults.BusFlowPCU
                    Dim tramFlowPCU As FlowPcuNode = flowsAndResults.TramFlowPCU

                    Dim normalValidator As DataItemEditor = DataItemEditorFactory.Create(DiagramData3.DataFileTransyt, normalFlowPCU)
                    Dim busValidator As DataItemEditor = DataItemEditorFactory.Create(DiagramData3.DataFileTransyt, busFlowPCU)
                    Dim tramValidator As DataItemEditor = DataItemEditorFactory.Create(DiagramData3.DataFileTransyt, tramFlowPCU)

                    ' Each arrow points from this box to the other location and shows that pair's
                    ' three vehicle-kind flows.
                    flowInfoArrowsTemp.Add(New FlowInfoArrow(DiagramData3, Me, currentLocation, normalValidator, busValidator, tramValidator, True, False, False, True, False))
                End If
            Next

            ' The finished list replaces Arrows in one step, after every arrow has been built.
            Arrows = flowInfoArrowsTemp

        End Sub

    End Class

End Namespace
