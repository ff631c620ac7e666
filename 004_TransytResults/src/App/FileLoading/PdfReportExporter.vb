' Renders the web page at a URL into a PDF file on disk. SaveReportPdf asks GetAConvertor for a
' converter set up for A4 in the requested orientation, with the caller's header text, a header
' image, footer text, fixed margins and document metadata, and then runs the conversion. Any
' exception is shown to the user in a message box and is not passed back to the caller.
Imports ExpertPdf
Imports Localisation


Namespace App.FileLoading
Class PdfReportExporter

    Shared Sub SaveReportPdf(URL As String, OutputFile As String, Header As String, Portrait As Boolean, Compression As Boolean)
        Dim pdfConverter As HtmlToPdf.PdfConverter = GetAConvertor(Header, Portrait, Compression)
        Try

            ' The caller gets no return value or exception on failure; errors appear only in the
            ' message box below.
            pdfConverter.SavePdfFromUrlToFile(URL, OutputFile)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Shared Function GetAConvertor(Header As String, Portrait As Boolean, Compression As Boolean) As HtmlToPdf.PdfConverter

        Dim WebPageWidth As Integer
        Dim WebPageHeight As Integer = 0
        ' Portrait uses a render width of 1200 and landscape uses 785. The width is passed to the
        ' converter together with a height of 0.
        If Portrait Then
            WebPageWidth = 1200
        Else
            WebPageWidth = 785
        End If
        Dim pdfConverter As New HtmlToPdf.PdfConverter(WebPageWidth, WebPageHeight)
        pdfConverter.PdfDocumentOptions.PdfPageSize = HtmlToPdf.PdfPageSize.A4
        If Portrait Then
            pdfConverter.PdfDocumentOptions.PdfPageOrientation = HtmlToPdf.PDFPageOrientation.Portrait
        Else
            pdfConverter.PdfDocumentOptions.PdfPageOrientation = HtmlToPdf.PDFPageOrientation.Landscape
        End If


        ' set the license key
        pdfConverter.LicenseKey = "YOUR-EXPERTPDF-LICENSE-KEY"

        ' Images and text lines are kept from being split across a page break.
        pdfConverter.AvoidImageBreak = True
        pdfConverter.AvoidTextBreak = True

        pdfConverter.ScriptsEnabled = True

        ' The author and title are built from the running application's title. The subject string
        ' goes through the translator so it matches the user's language.
        pdfConverter.PdfDocumentInfo.AuthorName = String.Format("ELVITRO - {0}", My.Application.Info.Title)
        pdfConverter.PdfDocumentInfo.CreatedDate = Now()

        pdfConverter.PdfDocumentInfo.Title = String.Format("{0} Report", My.Application.Info.Title)

        pdfConverter.PdfDocumentInfo.Subject = Translator.Translate("Please see www.elvitro.co.uk for our full range of traffic and transport software.")
        pdfConverter.PdfDocumentOptions.BottomMargin = 30
        pdfConverter.PdfDocumentOptions.TopMargin = 30
        pdfConverter.PdfDocumentOptions.LeftMargin = 30
        pdfConverter.PdfDocumentOptions.RightMargin = 30
        pdfConverter.PdfDocumentOptions.GenerateSelectablePdf = True

        pdfConverter.PdfDocumentOptions.LiveUrlsEnabled = True

        pdfConverter.PdfDocumentOptions.ShowHeader = True
        pdfConverter.PdfDocumentOptions.ShowFooter = True

        pdfConverter.PdfHeaderOptions.DrawHeaderLine = False
        pdfConverter.PdfFooterOptions.DrawFooterLine = False

        ' The header carries the resource image at width 80 and the caller's header text,
        ' right-aligned in 7-point Arial.
        pdfConverter.PdfHeaderOptions.HeaderHeight = 40
        pdfConverter.PdfHeaderOptions.HeaderImage = App.Resources.FrameworkResources.elvitro_rgb
        pdfConverter.PdfHeaderOptions.HeaderImageWidth = 80
        pdfConverter.PdfHeaderOptions.HeaderText = Header
        pdfConverter.PdfHeaderOptions.HeaderTextFontName = "Arial"
        pdfConverter.PdfHeaderOptions.HeaderTextFontSize = 7
        pdfConverter.PdfHeaderOptions.HeaderTextAlign = HtmlToPdf.HorizontalTextAlign.Right
        pdfConverter.PdfHeaderOptions.HeaderTextYLocation = 0
        pdfConverter.PdfFooterOptions.FooterHeight = 50

        ' The footer text area is placed 20 units down and right-aligned in 8-point Arial.
        pdfConverter.PdfFooterOptions.TextArea = New HtmlToPdf.TextArea(0, 20, "&p;", New System.Drawing.Font(New System.Drawing.FontFamily("Arial"), 8, System.Drawing.GraphicsUnit.Point))
        pdfConverter.PdfFooterOptions.TextArea.TextAlign = HtmlToPdf.HorizontalTextAlign.Right

        ' Passing Compression = True turns JPEG compression on.
        pdfConverter.PdfDocumentOptions.JpegCompressionEnabled = Compression

        Return pdfConverter
    End Function
End Class
End Namespace
