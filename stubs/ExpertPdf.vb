' Stand-in for the commercial ExpertPdf HTML-to-PDF library (no registry serves it), built into
' 004. It offers only the members the program calls (PdfReportExporter) and hands the work to the
' Debian program wkhtmltopdf: the page size, orientation, margins, header text or image, page-number
' footer and document title are passed on as its options. The licence key is kept but not checked.

Imports System.Diagnostics
Imports System.IO

Namespace ExpertPdf.HtmlToPdf

    Public Enum PdfPageSize
        A4
        Letter
    End Enum

    Public Enum PDFPageOrientation
        Portrait
        Landscape
    End Enum

    Public Enum HorizontalTextAlign
        Left
        Center
        Right
    End Enum

    Public Class PdfDocumentOptions
        Public Property PdfPageSize As PdfPageSize = PdfPageSize.A4
        Public Property PdfPageOrientation As PDFPageOrientation = PDFPageOrientation.Portrait
        ''' <summary>Margins in points.</summary>
        Public Property TopMargin As Single = 20
        Public Property BottomMargin As Single = 20
        Public Property LeftMargin As Single = 20
        Public Property RightMargin As Single = 20
        Public Property GenerateSelectablePdf As Boolean = True
        Public Property LiveUrlsEnabled As Boolean = True
        Public Property ShowHeader As Boolean
        Public Property ShowFooter As Boolean
        Public Property JpegCompressionEnabled As Boolean = True
    End Class

    ''' <summary>
    ''' Only Title is used, passed as --title; AuthorName, CreatedDate and Subject are never passed
    ''' on, whereas ExpertPdf writes them into the PDF's document information.
    ''' </summary>
    Public Class PdfDocumentInfo
        Public Property AuthorName As String
        Public Property CreatedDate As Date
        Public Property Title As String
        Public Property Subject As String
    End Class

    Public Class PdfHeaderOptions
        Public Property DrawHeaderLine As Boolean = True
        Public Property HeaderHeight As Single = 40
        Public Property HeaderImage As System.Drawing.Image
        Public Property HeaderImageWidth As Single
        Public Property HeaderText As String = ""
        Public Property HeaderTextFontName As String = "Arial"
        Public Property HeaderTextFontSize As Single = 8
        Public Property HeaderTextAlign As HorizontalTextAlign = HorizontalTextAlign.Left
        Public Property HeaderTextYLocation As Single
    End Class

    Public Class PdfFooterOptions
        Public Property DrawFooterLine As Boolean = True
        Public Property FooterHeight As Single = 40
        Public Property TextArea As TextArea
    End Class

    ''' <summary>
    ''' Text in the footer; "&amp;p;" stands for the page number.
    ''' </summary>
    Public Class TextArea
        ''' <summary>
        ''' X and Y are ignored here: the footer text goes into wkhtmltopdf's left, centre or right
        ''' slot chosen by TextAlign, whereas ExpertPdf draws the text area at these coordinates.
        ''' </summary>
        Public Property X As Single
        Public Property Y As Single
        Public Property Text As String
        Public Property Font As System.Drawing.Font
        Public Property TextAlign As HorizontalTextAlign = HorizontalTextAlign.Left

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal text As String, ByVal font As System.Drawing.Font)
            Me.X = x
            Me.Y = y
            Me.Text = text
            Me.Font = font
        End Sub
    End Class

    Public Class PdfConverter

        ''' <summary>
        ''' PageWidth and PageHeight are stored but never read by SavePdfFromUrlToFile, so no page
        ''' width reaches wkhtmltopdf; in ExpertPdf the width sets how wide the HTML is rendered.
        ''' </summary>
        Public ReadOnly PageWidth As Integer
        Public ReadOnly PageHeight As Integer
        Public Property LicenseKey As String
        ''' <summary>
        ''' AvoidImageBreak and AvoidTextBreak have no effect in this stub, whereas ExpertPdf uses
        ''' them to keep images and text lines from being split across pages.
        ''' </summary>
        Public Property AvoidImageBreak As Boolean
        Public Property AvoidTextBreak As Boolean
        Public Property ScriptsEnabled As Boolean
        Public ReadOnly Property PdfDocumentOptions As New PdfDocumentOptions
        Public ReadOnly Property PdfDocumentInfo As New PdfDocumentInfo
        Public ReadOnly Property PdfHeaderOptions As New PdfHeaderOptions
        Public ReadOnly Property PdfFooterOptions As New PdfFooterOptions

        ''' <summary>
        ''' The width (and height, 0 for as long as the page needs) the page is laid out at, in
        ''' pixels.
        ''' </summary>
        Public Sub New(ByVal pageWidthIn As Integer, ByVal pageHeightIn As Integer)
            PageWidth = pageWidthIn
            PageHeight = pageHeightIn
        End Sub

        ''' <summary>
        ''' Converts the page at url (a web address or file URI) into the PDF file outputFile.
        ''' </summary>
        Public Sub SavePdfFromUrlToFile(ByVal url As String, ByVal outputFile As String)
            Dim headerFile As String = Nothing
            Dim imageFile As String = Nothing
            Dim args As New List(Of String)
            args.Add("--quiet")
            args.Add("--page-size " & PdfDocumentOptions.PdfPageSize.ToString())
            args.Add("--orientation " & PdfDocumentOptions.PdfPageOrientation.ToString())
            args.Add("--margin-top " & Millimetres(PdfDocumentOptions.TopMargin + If(PdfDocumentOptions.ShowHeader, PdfHeaderOptions.HeaderHeight, 0)))
            args.Add("--margin-bottom " & Millimetres(PdfDocumentOptions.BottomMargin + If(PdfDocumentOptions.ShowFooter, PdfFooterOptions.FooterHeight, 0)))
            args.Add("--margin-left " & Millimetres(PdfDocumentOptions.LeftMargin))
            args.Add("--margin-right " & Millimetres(PdfDocumentOptions.RightMargin))
            If Not String.IsNullOrEmpty(PdfDocumentInfo.Title) Then args.Add("--title " & Quote(PdfDocumentInfo.Title))
            args.Add(If(ScriptsEnabled, "--enable-javascript", "--disable-javascript"))
            ' A page's pictures are files beside it, which wkhtmltopdf 0.12.6 blocks unless told.
            args.Add("--enable-local-file-access")
            If Not PdfDocumentOptions.JpegCompressionEnabled Then args.Add("--image-quality 100")
            If PdfDocumentOptions.ShowHeader Then
                If PdfHeaderOptions.HeaderImage IsNot Nothing Then
                    imageFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
                    PdfHeaderOptions.HeaderImage.Save(imageFile, System.Drawing.Imaging.ImageFormat.Png)
                    headerFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".html")
                    File.WriteAllText(headerFile, String.Format("<!DOCTYPE html><html><body style='margin:0'><table style='width:100%;font-family:{0};font-size:{1}pt'><tr><td style='text-align:left'><img src='{2}' style='width:{3}pt'/></td><td style='text-align:{4}'>{5}</td></tr></table></body></html>",
                        PdfHeaderOptions.HeaderTextFontName, PdfHeaderOptions.HeaderTextFontSize, New Uri(imageFile).AbsoluteUri, PdfHeaderOptions.HeaderImageWidth, PdfHeaderOptions.HeaderTextAlign.ToString().ToLowerInvariant(), System.Net.WebUtility.HtmlEncode(PdfHeaderOptions.HeaderText)))
                    args.Add("--header-html " & Quote(New Uri(headerFile).AbsoluteUri))
                Else
                    args.Add(HeaderSwitch(PdfHeaderOptions.HeaderTextAlign) & " " & Quote(PdfHeaderOptions.HeaderText))
                    args.Add("--header-font-name " & Quote(PdfHeaderOptions.HeaderTextFontName))
                    args.Add("--header-font-size " & CInt(PdfHeaderOptions.HeaderTextFontSize))
                End If
                If PdfHeaderOptions.DrawHeaderLine Then args.Add("--header-line")
            End If
            If PdfDocumentOptions.ShowFooter AndAlso PdfFooterOptions.TextArea IsNot Nothing Then
                Dim area As TextArea = PdfFooterOptions.TextArea
                args.Add(HeaderSwitch(area.TextAlign).Replace("header", "footer") & " " & Quote(area.Text.Replace("&p;", "[page]")))
                If area.Font IsNot Nothing Then
                    args.Add("--footer-font-name " & Quote(area.Font.Name))
                    args.Add("--footer-font-size " & CInt(area.Font.SizeInPoints))
                End If
                If PdfFooterOptions.DrawFooterLine Then args.Add("--footer-line")
            End If
            args.Add(Quote(url))
            args.Add(Quote(outputFile))

            Try
                Dim info As New ProcessStartInfo("wkhtmltopdf", String.Join(" ", args))
                info.UseShellExecute = False
                info.RedirectStandardError = True
                info.RedirectStandardOutput = True
                info.CreateNoWindow = True
                Using converter As Process = Process.Start(info)
                    Dim errors As String = converter.StandardError.ReadToEnd()
                    converter.StandardOutput.ReadToEnd()
                    converter.WaitForExit()
                    ' wkhtmltopdf reports failed page loads with exit code 1 but still writes the PDF.
                    If Not File.Exists(outputFile) Then
                        Throw New Exception(String.Format("wkhtmltopdf could not convert {0}: {1}", url, errors))
                    End If
                End Using
            Finally
                If headerFile IsNot Nothing Then File.Delete(headerFile)
                If imageFile IsNot Nothing Then File.Delete(imageFile)
            End Try
        End Sub

        Private Shared Function HeaderSwitch(ByVal align As HorizontalTextAlign) As String
            Select Case align
                Case HorizontalTextAlign.Center
                    Return "--header-center"
                Case HorizontalTextAlign.Right
                    Return "--header-right"
                Case Else
                    Return "--header-left"
            End Select
        End Function

        Private Shared Function Millimetres(ByVal points As Single) As String
            Return (points * 25.4 / 72).ToString("0.#", Globalization.CultureInfo.InvariantCulture) & "mm"
        End Function

        Private Shared Function Quote(ByVal text As String) As String
            Return """" & text.Replace("""", "\""") & """"
        End Function

    End Class

End Namespace
