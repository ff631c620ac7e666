' Renders two images per controller stream into a report: a phase timings diagram and a stage
' sequence diagram. Each method casts the run set item's master data file to a TRANSYT file, opens
' a page-break section and writes a translated header naming the stream. It then builds a
' SignalControllerModel for the stream, applies its first stage sequence and hands the model to a
' diagram object. ImageReport.CreateImageOutputs supplies a list of formats, file names and sizes.
' The diagram saves one image per entry, and WriteImages places them in the report before the
' section closes.
Option Strict Off
Option Explicit On

Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS
Imports Framework.Utilities
Imports Localisation
Imports FrameworkGui.Reports.ReportInputs
Imports ReportOutput
Imports ReportSections
Imports PhaseTimingsViews
Imports SignalModel
Imports App.Startup
Imports LaneSimulationUi
Namespace TransytReports
Friend Class ControllerStreamDiagramReports

    ''' <summary>
    ''' Drawing options come partly from application settings and partly from the file's
    ''' model-and-results options, so the same stream can render differently under different
    ''' settings.
    ''' </summary>
    Public Shared Sub WritePhaseTimingsDiagram(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem, ByVal stream As ControllerStream)

        Dim transytFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
        ' The section opens with BeginSection and closes with EndSection below, so anything added to it
        ' belongs between the two calls.
        context._pageBreaks.BeginSection()

        SectionWriter.WriteTableHeader(context, String.Format(Translator.Translate("Phase Timings Diagram for Controller Stream {0}"), stream.UniqueID.Value), 2, True)

        Dim diagram As New DiagramPainter(DrawStyle.Highlighted)
        diagram.ShowPhaseTypes = AppState.settings.UsePhaseColours
        Dim controllerModel As New SignalControllerModel(transytFile, stream)
        ' The first stage sequence is applied before the model reaches the diagram, so the diagram
        ' shows that sequence; the stage sequence method below follows the same order.
        controllerModel.ApplyFirstStageSequence()
        diagram.Controller = controllerModel
        diagram.ListDelayItems = AppState.settings.PhaseTimingsDiagramShowLinkTrafficStreamIDs
        diagram.ShowAllIntergreens = AppState.settings.PhaseTimingsDiagramShowAllIntergreens
        diagram.ShowZeroIntergreens = AppState.settings.PhaseTimingsDiagramShowZeroLengthIntergreens
        diagram.ShowGapHatch = AppState.settings.PhaseTimingsDiagramShowPrecedingInterstages
        diagram.ShowEffectiveGreen = AppState.settings.PhaseTimingsDiagramShowEffectiveGreens
        diagram.ShowDelays = AppState.settings.PhaseTimingsDiagramShowPhaseDelays
        diagram.ShowMinimumHatch = AppState.settings.PhaseTimingsDiagramShowStageMinimums
        diagram.ShowStageIndex = False
        diagram.ShowStartAmbers = transytFile.TransytData.Options.ModelAndResults.DisplayEndOfGreenAmber.Value
        diagram.ShowEndAmbers = transytFile.TransytData.Options.ModelAndResults.DisplayStartingAmberTime.Value
        diagram.DefaultBrushColor = AppState.settings.SignalsActualGreenColour
        diagram.GreenPeriodColor = AppState.settings.SignalsBlackoutColour
        diagram.EffectiveGreenColor = AppState.settings.SignalsEffectiveGreenColour
        diagram.AmberEndColor = AppState.settings.SignalsRedColour
        diagram.AmberStartColor = AppState.settings.SignalsAmberColour
        diagram.ShowLegend = AppState.settings.UsePhaseColours

        ' This base size is passed along with False and 2, and each image is saved at the size its
        ' output entry carries rather than at this value.
        Dim pictureSize As Size = New Size(320, 200)

        Dim outputs As List(Of ImageReport.ImageOutput) = ImageReport.CreateImageOutputs(context, String.Format("ControllerStream{0}_SignalsTimingsDiagram", stream.UniqueID.Value), _
            pictureSize, False, 2)

        For Each item As ImageReport.ImageOutput In outputs
            ' Solid base fill is on only for entries whose format is the EMF format object and off
            ' for every other entry. It is set on each pass, so a later non-EMF entry never
            ' inherits the EMF setting.
            diagram.UseSolidBaseFill = (item.Format Is System.Drawing.Imaging.ImageFormat.Emf)
            diagram.SaveImage(item.Format, item.FileName, item.Size)
        Next

        ImageReport.WriteImages(context, outputs, False, 0, 0)

        context._pageBreaks.EndSection()

    End Sub

    Public Shared Sub WriteStageSequenceDiagram(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem, ByVal stream As ControllerStream)
        Dim transytFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)
        context._pageBreaks.BeginSection()

        SectionWriter.WriteTableHeader(context, String.Format(Translator.Translate("Stage Sequence Diagram for Controller Stream {0}"), stream.UniqueID.Value), 2, True)

        Dim diagram As New SignalControllerSequenceDiagram

        Dim pictureSize As Size

        ' The diagram receives the data file first and the stream's controller plan second.
        diagram.ApplyDataFile(transytFile)
        Dim controllerModel As New SignalControllerModel(transytFile, stream)
        controllerModel.ApplyFirstStageSequence()
        diagram.LoadControllerPlan(controllerModel)
        ' Connectors between stages are not drawn and the stage colour is transparent.
        diagram.ConnectorDepiction = App_Options.enumStageSequenceDepictionOfConnectors.None
        diagram.StageColour = Color.Transparent

        ' A wider, shorter base size than the phase timings diagram, passed with True and 1.5
        ' instead of False and 2.
        pictureSize = New Size(600, 150)

        Dim outputs As List(Of ImageReport.ImageOutput) = ImageReport.CreateImageOutputs(context, _
                String.Format("ControllerStream{0}_StageSequenceDiagram", stream.UniqueID.Value), pictureSize, True, 1.5)

        ' Unlike the phase timings loop, nothing changes between formats here, so every entry is
        ' saved with the same diagram settings.
        For Each item As ImageReport.ImageOutput In outputs
            diagram.SaveImage(item.Format, item.FileName, item.Size)
        Next
        ImageReport.WriteImages(context, outputs, False, 0, 0)

        context._pageBreaks.EndSection()
    End Sub

End Class
End Namespace
