' For each target, finds the time segment its result belongs to, then reads the same result in
' every shown segment by rewriting the segment number in its XPath. The readings are stored under
' the target's display name. They are then drawn either as grouped series on a time graph form,
' with one group per segment, or as rows of an HTML table. Cells whose field shows text show
' blank, and non-finite values show an asterisk.
Imports Framework

Namespace OptimiserAnalysis
''' <summary>
''' Shows the chosen targets across time segments. Graph choices Bar and Line give a grouped
''' graph; any other choice gives an HTML table.
''' </summary>
Friend Class TimeGraphBuilder

#Region "Support classes"

  Private Class TimeGraphPoint
    ReadOnly Property GroupName() As String
    ReadOnly Property Value() As Double
    ReadOnly Property DisplayValue() As String

    Sub New(ByVal groupNameIn As String, ByVal valueIn As Double, ByVal displayValueIn As String)
      Me.GroupName = groupNameIn
      Me.Value = valueIn
      Me.DisplayValue = displayValueIn

      ' The builder replaces NaN and infinity with 0 before constructing a point, so its own
      ' points never reach this throw.
      If Double.IsNaN(Value) Or Double.IsInfinity(Value) Then
        Throw New ArgumentException("Time graph Point is Invalid")
      End If

    End Sub

  End Class

