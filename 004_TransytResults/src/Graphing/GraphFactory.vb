' Builds a sized graph control from a data file, an optional X parameter and a list of Y result
' targets. With no X parameter it draws a bar graph of each Y value across the visible time
' segments, which BuildSeries collects by swapping the time-segment index in each target's XPath.
' With an X parameter it sweeps the X value over a clone of the data file, rerunning the model at
' each step and adding one point per Y target to a matching scatter series. SetupGraph sets the
' axis scale, gridlines, titles and number formats first. The XY series list must stay in the same
' order as the Y targets, because points are paired with targets by position.
Imports Framework.DataFileNS
Imports Utilities
Imports OptimiserAnalysis
Imports App.Common
Imports App.Base
Imports App.Utilities
Imports DataEditorFields

Namespace Graphing
Module GraphFactory
    ''' <summary>
    ''' Returns a ctrGraphBar when XParameterIn is Nothing and a ctrGraphXY otherwise, sizing each
    ''' one before setup and rendering it before return. In the bar path the series are built with
    ''' Choice.Line whatever graphTypeIn is, and the render gets an empty title and empty axis
    ''' labels. The XY path uses the title and labels that SetupGraph returns.
    ''' </summary>
    Public Function CreateGraph(ByVal swTransytIn As ProgressReporting.ProgressReporter,
                                 ByVal SizeIn As Size,
                                 ByVal DataFileIn As Framework.DataFileNS.DataFile,
                                 ByVal XParameterIn As OptimiserAnalysis.XParameter,
                                 ByVal YParameterListIn As List(Of OptimiserAnalysis.ResultTarget),
                                 ByVal graphTypeIn As Choice) As ctrGraphBase
        Dim ReportGraphEntriesList As GraphSeriesList
        If XParameterIn Is Nothing Then
            Dim BarGraph = New ctrGraphBar
            BarGraph.Height = SizeIn.Height
            BarGraph.Width = SizeIn.Width
            GraphFactory.SetupGraph(DataFileIn, BarGraph, XParameterIn, YParameterListIn)
            ReportGraphEntriesList = GraphFactory.BuildSeries(swTransytIn, DataFileIn, Choice.Line, YParameterListIn)
            BarGraph.RenderGraph("", "", "", ReportGraphEntriesList)
            Return BarGraph
        Else
            Dim XYGraph As New ctrGraphXY
            XYGraph.Height = SizeIn.Height
            XYGraph.Width = SizeIn.Width
            Dim newGraphInfo As GraphBase
            newGraphInfo = GraphFactory.SetupGraph(DataFileIn, XYGraph, XParameterIn, YParameterListIn)
            Dim graphListIn As XYGraphSeriesList
            graphListIn = GraphFactory.CreateSeriesCollection(graphTypeIn, YParameterListIn)
            ' RunGraph fills graphListIn in place, so it must finish before RenderGraph below
            ' reads the series.
            GraphFactory.RunGraph(swTransytIn, DataFileIn, newGraphInfo, XParameterIn, YParameterListIn, graphListIn)
            XYGraph.RenderGraph(newGraphInfo.Title, newGraphInfo.XLabel, newGraphInfo.YLabel, graphListIn)
            Return XYGraph
        End If
    End Function

    ''' <summary>
    ''' Bundles the inputs into a GraphRunContext, shows a translated status message and disables
    ''' the status bar, then runs the whole sweep synchronously through GenerateGraphPoints.
    ''' </summary>
    Private Sub RunGraph(ByVal swTransytIn As ProgressReporting.ProgressReporter,
                                 ByVal DataFileIn As Framework.DataFileNS.DataFile,
                                 ByVal newGraphInfoIn As GraphBase,
                                 ByVal XParameterIn As OptimiserAnalysis.XParameter,
                                 ByVal YParameterListIn As List(Of OptimiserAnalysis.ResultTarget),
                                 ByVal graphListInIN As XYGraphSeriesList)

        Dim SetupInfo As New GraphRunContext(DataFileIn,
                                      XParameterIn,
                                      YParameterListIn,
                                      graphListInIN)
        Dim GraphTag As String = Localisation.Translator.Translate("Running graph")
        AppState.StatusManager.ShowStatus(GraphTag, True)
        AppState.StatusManager.DisableStatusBar = True
        GraphFactory.GenerateGraphPoints(swTransytIn, SetupInfo)

    End Sub

    ''' <summary>
    ''' Creates one ScatterSeries per Y target in list order, refreshing each target first and
    ''' taking its SimpleName and colour. GenerateGraphPoints relies on this order to pair series i
    ''' with Y target i.
    ''' </summary>
    Private Function CreateSeriesCollection(ByVal graphType As Choice, ByVal yParameterList As List(Of OptimiserAnalysis.ResultTarget)) As XYGraphSeriesList
        Dim graphListCollectionOut As New XYGraphSeriesList
        For Each objParameter As OptimiserAnalysis.ResultTarget In yParameterList
            objParameter.Refresh()
            Dim newGraphList As New ScatterSeries(graphType, objParameter.SimpleName)
            newGraphList.PointColour = objParameter.Colour
            graphListCollectionOut.Add(newGraphList)
        Next
        Return graphListCollectionOut
    End Function

    ''' <summary>
    ''' Returns True when every Y target reports the same units text as the first, and False at the
    ''' first mismatch. An empty or single-item list gives True.
    ''' </summary>
    Private Function HaveSameUnits(ByVal DataFileIn As Framework.DataFileNS.DataFile,
                                ByVal yParameterList As List(Of OptimiserAnalysis.ResultTarget)) As Boolean
        Dim firstUnits As String = Nothing
        For Each objParameter As OptimiserAnalysis.ResultTarget In yParameterList
            If firstUnits IsNot Nothing Then
                If objParameter.XSchemaNode(DataFileIn).GetUnitsText(objParameter.XSchemaNode) = firstUnits Then
                Else
                    Return False
                End If
            Else
                firstUnits = objParameter.XSchemaNode(DataFileIn).GetUnitsText(objParameter.XSchemaNode)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' When the units are shared, the vertical scale and horizontal gridlines are turned on,
    ''' because one scale then fits all series. With one Y target, the title fills the translated
    ''' "{0} against {1}" pattern with the Y and X names. With several targets, the title and the Y
    ''' axis name stay blank. With no X parameter the X name is empty, so the title has nothing
    ''' after "against".
    ''' </summary>
    Private Function SetupGraph(ByVal DataFileIn As Framework.DataFileNS.DataFile,
                            ByVal CTRGraphIn As ctrGraphBase,
                            ByVal XParameter As OptimiserAnalysis.XParameter,
                            ByVal YParameterList As List(Of OptimiserAnalysis.ResultTarget)) As GraphBase
        CTRGraphIn.KeyPosition = ctrGraphBase.LegendPosition.Right
        If GraphFactory.HaveSameUnits(DataFileIn, YParameterList) Then
            CTRGraphIn.ShowVerticalAxisScale = True
            CTRGraphIn.ShowHorizontalGridLines = True
        Else
            CTRGraphIn.ShowVerticalAxisScale = False
            CTRGraphIn.ShowHorizontalGridLines = False
        End If

        Dim XAxisName As String = ""
        If XParameter IsNot Nothing Then XAxisName = XParameter.SimpleName
        Dim YAxisName As String
        Dim Title As String
        If YParameterList.Count > 1 Then
            YAxisName = ""
            Title = ""
        Else
            YAxisName = YParameterList.Item(0).SimpleName
            Title = String.Format(Localisation.Translator.Translate("{0} against {1}"), YAxisName, XAxisName)
        End If

        CTRGraphIn.XAxisNumberFormat = GraphFactory.GetNumberFormat(XParameter)
        ' The Y axis takes the longest format string among the Y targets, so for example "0.000"
        ' wins over "0.0".
        CTRGraphIn.YAxisNumberFormat = GraphFactory.GetLongestNumberFormat(New List(Of OptimiserAnalysis.ParameterBase)(YParameterList))

        Return New GraphBase(Title, XAxisName, YAxisName)
    End Function

    ''' <summary>
    ''' Uses the parameter's schema number format when one is present, and otherwise the
    ''' application's default decimal-places format. A Nothing parameter, as in the bar path, also
    ''' gets the default.
    ''' </summary>
    Private Function GetNumberFormat(ByVal objParameter As OptimiserAnalysis.ParameterBase) As String
        If objParameter Is Nothing Then
            Return AppHost.ElvitroApplication.DecimalPlacesDisplayFormat
        Else
            If objParameter.XSchemaNode.NumberFormatPresent Then
                Return objParameter.XSchemaNode.NumberFormat
            Else
                Return AppHost.ElvitroApplication.DecimalPlacesDisplayFormat
            End If
        End If
    End Function

    ''' <summary>
    ''' Compares format strings by length only. A tie keeps the earlier string, and an empty list
    ''' returns an empty string.
    ''' </summary>
    Private Function GetLongestNumberFormat(ByVal yParameterList As List(Of OptimiserAnalysis.ParameterBase)) As String
        Dim maxLengthName As String = ""
        For Each parameterYVariable As OptimiserAnalysis.ParameterBase In yParameterList
            Dim newLengthName As String = GetNumberFormat(parameterYVariable)
            If newLengthName.Length > maxLengthName.Length Then maxLengthName = newLengthName
        Next
        Return maxLengthName
    End Function

    ''' <summary>
    ''' Walks up the parent chain to the first element carrying a TimeSegment attribute, returning
    ''' Nothing if the chain runs out first.
    ''' </summary>
    Private Function FindTimeSegmentElement(ByVal element As Core.IModelObject) As Core.IModelObject
        If Element Is Nothing Then
            Return Nothing
        ElseIf DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(Element, "@TimeSegment") IsNot Nothing Then
            Return Element
        Else
            Return GraphFactory.FindTimeSegmentElement(Element.Parent)
        End If
    End Function

    ''' <summary>
    ''' Pairs a time-segment legend text with one Y value; BuildSeries later matches GroupName
    ''' against GraphGroup names to place the value.
    ''' </summary>
    Private Class GroupValue
        Private m_GroupName As String
        Private m_Value As Double

        ReadOnly Property GroupName As String
            Get
                Return Me.m_GroupName
            End Get
        End Property

        ReadOnly Property Value As Double
            Get
                Return Me.m_Value
            End Get
        End Property

        Sub New(ByVal groupNameIn As String, ByVal valueIn As Double)
            Me.m_GroupName = groupNameIn
            Me.m_Value = valueIn
        End Sub

    End Class

    ''' <summary>
    ''' For each Y target tied to a time segment, gathers its value in every visible segment. It
    ''' then turns these into one GroupedSeries per target, with one GroupedPoint per segment. Only
    ''' Bar and Line produce a list; any other choice returns Nothing.
    ''' </summary>
    Public Function BuildSeries(ByVal swTransytIn As ProgressReporting.ProgressReporter,
                               ByVal DataFileIn As Framework.DataFileNS.DataFile,
                               ByVal graphTypeIn As Choice,
                               ByVal YParameterListIn As List(Of OptimiserAnalysis.ResultTarget)) As GraphSeriesList

        Dim NumberOfTimeSegments As Integer = DataFileIn.TimeSegmentManager.NumberOfTimeSegments
        ' The array's upper bound is the segment count, so indices 1 to NumberOfTimeSegments map
        ' directly to segment numbers and index 0 stays unused.
        Dim LegendDescriptions(NumberOfTimeSegments) As String

        Dim generatedGroupLists As New Dictionary(Of String, List(Of GraphFactory.GroupValue))

        For Each objParameter As OptimiserAnalysis.ResultTarget In YParameterListIn
            Dim element = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(DataFileIn.Data, objParameter.XPath)
            ' The target's own segment index comes from the nearest ancestor with a TimeSegment
            ' attribute. Targets with no such ancestor are skipped here and later get an empty
            ' series.
            Dim activeElement As Core.IModelObject = GraphFactory.FindTimeSegmentElement(element.Parent)

            If activeElement IsNot Nothing Then
                Dim tsIndex As Integer = DataModelUtilities.UtilDataModelIO.GetInt(DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(activeElement, "@TimeSegment"))

                Dim generatedGraphValues As New List(Of GraphFactory.GroupValue)
                For i As Integer = 1 To NumberOfTimeSegments
                    If (DataFileIn.TimeSegmentManager.ShouldShowSegment(i)) Then
                        LegendDescriptions(i) = DataFileIn.TimeSegmentManager.FormatTimeSegment(i, False)
                        Dim newGraphGroup As New GraphGroup(objParameter.DisplayName, i)
                        ' Swaps the segment filter in the XPath so the same field is read from
                        ' segment i. For example, with tsIndex 2 and i 3, [@TimeSegment='2']
                        ' becomes [@TimeSegment='3']. When the rewritten path finds nothing, that
                        ' segment adds no value.
                        Dim newXPath As String = Replace(objParameter.XPath, String.Format("[@TimeSegment='{0}']", tsIndex), String.Format("[@TimeSegment='{0}']", i))
                        Dim item As Core.IXmlTextSerializable = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(DataFileIn.Data, newXPath)
                        If item IsNot Nothing Then
                            Dim presentationStyle As String = PresentationRulesProvider.FieldPresentationStyleRules.BuildFieldFromItem(DataFileIn, item).OverrideText
                            ' Blank or numeric override text means the raw value is shown, so it
                            ' is read and converted for display. Any other override text is
                            ' plotted as 0.
                            If presentationStyle = "" Or IsNumeric(presentationStyle) Then
                                generatedGraphValues.Add(New GraphFactory.GroupValue(LegendDescriptions(i), ParameterValueReader.ConvertValue(DataFileIn, item, ResultTarget.ReadValue(item))))
                            Else
                                generatedGraphValues.Add(New GraphFactory.GroupValue(LegendDescriptions(i), 0))
                            End If
                        End If
                    End If
                Next

                ' Values are keyed by display name, so a later target with the same name keeps the
                ' first target's values.
                If generatedGroupLists.ContainsKey(objParameter.DisplayName) = False Then
                    generatedGroupLists.Add(objParameter.DisplayName, generatedGraphValues)
                End If
            End If
        Next

        If graphTypeIn = Choice.Bar Or graphTypeIn = Choice.Line Then
            Dim ReportGraphList As New GraphSeriesList
            Dim GraphGroupList As New List(Of GraphGroup)
            ' Makes one GraphGroup per segment slot, named by its legend text, in segment order.
            For i As Integer = 1 To LegendDescriptions.GetUpperBound(0)
                GraphGroupList.Add(New GraphGroup(LegendDescriptions(i), i))
            Next

            Dim firstUnits As String = Nothing
            For Each objParameter As OptimiserAnalysis.ResultTarget In YParameterListIn
                If firstUnits IsNot Nothing Then
                    If objParameter.XSchemaNode(DataFileIn).GetUnitsText(objParameter.XSchemaNode) = firstUnits Then
                    Else
                        Exit For
                    End If
                Else
                    firstUnits = objParameter.XSchemaNode(DataFileIn).GetUnitsText(objParameter.XSchemaNode)
                End If
            Next

            ' Every target gets a series even when it has no values, so the list holds one series
            ' per target in target order. Each value is attached to every group whose name equals
            ' its legend text. The first vector sits at height 0, and the second carries the value
            ' at the same x.
            For Each objParameter As OptimiserAnalysis.ResultTarget In YParameterListIn
                Dim newGraphList As New GroupedSeries(graphTypeIn, objParameter.DisplayName)
                newGraphList.PointColour = objParameter.Colour

                If generatedGroupLists.ContainsKey(objParameter.DisplayName) Then
                    For Each graphValue As GraphFactory.GroupValue In generatedGroupLists.Item(objParameter.DisplayName)
                        For Each Group As GraphGroup In GraphGroupList
                            If Group.Name = graphValue.GroupName Then newGraphList.Add(New GroupedPoint(New Framework.GenericClasses.Geometry.Vector3D(1, 0), New Framework.GenericClasses.Geometry.Vector3D(1, graphValue.Value), Group))
                        Next
                    Next
                End If

                ReportGraphList.Add(newGraphList)
            Next
            Return ReportGraphList
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Read-only bundle of the data file, X parameter, Y targets and series list, passed from
    ''' RunGraph into GenerateGraphPoints.
    ''' </summary>
    Private Class GraphRunContext
        Private m_datafile As Framework.DataFileNS.DataFile
        Private m_XParameter As OptimiserAnalysis.XParameter
        Private m_YParameterList As List(Of OptimiserAnalysis.ResultTarget)
        Private m_graphListCollection As XYGraphSeriesList

        ReadOnly Property DataFile As Framework.DataFileNS.DataFile
            Get
                Return Me.m_datafile
            End Get
        End Property

        ReadOnly Property XParameter As OptimiserAnalysis.XParameter
            Get
                Return Me.m_XParameter
            End Get
        End Property

        ReadOnly Property YParameterList As List(Of OptimiserAnalysis.ResultTarget)
            Get
                Return Me.m_YParameterList
            End Get
        End Property

        ReadOnly Property GraphListCollection As XYGraphSeriesList
            Get
                Return Me.m_graphListCollection
            End Get
        End Property

        Sub New(ByVal datafileIn As Framework.DataFileNS.DataFile,
                ByVal XParameterIn As OptimiserAnalysis.XParameter,
                ByVal YParameterListIn As List(Of OptimiserAnalysis.ResultTarget),
                ByVal graphListCollectionIn As XYGraphSeriesList)
            Me.m_datafile = datafileIn
            Me.m_XParameter = XParameterIn
            Me.m_YParameterList = YParameterListIn
            Me.m_graphListCollection = graphListCollectionIn
        End Sub
    End Class

    ''' <summary>
    ''' Holds one plotted point's display-converted X and Y, its validity and the series it was
    ''' added to.
    ''' </summary>
    Private Class PointResult
        Private _X As Double
        Private _Y As Double
        Private _Valid As Boolean
        Private _GraphList As GraphSeries

        ReadOnly Property X As Double
            Get
                Return Me._X
            End Get
        End Property

        ReadOnly Property Y As Double
            Get
                Return Me._Y
            End Get
        End Property

        ReadOnly Property Valid As Boolean
            Get
                Return Me._Valid
            End Get
        End Property

        ReadOnly Property GraphList As GraphSeries
            Get
                Return Me._GraphList
            End Get
        End Property

        Sub New(ByVal XValueIn As Double, ByVal YValueIn As Double, ByVal validIn As Boolean, ByVal GraphListIn As GraphSeries)
            Me._X = XValueIn
            Me._Y = YValueIn
            Me._Valid = validIn
            Me._GraphList = GraphListIn
        End Sub
    End Class

    ''' <summary>
    ''' Performs the X sweep on a clone of the data file, so the writes and runs touch only the
    ''' clone. The clone is disposed in Finally even when an error or a cancel ends the sweep.
    ''' </summary>
    Private Sub GenerateGraphPoints(ByVal swTransytIn As ProgressReporting.ProgressReporter,
                                 ByVal SetupInfoIn As GraphRunContext)

        'This subroutine records and stores by keeping the reference to the object that call it and then creating a string 
        ' from the reference and the parameter and time segment that we are interested in.
        'Then we change the data using the referenced object
        'Then we rerun the transyt file
        'This seems an effective way of generating graphs.

        Dim XParameter As OptimiserAnalysis.XParameter = SetupInfoIn.XParameter
        Dim REF_XVariable1 As String = XParameter.XPath 'This Reference string is used to work out what the reference to the object will be. 

        Dim REF_X As Double
        Dim REF_Index As Integer = 1
        Dim FirstRun As Boolean = True 'Used first time through the loop only.
        Dim dataFileClone As Framework.DataFileNS.DataFile = SetupInfoIn.DataFile.Clone

        Try
            '---- the code will loop through the intervals converting the data and the graphing every time. 

            REF_X = XParameter.Min
            UtilityRegistry.UtilGraph.ProcessDataFile(dataFileClone, XParameter.XElement)

            '---- First of all record all the possible steps in the range.
            Dim ListOfVariablesToMap As New List(Of Double)

            ' First builds the list of X values. The first pass keeps Min, and later passes use
            ' Min + Step × (index − 1). A value that overshoots Max is clamped to Max when the
            ' previous point was still below it. For example, Min 0, Max 10 and Step 4 give 0, 4,
            ' 8, 10. If Min is not below Max, the list stays empty and no run happens.
            While REF_X < XParameter.Max

                '---- Increment the value of REF_X to the next step.
                If FirstRun = False Then
                    REF_X = XParameter.Min + XParameter.Step * (REF_Index - 1)  'This generally gives the next step
                    ' With a whole-number step, when the range is not a multiple of the step but
                    ' the range plus one is, every point after Min is lowered by 1. For example,
                    ' Min 0, Max 9 and Step 2 give 0, 1, 3, 5, 7, 9.
                    If REF_X > XParameter.Min And XParameter.Step = Int(XParameter.Step) And Not (XParameter.Min - XParameter.Max) / XParameter.Step = Int((XParameter.Min - XParameter.Max) / XParameter.Step) And (XParameter.Min - 1 - XParameter.Max) / XParameter.Step = Int((XParameter.Min - 1 - XParameter.Max) / XParameter.Step) Then
                        REF_X = REF_X - 1
                    Else
                        REF_X = REF_X
                    End If
                    If REF_X > XParameter.Max Then
                        If REF_X - XParameter.Step < XParameter.Max Then 'If there are some points left to do, then do them and include the max.
                            REF_X = XParameter.Max
                        Else
                            Exit While
                        End If
                    End If
                Else
                    FirstRun = False
                End If

                ListOfVariablesToMap.Add(REF_X)

                REF_Index += 1
            End While

            ' The fixed seed makes the visiting order the same on every run for the same list of
            ' values.
            Dim myOptimisationSwRandom As New Random(0)
            Dim FirstRunWithMax As Boolean = False
            Dim SecondRunWithMin As Boolean = False
            REF_Index = 0
            Dim totalNumberOfPoints As Integer = ListOfVariablesToMap.Count * 3
            Dim swTransyt As ProgressReporting.ProgressReporter = New ProgressReporting.ProgressReporter(swTransytIn, XParameter.NoOfPoints, "")
            While ListOfVariablesToMap.Count > 0
                ' Converting NextDouble × (Count − 1) to Integer rounds it, giving an index from 0
                ' to Count − 1. The first pick is forced to index 0, which holds Min, and the
                ' second to the last index, which holds the last generated value. After that, the
                ' remaining values are taken in random order.
                Dim REF_C_Random As Integer = myOptimisationSwRandom.NextDouble * (ListOfVariablesToMap.Count - 1)

                If Not FirstRunWithMax Then
                    FirstRunWithMax = True
                    REF_C_Random = 0
                ElseIf Not SecondRunWithMin Then
                    SecondRunWithMin = True
                    REF_C_Random = ListOfVariablesToMap.Count - 1   'First run with max value and second with min value so that easier to read as data is evaluated. 
                End If

                REF_X = ListOfVariablesToMap(REF_C_Random)
                ListOfVariablesToMap.RemoveAt(REF_C_Random)

                ' Cancellation is checked after a value is removed from the list and before the
                ' model runs, so a cancel leaves the points already plotted.
                If swTransyt.CancellationPending Then Exit While
                '---- now only collect the values in the data based on the selection box.
                Dim modelVariable As Core.IXmlTextSerializable = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(dataFileClone.Data, REF_XVariable1)
                ' The X value is written into the clone at the X parameter's XPath, then the
                ' system is refreshed so the run sees the new value.
                DataModelUtilities.UtilDataModelIO.SetDouble(modelVariable, REF_X)
                Dim allPointsValid As Boolean = True
                dataFileClone.RefreshSystem(True, Nothing, False)

                ' A failed run does not stop the sweep: the points for this X value are still
                ' added but marked invalid.
                If Not dataFileClone.Runner.Execute(True, Animation.ModelRunner.RunMode.Interactive, False, swTransyt, True) Then
                    allPointsValid = False
                End If

                'REF_OBJ_TWO is used as the index to the graph that we want to draw this line on.  Used to increase the index of the currently running graph
                '---- run each of the collection of parameters against the current value of the parameter.
                If SetupInfoIn.GraphListCollection IsNot Nothing Then
                    Dim REF_OBJ_TWO As Integer = 0
                    For Each Graph As GraphSeries In SetupInfoIn.GraphListCollection.Items

                        ' Series and Y targets are paired by position, so GraphListCollection must
                        ' hold one series per Y target in the same order, as
                        ' CreateSeriesCollection builds it.
                        Dim REF_PARAMETER_YVariable1 As String = SetupInfoIn.YParameterList(REF_OBJ_TWO).XPath
                        ' REF_Index counts the X values already processed, measured against
                        ' NoOfPoints. For example, with NoOfPoints 10, the fourth X value reports
                        ' 30 and "Graphing (4/10)".
                        swTransyt.ReportProgress(REF_Index / XParameter.NoOfPoints * 100, String.Format(Localisation.Translator.Translate("Graphing ({0}/{1})"), REF_Index + 1, XParameter.NoOfPoints))
                        GraphFactory.AddGraphPoint(swTransyt, dataFileClone, Graph, REF_XVariable1, REF_X, REF_PARAMETER_YVariable1, XParameter, SetupInfoIn.YParameterList(REF_OBJ_TWO), allPointsValid)
                        REF_OBJ_TWO += 1

                    Next
                    REF_Index += 1
                End If
            End While

        Finally
            If dataFileClone IsNot Nothing Then DirectCast(dataFileClone, IDisposable).Dispose()
        End Try

    End Sub

    'This function returns the value of the Y parameter at a given value of an x parameter
    Private Function AddGraphPoint(ByVal swTransytIn As ProgressReporting.IWorkerBase, ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal graphListIn As GraphSeries, ByVal VariableXPath As String, ByVal VariableXValue As Double, ByVal VariableYXPath As String, ByVal XParameterIn As OptimiserAnalysis.XParameter, ByVal YParameterIn As OptimiserAnalysis.ResultTarget, ByVal allPointsValidIn As Boolean) As GraphFactory.PointResult

        'Called Y but parameters not restricted to Y and X only.
        Dim variableX As Core.IXmlTextSerializable = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(dataFileIn.Data, VariableXPath)
        Dim variableY As Core.IXmlTextSerializable = DataModelUtilities.UtilDataModelXPathHelper.SelectNode(dataFileIn.Data, VariableYXPath)

        ' Reads the Y result after the run. NaN or infinity becomes 0 and marks this point
        ' invalid; allPointsValidIn is ByVal, so other series at the same X are unaffected.
        Dim variableYValue As Double = ResultTarget.ReadValue(variableY)
        If Double.IsNaN(variableYValue) Or Double.IsInfinity(variableYValue) Then
            variableYValue = 0
            allPointsValidIn = False
        End If

        '---- Use x schema node to work out the decimal places to round the value to.
        Dim DPX As Double = XParameterIn.XSchemaNode(dataFileIn).ToDisplayValue(variableX, dataFileIn, VariableXValue)
        Dim DPY As Double = YParameterIn.XSchemaNode(dataFileIn).ToDisplayValue(variableY, dataFileIn, variableYValue)

        ' Label text follows the same rule as GetNumberFormat: the schema format when present,
        ' otherwise the default, applied to X and Y separately.
        Dim Xformatting As String = AppHost.ElvitroApplication.DecimalPlacesDisplayFormat
        If XParameterIn.XSchemaNode.NumberFormatPresent Then Xformatting = XParameterIn.XSchemaNode.NumberFormat

        Dim Yformatting As String = AppHost.ElvitroApplication.DecimalPlacesDisplayFormat
        If YParameterIn.XSchemaNode.NumberFormatPresent Then Yformatting = YParameterIn.XSchemaNode.NumberFormat

        'Adds in the point.
        graphListIn.Add(New DataPoint(New Framework.GenericClasses.Geometry.Vector3D(DPX, DPY, 0), DPX.ToString(Xformatting), DPY.ToString(Yformatting), allPointsValidIn, New Colour(YParameterIn.Colour)))

        Dim returnValue As New GraphFactory.PointResult(DPX, DPY, allPointsValidIn, graphListIn)
        Return returnValue


    End Function

End Module
End Namespace
