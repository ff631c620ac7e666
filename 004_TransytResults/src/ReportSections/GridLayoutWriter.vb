' Writes one report section for each grid layout that is marked for reports and included for the
' run set. For each layout it looks up the layout's XPath and finds the container node in the
' master file data. It then builds columns: one per identifiable ancestor, followed by the
' layout's own fields. For result paths it adds the time-segment selector to the path and the
' time-segment column before writing the grid.
Imports Framework.DataFileNS
Imports Framework.DataModel
Imports FrameworkGui.Reports.ReportWriters
Imports Utilities.DataModelUtilities

Namespace ReportSections
Friend Class GridLayoutWriter

  ''' <summary>
  ''' Only ancestors that have an index or a unique identity get a column, which selects the row's
  ''' ancestor of that schema type by name. Other ancestors give Nothing, and the caller skips them.
  ''' </summary>
  Private Shared Function ProduceCloneColumn(ByVal F As DataFile, ByVal e As Core.IModelObject) As GridWriter.GridColumn
    If TypeOf e Is IHasIndex Or TypeOf e Is Core.IUniquelyIdentified Then
      Return New GridWriter.GridColumn(String.Format("ancestor-or-self::{0}", e.Schema.Name), "", True, Nothing, "")
    Else
      Return Nothing
    End If
  End Function

  Public Shared Sub WriteLayouts(ByVal Info As ReportOutput.ReportContext, ByVal rs As FrameworkGui.Reports.ReportInputs.ReportRunSetItem, ByVal icomparer As IComparer(Of Core.IModelObject))
    Dim F As DataFile = rs.MasterFile.DataFile

    ' The time-segment column and its XPath suffix are created once and reused for every layout.
    Dim y = ReportSections.TimeSegmentColumnFactory.CreateTimeSegmentColumn(Info, rs, False)
    Dim LocationsColumn As GridWriter.GridColumn = y.Column
    Dim NameKey As String = y.XPathSelect

    'For each Layout:
    For Each LayoutKey As String In App.Managers.AppManagers.GridLayoutManager.AllLayouts

      If App.Managers.AppManagers.GridLayoutManager.IsUsedInReports(LayoutKey) AndAlso App.Base.UtilityRegistry.UtilReport.ShouldIncludeItem(LayoutKey, rs) Then

        Info._pageBreaks.BeginSection()
        'Section Heading
        ReportSections.SectionWriter.WriteSectionHeader(Info, LayoutKey)

        'Get location walk for the given layout, and the columns for that location walk.
        Dim Location_Walk As String = App.Managers.AppManagers.GridLayoutManager.GetXPath(LayoutKey)
        Dim sName As String = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode(Location_Walk).DisplayName
        Dim C As List(Of GridWriter.GridColumn) = New List(Of GridWriter.GridColumn)

        Dim LocationsContainer As Core.IModelObject = UtilDataModelXPathHelper.SelectNode(F.Data, Location_Walk)

        ' A layout whose path matches no node in this file still gets a section header, but no
        ' grid.
        If LocationsContainer IsNot Nothing Then
          'cloned columns
          For Each e As Core.IModelObject In UtilDataModelDisplay.GetAncestorChain(LocationsContainer, False)
            Dim col As GridWriter.GridColumn = ProduceCloneColumn(F, e)
            If col IsNot Nothing Then C.Add(col)
          Next

          'View settings columns
          For Each name As String In App.Managers.AppManagers.GridLayoutManager.GetLayoutFields(LayoutKey)
            C.Add(New GridWriter.GridColumn(name, "", False, Nothing, ""))
          Next

          'Locations column
          Dim L As List(Of GridWriter.GridColumn) = New List(Of GridWriter.GridColumn)

          ' The suffix is inserted only after /Results and /NetworkResults. A /TimeSegmentResults
          ' path gets the column without a rewritten path. For example, with suffix S, .../Results
          ' becomes .../ResultsS.
          If Location_Walk.Contains("/Results") Or Location_Walk.Contains("/NetworkResults") Or Location_Walk.Contains("/TimeSegmentResults") Then
            Location_Walk = Replace(Location_Walk, "/Results", "/Results" & NameKey)
            Location_Walk = Replace(Location_Walk, "/NetworkResults", "/NetworkResults" & NameKey)
            L.Add(LocationsColumn)
          End If


          GridWriter.WriteGrid(Info, rs, sName, UtilDataModelXPathHelper.SelectNodes(F.Data, Location_Walk), icomparer, L, C, Nothing, False, True, 0, BasicTableWriter.TableSectionMode.Full, "", False, False, False, False, "")


        End If
      End If
    Next

  End Sub

End Class
End Namespace
