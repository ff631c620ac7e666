' Writes the network diagram section of a report. It can write one image set of the whole network
' and then one image set for each stored view, depending on two reporting options. Rendering runs
' through a delegate passed to Invoke on the main form, so the frmNetcon forms are built on the UI
' thread. Generate waits for Invoke to return before WriteImages reads the saved files.
' BeginSection and EndSection wrap all of the section's output.
Imports System.Drawing.Imaging
Imports ReportOutput
Imports ReportSections
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTNetcon.Netcon
Namespace TransytReports
Friend Class NetworkDiagramReport
    Public Shared Sub Generate(context As ReportContext, runSetItem As FrameworkGui.Reports.ReportInputs.ReportRunSetItem)
        Dim dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt = CType(runSetItem.MasterFile.DataFile, TRANSYT.DataFileNS.DataFileTransyt)
        context._pageBreaks.BeginSection()
        SectionWriter.WriteSectionHeader(context, Localisation.Translator.Translate("Network Diagrams"))
        Dim method As New DiagramRenderHandler(AddressOf RenderDiagrams)
        If dataFileTransyt.TransytData.Options.Reporting.ReportSections.ReportNetCon.ReportNetConDiagram.Value Then
            Dim size As New Size(700, 600)
            Dim fileDetails As List(Of ImageReport.ImageOutput) = ImageReport.CreateImageOutputs(context, "NetworkDiagram", size, True, 2.0)
            ' Nothing is passed as the view, so RenderDiagrams leaves the new form's camera as it
            ' is. The array has three elements, matching the delegate's three parameters.
            CType(App.Managers.AppManagers.MainForm, TRANSYT_GUI.Forms.frmTRANSYT).Invoke(method, New Object(2) {dataFileTransyt, fileDetails, Nothing})
            ImageReport.WriteImages(context, fileDetails, False, 0, 0)
        End If
        If dataFileTransyt.TransytData.Options.Reporting.ReportSections.ReportNetCon.ReportNetConViews.Value Then
            Dim views As ICollection(Of View) = dataFileTransyt.TransytData.Netcon.Views.Views
            For Each view As View In views
                Dim str As String = Localisation.Translator.Translate("View: {0}")
                str = String.Format(str, view.Name.Value)
                SectionWriter.WriteTableHeader(context, str, 1, True)
                ' The view name goes into the file base name so that each view's files are named
                ' after it.
                Dim fileDetails As List(Of ImageReport.ImageOutput) = ImageReport.CreateImageOutputs(context, String.Format("NetworkDiagram_{0}", view.Name.Value), New Size(700, 600), True, 2.0)
                CType(App.Managers.AppManagers.MainForm, TRANSYT_GUI.Forms.frmTRANSYT).Invoke(method, New Object(2) {dataFileTransyt, fileDetails, view})
                ImageReport.WriteImages(context, fileDetails, False, 0, 0)
            Next
        End If
        context._pageBreaks.EndSection()
    End Sub

    Private Shared Sub RenderDiagrams(dataFile As Framework.DataFileNS.DataFile, fileDetails As List(Of ImageReport.ImageOutput), view As View)
        ' firstView stays True only when no view is given, and it is then passed to SaveImage.
        Dim firstView As Boolean = True
        For Each item As ImageReport.ImageOutput In fileDetails
            Dim isEMF As Boolean = item.Format Is ImageFormat.Emf
            ' A new form is built for each output because the EMF flag goes to its constructor.
            Dim frmNetcon As New frmNetcon(dataFile, isEMF)
            If view IsNot Nothing Then
                firstView = False
                Framework.Netcon.ViewsManager.CopyViewToCamera(view, frmNetcon.NetconData.Camera)
            End If
            frmNetcon.SaveImage(item.Format, item.FileName, item.Size, firstView)
            frmNetcon.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' The signature must match RenderDiagrams for AddressOf to bind it.
    ''' </summary>
    Public Delegate Sub DiagramRenderHandler(datafile As Framework.DataFileNS.DataFile, fileDetails As List(Of ImageReport.ImageOutput), xView As View)
End Class
End Namespace
