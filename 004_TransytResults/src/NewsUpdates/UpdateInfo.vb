' Fetches product news for an application name and version on a BackgroundWorker, and reports each
' result through SetUpdateResult with a flag saying whether to show it. CheckForUpdates records
' the request, raises a placeholder at once, then starts the worker. The worker fills an XML
' template from resources and calls the SOAP service. On completion the reply is parsed into a
' NewsInfo, or a failure message is used instead, and UpdateMessage writes it to the browser
' control before UpdateEnd raises it. The settings remember the last headline, so a "don't show
' again" choice lasts only until the headline changes.
Imports System.Xml

Namespace NewsUpdates
Class UpdateInfo
    ''' <summary>
    ''' Creating the settings runs their one-time upgrade before any value is read here.
    ''' </summary>
    Private sngs As New NewsFeederClient.Controls.NewsFeeder.Settings
    Private m_showNewsInfo As Boolean = False
    Private m_appname As String = ""
    Private m_currentVersion As Version = Nothing
    Private m_demo As Boolean = False

    Public Event SetUpdateResult As ResultReceivedHandler

    Public Property NewsfeederDontShowAgain As Boolean
        Get
            Return sngs.NewsfeederDontShowAgain
        End Get
        Set(ByVal value As Boolean)
            sngs.NewsfeederDontShowAgain = value
            ' Saved at once so the choice lasts even if no later save happens.
            sngs.Save()
        End Set
    End Property

    ''' <summary>
    ''' Raises SetUpdateResult once at once with a placeholder. It raises it again when the worker
    ''' finishes.
    ''' </summary>
    Public Sub CheckForUpdates(ByVal appname As String, ByVal currentVersion As Version, ByVal demo As Boolean, ByVal showNewsInfo As Boolean)
        m_appname = appname
        m_currentVersion = currentVersion
        m_demo = demo
        m_showNewsInfo = showNewsInfo

        If m_showNewsInfo Then

            _WBUpdateInfo.DocumentText = "Connecting to Contoso update info server..."
            sngs.Save()
        End If

        ' The placeholder comes from the one-string NewsInfo constructor, so Success is False.
        ' UpdateEnd therefore raises it with showNewsInfo False and leaves the stored headline
        ' alone.
        UpdateEnd(New NewsInfo("Connecting to Contoso update info server..."))

        ' Credentials are Nothing, so GetUpdates falls back to default proxy credentials.
        ' BackgroundWorker throws if it is still busy, so a second call must wait until the first
        ' check completes.
        _bw.RunWorkerAsync(New UpdateRequest(m_appname, m_currentVersion, m_demo, Nothing, Not m_showNewsInfo))
    End Sub

    Private Function GetUpdates(ByVal appname As String, ByVal currentVersion As Version, ByVal demo As Boolean, ByVal credentials As System.Net.ICredentials) As String
        Dim pInputDoc As New XmlDocument
        ' The template must contain a Product element with ApplicationName, Version and Demo
        ' children. Otherwise SelectSingleNode returns Nothing, the assignment throws, and DoWork
        ' reports it as an error.
        pInputDoc.LoadXml(Global.Resources.ClientResources.ProductNewsFeederInput)

        Dim mainnode As XmlNode = pInputDoc.SelectSingleNode("//Product")

        mainnode.SelectSingleNode("ApplicationName").InnerText = appname
        mainnode.SelectSingleNode("Version").InnerText = currentVersion.ToString
        Dim demostring = "False"
        If demo = True Then demostring = "True"
        mainnode.SelectSingleNode("Demo").InnerText = demostring

        Dim service As New NewsFeederClient.GalvoRix.Service
        Dim proxy As System.Net.IWebProxy = System.Net.WebProxy.GetDefaultProxy
        If credentials Is Nothing Then
            proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
        Else
            proxy.Credentials = credentials
        End If
        service.Proxy = proxy

        ' The whole filled template goes to the service as one XML string, and the reply comes
        ' back the same way.
        GetUpdates = service.GetNews(pInputDoc.InnerXml)

    End Function

    Private WithEvents _bw As New System.ComponentModel.BackgroundWorker

    Private Sub _bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _bw.DoWork
        Dim arg As UpdateRequest = CType(e.Argument, UpdateRequest)
        ' Runs on the worker thread. Any exception, network or XML, becomes an error response
        ' carrying the exception text instead of escaping the worker.
        Try

            Dim Output1 As String = GetUpdates(arg.Appname, arg.CurrentVersion, arg.Demo, arg.Credentials)

            e.Result = New UpdateResponse(arg, False, Output1)
        Catch ex As Exception
            e.Result = New UpdateResponse(arg, True, ex.Message)
        End Try
    End Sub

    Private Sub _bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _bw.RunWorkerCompleted
        ' DoWork stores an UpdateResponse whether the call succeeded or failed, so this cast
        ' covers both outcomes.
        Dim res As UpdateResponse = CType(e.Result, UpdateResponse)
        If res.Err = False Then
            UpdateMessage(ParseUpdateInfo(res))
        Else
            ' The failure text is raised for every request, silent or not.
            UpdateMessage(New NewsInfo("Unable to connect to Contoso update info server."))
        End If
    End Sub

    Private Sub UpdateEnd(ByVal result As NewsInfo)
        Dim showNewsInfo = False
        If Me.m_showNewsInfo Then
            showNewsInfo = True
        End If

        ' Example: the stored headline is "v4 out" and the reply's overview is "v5 out". The hide
        ' flag is cleared, "v5 out" is stored and saved, and the news shows again even though the
        ' user hid the old one. If the headline is unchanged, the flag stays as it was.
        If result.Success Then
            If result.Overview <> sngs.NewsfeederLastHeadline Then
                sngs.NewsfeederDontShowAgain = False
                sngs.NewsfeederLastHeadline = result.Overview
                sngs.Save()
            End If
        End If

        If sngs.NewsfeederDontShowAgain = True Then
            showNewsInfo = False
        End If

        ' Placeholders, failures and unparseable replies all have Success False, so they are never
        ' flagged for display.
        If result.Success = False Then showNewsInfo = False

        RaiseEvent SetUpdateResult(result, showNewsInfo)
    End Sub

    Private Sub UpdateMessage(ByVal result As NewsInfo)

        ' The IsDisposed check matters because the worker can finish after the control has been
        ' closed.
        If Me.m_showNewsInfo AndAlso Me._WBUpdateInfo.IsDisposed = False Then
            ' Mono's browser control has no document without a browser engine.
            Me._WBUpdateInfo.Document?.OpenNew(True)
            Me._WBUpdateInfo.DocumentText = result.Message
        End If

        UpdateEnd(result)
    End Sub

    ''' <summary>
    ''' Case-insensitive, so "True" and "TRUE" both give True. Any other text, including "1" or an
    ''' empty string, gives False.
    ''' </summary>
    Private Shared Function StringToBoolean(ByVal value As String) As Boolean
        If LCase(value) = "true" Then
            Return True
        End If
        Return False
    End Function

    Private Function ParseUpdateInfo(ByVal err As UpdateResponse) As NewsInfo
        Try
            Dim xmlDoc As New XmlDocument
            ' With no resolver, loading the reply does not fetch external DTDs or entities.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(err.Message)

            ' LatestVersion, UsingLatestVersion, Messages/Overview and Messages/Full must exist,
            ' or the access throws and the catch returns a fallback. Messages/News and
            ' Messages/NewsLink are optional and default to empty text.
            Dim news As XmlNode = xmlDoc.SelectSingleNode("//News")

            Dim latestversion = news.SelectSingleNode("LatestVersion").InnerText
            Dim usinglatest As Boolean = StringToBoolean(news.SelectSingleNode("UsingLatestVersion").InnerText)
            Dim overview = news.SelectSingleNode("Messages/Overview").InnerText.Trim
            Dim full = news.SelectSingleNode("Messages/Full").InnerText.Trim

            Dim textnews = ""
            Dim linknews = ""
            Dim textnewsNode As XmlNode = news.SelectSingleNode("Messages/News")
            Dim linknewsNode As XmlNode = news.SelectSingleNode("Messages/NewsLink")
            If textnewsNode IsNot Nothing Then textnews = textnewsNode.InnerText.Trim
            If linknewsNode IsNot Nothing Then linknews = linknewsNode.InnerText.Trim

            Return New NewsInfo(latestversion, usinglatest, overview, full, textnews, linknews)
        Catch
            Return New NewsInfo("No update info available.")
        End Try
    End Function

    ''' <summary>
    ''' Read-only bundle of request values, handed to the worker as its argument and echoed back in
    ''' UpdateResponse.Arg.
    ''' </summary>
    Private Class UpdateRequest
        Private m_appname As String
        Public ReadOnly Property Appname As String
            Get
                Return Me.m_appname
            End Get
        End Property
        Private m_currentVersion As Version
        Public ReadOnly Property CurrentVersion As Version
            Get
                Return Me.m_currentVersion
            End Get
        End Property
        Private m_demo As Boolean
        Public ReadOnly Property Demo As Boolean
            Get
                Return Me.m_demo
            End Get
        End Property
        Private m_credentials As System.Net.NetworkCredential
        Public ReadOnly Property Credentials As System.Net.NetworkCredential
            Get
                Return Me.m_credentials
            End Get
        End Property
        Private m_silent As Boolean
        Public ReadOnly Property Silent As Boolean
            Get
                Return Me.m_silent
            End Get
        End Property
        Public Sub New(ByVal appnameIn As String, ByVal currentVersionIn As Version, ByVal demoIn As Boolean, ByVal credentialsIn As System.Net.NetworkCredential, ByVal silentIn As Boolean)
            Me.m_appname = appnameIn
            Me.m_currentVersion = currentVersionIn
            Me.m_demo = demoIn
            Me.m_credentials = credentialsIn
            Me.m_silent = silentIn
        End Sub
    End Class

    ''' <summary>
    ''' Message holds the reply XML when Err is False, and the exception message when Err is True.
    ''' </summary>
    Private Class UpdateResponse
        Public _isError As Boolean
        Public _message As String
        Public _request As UpdateRequest

        Public ReadOnly Property Err As Boolean
            Get
                Return Me._isError
            End Get
        End Property

        Public ReadOnly Property Message As String
            Get
                Return Me._message
            End Get
        End Property

        Public ReadOnly Property Arg As UpdateRequest
            Get
                Return Me._request
            End Get
        End Property

        Public Sub New(ByVal argIn As UpdateRequest, ByVal errIn As Boolean, ByVal msgIn As String)
            _request = argIn
            _isError = errIn
            _message = msgIn
        End Sub


    End Class

    ''' <summary>
    ''' showNewsInfo is True only when display was requested, the result parsed, and the user has
    ''' not hidden this headline.
    ''' </summary>
    Public Delegate Sub ResultReceivedHandler(ByVal result As NewsInfo, ByVal showNewsInfo As Boolean)
