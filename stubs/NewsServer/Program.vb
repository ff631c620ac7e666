' Stand-in for the news feed web service that the program asks for news and the latest version
' (NewsUpdates/UpdateInfo.vb through the SOAP client NewsFeederClient/GalvoRix/Reference.vb; the
' program's setting NewsFeeder_uk_co_bribebex_www_Service in App.config points at this machine:
' http://localhost:8731/services/Service.asmx). Run it as "mono NewsServer.exe [port] [latest version]".
' It answers the one SOAP operation GetNews: the request carries the product, its version and
' whether it runs as a demo; the reply is the news document the program reads (latest version,
' whether the asker has it, an overview line, a full HTML message, a news line and link). Without a
' latest version given, the asker's own version is the latest. It runs until stopped (Ctrl+C).

Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Module Program

    Private Const ServiceNamespace As String = "http://www.contoso.example"
    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 8731)
        Dim latestVersion As Version = If(args.Length > 1, New Version(args(1)), Nothing)

        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://localhost:{0}/services/", port))
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/services/", port))
        listener.Start()
        Console.WriteLine("News server listening on http://localhost:{0}/services/Service.asmx", port)

        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context, latestVersion)
            Catch ex As Exception
                Console.WriteLine("Request failed: {0}", ex.Message)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' A POST to Service.asmx with a GetNews body gets the news; anything else is not found.
    ''' </summary>
    Private Sub Answer(context As HttpListenerContext, latestVersion As Version)
        Dim request As HttpListenerRequest = context.Request
        If request.HttpMethod <> "POST" OrElse Not request.Url.AbsolutePath.EndsWith("/Service.asmx", StringComparison.OrdinalIgnoreCase) Then
            context.Response.StatusCode = 404
            Return
        End If

        Dim envelope As New XmlDocument
        envelope.XmlResolver = Nothing
        Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
            envelope.LoadXml(reader.ReadToEnd())
        End Using
        Dim names As New XmlNamespaceManager(envelope.NameTable)
        names.AddNamespace("s", SoapNamespace)
        names.AddNamespace("n", ServiceNamespace)
        Dim supplied As XmlNode = envelope.SelectSingleNode("/s:Envelope/s:Body/n:GetNews/n:oNewsFeederSupplied", names)
        If supplied Is Nothing Then
            context.Response.StatusCode = 404
            Return
        End If

        Dim product As New XmlDocument
        product.XmlResolver = Nothing
        product.LoadXml(supplied.InnerText)
        Dim applicationName As String = product.SelectSingleNode("//Product/ApplicationName").InnerText
        Dim askedVersion As New Version(product.SelectSingleNode("//Product/Version").InnerText)
        Dim demo As Boolean = String.Equals(product.SelectSingleNode("//Product/Demo").InnerText, "True", StringComparison.OrdinalIgnoreCase)
        Console.WriteLine("GetNews: {0} {1}{2}", applicationName, askedVersion, If(demo, " (demo)", ""))

        Dim news As String = BuildNews(applicationName, askedVersion, demo, If(latestVersion, askedVersion))
        Dim body As Byte() = Encoding.UTF8.GetBytes(BuildResponse(news))
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = body.Length
        context.Response.OutputStream.Write(body, 0, body.Length)
    End Sub

    ''' <summary>
    ''' The news document: News with LatestVersion, UsingLatestVersion and Messages (Overview,
    ''' Full, News, NewsLink).
    ''' </summary>
    Private Function BuildNews(applicationName As String, askedVersion As Version, demo As Boolean, latestVersion As Version) As String
        Dim usingLatest As Boolean = askedVersion >= latestVersion
        Dim overview As String = If(usingLatest,
                                    String.Format("You are using the latest version of {0}.", applicationName),
                                    String.Format("Version {0} of {1} is available.", latestVersion, applicationName))
        Dim full As String = String.Format("<html><body><h3>{0} {1}{2}</h3><p>{3}</p><p>No news from the local news server.</p></body></html>",
                                           WebUtility.HtmlEncode(applicationName), askedVersion, If(demo, " (demo)", ""), WebUtility.HtmlEncode(overview))

        Dim document As New XmlDocument
        Dim root As XmlElement = document.CreateElement("News")
        document.AppendChild(root)
        AddText(root, "LatestVersion", latestVersion.ToString())
        AddText(root, "UsingLatestVersion", If(usingLatest, "true", "false"))
        Dim messages As XmlElement = document.CreateElement("Messages")
        root.AppendChild(messages)
        AddText(messages, "Overview", overview)
        AddText(messages, "Full", full)
        AddText(messages, "News", "No news")
        AddText(messages, "NewsLink", "")
        Return document.OuterXml
    End Function

    Private Sub AddText(parent As XmlElement, name As String, text As String)
        Dim element As XmlElement = parent.OwnerDocument.CreateElement(name)
        element.InnerText = text
        parent.AppendChild(element)
    End Sub

    ''' <summary>
    ''' The SOAP 1.1 reply of a document/literal wrapped operation: GetNewsResponse/GetNewsResult.
    ''' </summary>
    Private Function BuildResponse(news As String) As String
        Dim document As New XmlDocument
        document.AppendChild(document.CreateXmlDeclaration("1.0", "utf-8", Nothing))
        Dim envelope As XmlElement = document.CreateElement("soap", "Envelope", SoapNamespace)
        document.AppendChild(envelope)
        Dim body As XmlElement = document.CreateElement("soap", "Body", SoapNamespace)
        envelope.AppendChild(body)
        Dim response As XmlElement = document.CreateElement("GetNewsResponse", ServiceNamespace)
        body.AppendChild(response)
        Dim result As XmlElement = document.CreateElement("GetNewsResult", ServiceNamespace)
        result.InnerText = news
        response.AppendChild(result)
        Return document.OuterXml
    End Function

End Module