#End Region

  Public Shared Sub BuildTimeGraph(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal graphType As Graphing.Choice, ByVal targets As Generic.List(Of ResultTarget), ByVal floating As Boolean)
    Dim i As Integer
    Dim ints As Integer = dataFile.TimeSegmentManager.NumberOfTimeSegments
    ' Sized ints + 1 so that indices 1 to ints match segment numbers; index 0 is unused. Entries
    ' for segments where ShouldShowSegment is false stay Nothing.
    Dim array As String() = New String(ints) {}
    Dim dictionary As New Generic.Dictionary(Of String, Generic.List(Of TimeGraphPoint))

    For Each target As ResultTarget In targets
      ' The search starts at the result's parent and climbs until it finds a node with a
      ' TimeSegment attribute; a target with no such ancestor gets no points.
      Dim segmentNode As Core.IModelObject = FindTimeSegmentNode(Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(dataFile.Data, target.XPath).Parent)
      If segmentNode IsNot Nothing Then
        Dim segment As Integer = Utilities.DataModelUtilities.UtilDataModelIO.GetInt(Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(segmentNode, "@TimeSegment"))
        Dim points As New Generic.List(Of TimeGraphPoint)
        For i = 1 To ints
          If dataFile.TimeSegmentManager.ShouldShowSegment(i) Then
            array(i) = dataFile.TimeSegmentManager.FormatTimeSegment(i, False)
            Dim timeGroup As New Graphing.GraphGroup(target.DisplayName, i)
            ' Relies on the XPath holding the segment in exactly this form: with segment 2 and i =
            ' 3, "...[@TimeSegment='2']/X" becomes "...[@TimeSegment='3']/X". If that text is not
            ' found, every segment reads the same element.
            Dim segmentXPath As String = Replace(target.XPath, String.Format("[@TimeSegment='{0}']", segment), String.Format("[@TimeSegment='{0}']", i))
            Dim element As Core.IXmlTextSerializable = Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectValue(dataFile.Data, segmentXPath)
            If element IsNot Nothing Then
              Dim fieldData = DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules.BuildFieldFromItem(dataFile, element)
              Dim str As String = fieldData.OverrideText
              ' A non-numeric OverrideText means the field shows text instead of a number, so the
              ' cell stays blank with a value of 0.
              If str = "" Or IsNumeric(str) Then
                Dim numberFormat As String = OptimiserAnalysis.frmGraph.NumberFormatOf(target)
                Dim value As Double = ParameterValueReader.ConvertValue(dataFile, element, ResultTarget.ReadValue(element))
                Dim displayValue As String = value.ToString(numberFormat)
                ' Non-finite values become 0 with an asterisk, so TimeGraphPoint accepts them.
                If Double.IsNaN(value) Or Double.IsInfinity(value) Then
                  value = 0
                  displayValue = "*"
                End If
                ' Points are added only for shown segments, in segment order, so the HTML rows
                ' line up with the header columns.
                points.Add(New TimeGraphPoint(array(i), value, displayValue))
              Else
                points.Add(New TimeGraphPoint(array(i), 0, "&nbsp;"))
              End If
            Else
              points.Add(New TimeGraphPoint(array(i), 0, "&nbsp;"))
            End If
          End If
        Next
        ' When two targets share a display name, only the first target's points are kept, and both
        ' rows or series use them.
        If Not dictionary.ContainsKey(target.DisplayName) Then dictionary.Add(target.DisplayName, points)
      End If
    Next


    If graphType = Graphing.Choice.Bar Or graphType = Graphing.Choice.Line Then
      Dim seriesList As Graphing.GraphSeriesList = New Graphing.GraphSeriesList

      Dim groups As New Generic.List(Of Graphing.GraphGroup)
      ' Creates one group per segment index, including hidden segments whose label is Nothing;
      ' points are matched to groups by label text further down.
      For i = 1 To array.GetUpperBound(0)
        groups.Add(New Graphing.GraphGroup(array(i), i))
      Next

      ' True only when every target resolves to the same schema name. The result is handed to
      ' ShowSeries with the series.
      Dim sameSchema As Boolean = True
      Dim schemaName As String = Nothing
      For Each target As ResultTarget In targets
        If schemaName IsNot Nothing Then
          ' Compares each target's units text with the first target's; an empty target list leaves
          ' sameSchema True.
          If target.XSchemaNode(dataFile).GetUnitsText(target.XSchemaNode) = schemaName Then Continue For
          sameSchema = False
          Exit For
        End If
        schemaName = target.XSchemaNode(dataFile).GetUnitsText(target.XSchemaNode)
      Next

      For Each target As ResultTarget In targets
        Dim series As New Graphing.GroupedSeries(graphType, target.DisplayName)
        series.PointColour = target.Colour
        If dictionary.ContainsKey(target.DisplayName) Then
          For Each point As TimeGraphPoint In dictionary.Item(target.DisplayName)
            For Each graphGroup As Graphing.GraphGroup In groups
              If graphGroup.Name = point.GroupName Then
                ' Each point is added to every group whose name equals its segment label.
                series.Add(New Graphing.GroupedPoint(New GenericClasses.Geometry.Vector3D(1, 0), New GenericClasses.Geometry.Vector3D(1, point.Value), graphGroup, True))
              End If
            Next
          Next
        End If
        seriesList.Add(series)
      Next


      Dim frm As OptimiserAnalysis.frmTimeGraph = FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(dataFile, GetType(OptimiserAnalysis.frmTimeGraph), True, True, True)
      If floating Then
        ' Floating detaches the form from its MDI parent and makes it 60% opaque.
        frm.MdiParent = Nothing
        frm.Opacity = 0.6
      End If
      frm.Refresh()
      frm.ShowSeries(seriesList, graphType, sameSchema)
    Else



      Dim html As String = ""
      html &= "<STYLE type='text/css'>"
      html &= "BODY {background-color:white;font-family: Verdana;font-size: 9px;}"
      html &= "TABLE {font-family: Verdana;font-size: 10px; border-collapse:collapse;}"
      html &= "TD {padding: 2px 4px 2px 4px;border:1px solid Gray;text-align: center;}"
      html &= "TH {padding: 2px 8px 2px 8px;border:1px solid Gray;text-align: center;font-size:9px;background-color:#eeeeff; }"
      html &= ".thickrightborder {border-right:2px solid gray;}"
      html &= ".thickleftborder {border-left:2px solid gray;}"
      html &= ".thickleftrightborder {border-left:2px solid gray;border-right:2px solid gray;}"
      html &= "tr.thickbottomborder td {border-bottom:2px solid gray;}"
      html &= "</STYLE>"

      html &= "<HTML><BODY><TABLE><TR><TH>&nbsp;</TH>"
      ' Header cells use the same shown-segment test as the point loop, so columns and cells line
      ' up.
      For i = 1 To ints
        If dataFile.TimeSegmentManager.ShouldShowSegment(i) Then
          html &= "<TH align='left' color=red>" & array(i) & "</TH>"
        End If
      Next
      html &= "</TR>"
      For Each target As ResultTarget In targets
        html &= "<TR>"
        html &= "<TH style='text-align:left;font-weight:normal;'>" & target.DisplayName & "</TH>"

        If dictionary.ContainsKey(target.DisplayName) Then
          For Each point As TimeGraphPoint In dictionary.Item(target.DisplayName)
            html &= "<TD>" & point.DisplayValue & "</TD>"
          Next
        Else
          ' A target with no time segment ancestor gets a ? cell for each shown segment.
          For i = 1 To ints
            If dataFile.TimeSegmentManager.ShouldShowSegment(i) Then
              html &= "<TD>?</TD>"
            End If
          Next
        End If

        html &= "</TR>"

      Next

      html &= "</TABLE></BODY></HTML>"

      ' Shows the assembled HTML in a results window titled with the translated "Time Values".
      Dim resultsForm As New frmOptimiserResults(dataFile, html)
      resultsForm.Text = Localisation.Translator.Translate("Time Values")
      resultsForm.ShowWindow()

    End If

  End Sub

  Private Shared Function FindTimeSegmentNode(ByVal node As Core.IModelObject) As Core.IModelObject
    If node Is Nothing Then Return Nothing
    If Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectAttribute(node, "@TimeSegment") IsNot Nothing Then Return node
    Return FindTimeSegmentNode(node.Parent)
  End Function

End Class
End Namespace