End Class

''' <summary>
''' Holds either a parsed reply, built with the six-argument constructor so Success is True, or a
''' single status text with Success False. Both forms expose that text as Overview and Message.
''' </summary>
Friend Class NewsInfo
    Private m_success As Boolean = False
    Public ReadOnly Property Success As Boolean
        Get
            Return Me.m_success
        End Get
    End Property

    Private m_overview As String

    Private m_message As String
    Private m_latestVersion As String
    Private m_isLatestVersion As Boolean
    Private m_news As String

    Private m_newsLink As String

    ''' <summary>
    ''' The same text becomes both Overview and Message. The version and news fields stay Nothing,
    ''' and IsLatestVersion stays False.
    ''' </summary>
    Public Sub New(ByVal messageIn As String)
        Me.m_overview = messageIn
        Me.m_message = messageIn
    End Sub

    Public Sub New(ByVal latestVersionIn As String, ByVal isLatestVersionIn As Boolean, ByVal overviewIn As String, ByVal messageIn As String, ByVal newsIn As String, ByVal newsLinkIn As String)
        Me.m_success = True
        Me.m_latestVersion = latestVersionIn
        Me.m_isLatestVersion = isLatestVersionIn
        Me.m_overview = overviewIn
        Me.m_message = messageIn
        Me.m_news = newsIn
        Me.m_newsLink = newsLinkIn
    End Sub

    Public ReadOnly Property Overview As String
        Get
            Return Me.m_overview
        End Get
    End Property

    Public ReadOnly Property Message As String
        Get
            Return Me.m_message
        End Get
    End Property

    Public ReadOnly Property LatestVersion As String
        Get
            Return Me.m_latestVersion
        End Get
    End Property

    Public ReadOnly Property IsLatestVersion As Boolean
        Get
            Return Me.m_isLatestVersion
        End Get
    End Property

    Public ReadOnly Property News As String
        Get
            Return Me.m_news
        End Get
    End Property

    Public ReadOnly Property NewsLink As String
        Get
            Return Me.m_newsLink
        End Get
    End Property
End Class
End Namespace
