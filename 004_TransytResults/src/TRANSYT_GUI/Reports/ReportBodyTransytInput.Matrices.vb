' Writes the matrix sections of the input report for local OD matrices and wide-area assignment
' matrices. Both writers take the same steps in the same order: a header carrying the matrix ID, a
' grid of the matrix's own settings, a grid of its locations, and then its flows. WriteLocations
' and WriteMatrixFlows are shared by both writers. The flows are written once for each reported
' time segment apart from segment 0, and each flow table is titled after the matrix.
Imports FrameworkGui.Reports.ReportInputs
Imports FrameworkGui.Reports.ReportWriters
Imports FrameworkGui.Reports.ReportWriters.BasicTableWriter
Imports FrameworkGui.Reports.ReportWriters.GridWriter
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.Utilities
Imports Localisation.Translator
Imports Core
Imports App.Common
Imports ReportOutput
Imports ReportSections
Imports TransytResults

Namespace TRANSYT_GUI.Reports
	Partial Public Class ReportBodyTransytInput

		''' <summary>
		''' A local OD matrix: its settings, its locations and its input flows in each reported time
		''' segment.
		''' </summary>
		Private Shared Sub WriteODMatrix(context As ReportContext, runSetItem As ReportRunSetItem, matrix As ODMatrix)
			' The ID is read through IUniquelyIdentified, so the cast throws InvalidCastException
			' if the matrix does not implement that interface.
			Dim name As String = CType(matrix, IUniquelyIdentified).UniqueID.Value
			SectionWriter.WriteSectionHeader(context, String.Format(Translate("Local OD Matrix {0}"), name))
			GridWriter.WriteItem(context, runSetItem, matrix)
			' The locations are copied into a new List(Of IModelObject) because that is the list
			' type the grid writer takes; the matrix's own collection is left unchanged.
			WriteLocations(context, runSetItem, New List(Of IModelObject)(matrix.Locations.Locations))
			WriteMatrixFlows(context, runSetItem, matrix.FlowMatrix, String.Format(Translate("Matrix {0}"), name))
		End Sub

		''' <summary>
		''' A wide-area assignment matrix, written as a local OD matrix is.
		''' </summary>
		Private Shared Sub WriteAssignmentMatrix(context As ReportContext, runSetItem As ReportRunSetItem, matrix As AssignmentMatrix)
			Dim name As String = matrix.UniqueID.Value
			SectionWriter.WriteSectionHeader(context, String.Format(Translate("Assignment Matrix {0}"), name))
			GridWriter.WriteItem(context, runSetItem, matrix)
			WriteLocations(context, runSetItem, New List(Of IModelObject)(matrix.Locations.Locations))
			WriteMatrixFlows(context, runSetItem, matrix.FlowMatrix, String.Format(Translate("Matrix {0}"), name))
		End Sub

		Private Shared Sub WriteLocations(context As ReportContext, runSetItem As ReportRunSetItem, locations As List(Of IModelObject))
			' With no locations, nothing is written, not even the grid title.
			If locations.Count = 0 Then Return
			' The single key column lists each location by its ID.
			Dim columns As New List(Of GridColumn) From {New GridColumn("ID", Translate("Location"), True, Nothing, "")}
			GridWriter.WriteGrid(context, runSetItem, Translate("Locations"), locations, AppHost.ElvitroApplication.ComparerUniversal, columns, Nothing, Nothing, False, False, 0, TableSectionMode.Full, "", False, False, False, False, "")
		End Sub

		''' <summary>
		''' The total normal flows of each time segment; the summary segment has no input flows.
		''' </summary>
		Private Shared Sub WriteMatrixFlows(context As ReportContext, runSetItem As ReportRunSetItem, flows As IFlowMatrix, titleName As String)
			For Each timeSegmentIndex As Integer In context._timeSegments.TimeSegments
				' Segment 0 is the summary segment and has no input flows. For reported segments
				' {0, 1, 2}, flows are written for segments 1 and 2 only.
				If timeSegmentIndex = 0 Then Continue For
				WriteInputInputFlows(context, runSetItem, timeSegmentIndex, flows, titleName, VehicleType.Kind0, -1)
			Next
		End Sub

	End Class
End Namespace
