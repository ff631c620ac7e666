' Moves an origin-destination flow matrix held by a link flow source toward observed link flows by
' repeated multiplicative scaling, damped by a step weight of 1/iteration. IterateToConvergence
' handles one observed path item at a time, writing the matrix back after each item. It stops when
' the largest single cell change over a pass falls below the threshold, or when the iteration cap
' is reached. RunIterativeAllocation chains every item's factor within each cell, writes the
' matrix once per iteration and ends by calling Recalculate. Both report progress through the
' status manager.
Namespace FlowAllocation
    Friend Class ConvergenceRunner
        Private _flowSource As ILinkFlowSource
        Private _timeSegment As Integer
        ''' <summary>
        ''' Hard cap on passes; both loops exit quietly when it is exceeded, converged or not.
        ''' </summary>
        Private Const MaxIterations As Integer = 5000
        ''' <summary>
        ''' Compared against the maximum cell change in IterateToConvergence but against an averaged
        ''' change in RunIterativeAllocation.
        ''' </summary>
        Private Const ConvergenceThreshold As Double = 0.005

        Public Sub New(ByVal datafileTransytIn As TRANSYT.DataFileNS.DataFileTransyt, ByVal odMatrixIn As TRANSYTDataModel.TRANSYTData.ODMatrix)

            ' Every later read and write of flows, ratios and exponents goes through this source.
            _flowSource = New TRANSYT.ODMU.ODMUMatrixForLocalFlowAllocation(datafileTransytIn, odMatrixIn)
            _timeSegment = datafileTransytIn.TimeSegmentManager.CurrentTimeSegment

        End Sub

        Public Sub IterateToConvergence()
            Dim pathItems As List(Of String) = _flowSource.PathItemsWithObservedFlows
            Dim convergence As Double
            Dim iteration As Integer = 1
            Do
                convergence = 0.0
                ' Iteration 1 gives weight 1, so cells take the fully scaled value; at iteration 4
                ' the weight is 0.25, so a cell becomes 0.75 of its old flow plus 0.25 of the
                ' scaled flow.
                Dim stepWeight As Double = 1.0 / iteration
                Dim previousFlows As List(Of List(Of Single)) = _flowSource.FlowValues
                Dim item As String
                For Each item In pathItems
                    ' Item throws KeyNotFoundException if the path item has no ratio.
                    Dim ratio As Single = _flowSource.LinkFlowRatios.Item(item)
                    Dim newFlows As List(Of List(Of Single)) = New List(Of List(Of Single))
                    Dim rowCount As Integer = _flowSource.FlowValues.Count - 1
                    For i As Integer = 0 To rowCount
                        Dim rowFlows As List(Of Single) = New List(Of Single)
                        Dim columnCount As Integer = _flowSource.FlowValues.Item(i).Count - 1
                        For j As Integer = 0 To columnCount
                            Dim flow As Single = _flowSource.FlowValues.Item(i).Item(j)
                            ' Exponents are looked up by 1-based row and column keys given as
                            ' strings.
                            Dim exponents As Dictionary(Of String, Single) = _flowSource(CStr(i + 1), CStr(j + 1))
                            ' An empty exponent set marks a cell that no path item affects, so its
                            ' flow is carried over unchanged.
                            If exponents.Count = 0 Then
                                rowFlows.Add(flow)
                            Else
                                ' A non-empty set that lacks this item throws here instead of
                                ' skipping the cell.
                                Dim exponent As Single = exponents.Item(item)
                                ' Example: flow 100, ratio 1.21 and exponent 0.5 give 110; at
                                ' iteration 2 the blended result is 105.
                                Dim scaledFlow As Single = CSng(flow * CDbl(ratio) ^ CDbl(exponent))
                                rowFlows.Add(CSng((1.0 - stepWeight) * flow + stepWeight * scaledFlow))
                            End If
                        Next

                        newFlows.Add(rowFlows)
                    Next

                    ' Writing back inside the item loop means each following item scales flows
                    ' already adjusted by the items before it.
                    _flowSource.SetFlowValues(newFlows)
                Next

                ' The measure is the largest absolute cell change across the whole pass.
                convergence = Me.CompareMatrices(previousFlows, _flowSource.FlowValues)
                ' The message shows the current iteration next to the cap.
                App.Common.AppState.StatusManager.ShowStatus(Localisation.Translator.Translate(String.Concat(New String() {"Convergence Factor:", CStr(CSng(convergence)), ", Steps remaining:", CStr(iteration), "/", CStr(MaxIterations)})), True)
                If convergence < ConvergenceThreshold Then
                    Exit Do
                End If
                iteration = iteration + 1
                If iteration > MaxIterations Then
                    Exit Do
                End If
            Loop

        End Sub

        Private Function CompareMatrices(ByVal previousFlows As List(Of List(Of Single)), ByVal currentFlows As List(Of List(Of Single))) As Single
            ' The width check looks only at each matrix's first row. An empty previous matrix
            ' makes First throw InvalidOperationException before the emptiness check below is
            ' reached.
            If previousFlows.Count <> currentFlows.Count Or previousFlows.First.Count <> currentFlows.First.Count Then
                Throw New ArgumentException("Can't compare matrices of different dimensions")
            End If
            If previousFlows.Count = 0 Or currentFlows.Count = 0 Then
                Throw New ArgumentException("Matrices can't be empty")
            End If
            Dim rowCount As Integer = previousFlows.Count - 1
            Dim columnCount As Integer = previousFlows.First.Count - 1
            Dim maxDifference As Single = 0
            For i As Integer = 0 To rowCount
                For j As Integer = 0 To columnCount
                    Dim difference As Single = Math.Abs(currentFlows.Item(i).Item(j) - previousFlows.Item(i).Item(j))
                    maxDifference = If(difference > maxDifference, difference, maxDifference)
                Next

            Next

            Return maxDifference
        End Function

        Public Sub RunIterativeAllocation()
            Dim adjustedFlow As Single
            Dim pathItems As List(Of String) = _flowSource.PathItemsWithObservedFlows
            Dim convergence As Double
            Dim iteration As Integer = 1
            Do
                convergence = 0.0
                Dim newFlows As List(Of List(Of Single)) = New List(Of List(Of Single))()
                Dim rowCount As Integer = _flowSource.FlowValues.Count - 1
                For i As Integer = 0 To rowCount
                    Dim rowFlows As List(Of Single) = New List(Of Single)()
                    Dim columnCount As Integer = _flowSource.FlowValues.Item(i).Count - 1
                    For j As Integer = 0 To columnCount
                        Dim flow As Single = _flowSource.FlowValues.Item(i).Item(j)
                        Dim originalFlow As Single = flow
                        Dim currentFlow As Single = originalFlow
                        Dim exponents As Dictionary(Of String, Single) = _flowSource(CStr(i + 1), CStr(j + 1))
                        Dim ratios As Dictionary(Of String, Single) = _flowSource.LinkFlowRatios
                        ' Items with an exponent for this cell multiply the running flow in turn.
                        ' Example: 100 scaled by ratio 1.2 and then by 0.9, both with exponent 1,
                        ' gives 120 and then 108.
                        For Each pathItem As String In pathItems
                            If Not exponents.ContainsKey(pathItem) Then
                                adjustedFlow = currentFlow
                            Else
                                Dim exponent As Single = exponents.Item(pathItem)
                                Dim ratio As Single = ratios.Item(pathItem)
                                adjustedFlow = CSng(currentFlow * CDbl(ratio) ^ CDbl(exponent))
                                currentFlow = adjustedFlow
                            End If
                        Next
                        Dim stepWeight As Double = 1.0 / iteration
                        ' Blending uses the cell's flow from the start of the iteration, not any
                        ' value written during it.
                        flow = CSng((1.0 - stepWeight) * originalFlow + stepWeight * adjustedFlow)
                        ' Multiplying by the row count, adding the change and dividing again
                        ' amounts to the sum of absolute changes divided by the row count. With 4
                        ' rows, changes of 2 and 6 give 0.5 and then 2.0.
                        convergence *= _flowSource.FlowValues.Count
                        convergence += Math.Abs(originalFlow - flow)
                        convergence /= _flowSource.FlowValues.Count
                        rowFlows.Add(flow)
                    Next

                    newFlows.Add(rowFlows)
                Next

                ' One write per iteration, so every cell in a pass is computed from the previous
                ' iteration's matrix.
                _flowSource.SetFlowValues(newFlows)
                App.Common.AppState.StatusManager.ShowStatus(Localisation.Translator.Translate(String.Concat(New String() {"Convergence Factor:", CStr(CSng(convergence)), ", Steps remaining:", CStr(iteration), "/", CStr(MaxIterations)})), True)
                If convergence < ConvergenceThreshold Then
                    Exit Do
                End If
                iteration = iteration + 1
                If iteration > MaxIterations Then
                    Exit Do
                End If
            Loop

            ' Runs once after the loop, whether it converged or hit the cap.
            _flowSource.Recalculate()

        End Sub

        ''' <summary>
        ''' Read straight from the flow source on each access.
        ''' </summary>
        Public ReadOnly Property LinkFlowRatios() As Dictionary(Of String, Single)
            Get
                Return _flowSource.LinkFlowRatios

            End Get
        End Property

        Public ReadOnly Property LinkFlows() As Dictionary(Of String, FrameworkModelUnits.Flow.UnitFlowPCU)
            Get
                Return _flowSource.LinkFlows

            End Get
        End Property
    End Class
End Namespace
