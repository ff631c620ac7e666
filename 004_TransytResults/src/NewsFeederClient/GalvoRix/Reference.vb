' Client proxy for one SOAP operation, GetNews, which sends a string and returns a string, either
' blocking or through an event. The async path goes InvokeAsync, then OnGetNewsOperationCompleted,
' then the GetNewsCompleted event carrying GetNewsCompletedEventArgs. Url and
' UseDefaultCredentials are shadowed to track one thing: whether default credentials were switched
' on by the constructor only because the endpoint is local. That lets them be switched off when
' the URL moves to a non-local host.
Namespace NewsFeederClient.GalvoRix

    <System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3062.0"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://www.contoso.example"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Created on the first async call and reused for every later one.
        ''' </summary>
        Private GetNewsOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' False only when the constructor itself turned on default credentials for a local URL.
        ''' Any assignment through the UseDefaultCredentials property sets it True.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New()
            ' The endpoint comes from application settings. Whether it counts as local decides if
            ' default credentials are switched on here.
            Me.Url = My.MySettings.Default.NewsFeeder_uk_co_bribebex_www_Service
            If (Me.IsLocalFileSystemWebService(Me.Url) = True) Then
                Me.UseDefaultCredentials = True
                Me.useDefaultCredentialsSetExplicitly = False
            Else
                Me.useDefaultCredentialsSetExplicitly = True
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set(ByVal value As String)
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = True) _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = False)) _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = False)) Then
                    MyBase.UseDefaultCredentials = False
                End If
                MyBase.Url = value
            End Set
        End Property

        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set(ByVal value As Boolean)
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = True
            End Set
        End Property

        Public Event GetNewsCompleted As GalvoRixEvents.ValueChangedHandler

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.contoso.example/GetNews", RequestNamespace:="http://www.contoso.example", ResponseNamespace:="http://www.contoso.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function GetNews(ByVal oNewsFeederSupplied As String) As String
            ' Invoke returns the response values as an object array, and element 0 is the
            ' operation's string result.
            Return CStr(Me.Invoke("GetNews", New Object() {oNewsFeederSupplied})(0))
        End Function

        Public Overloads Sub GetNewsAsync(ByVal oNewsFeederSupplied As String)
            Me.GetNewsAsync(oNewsFeederSupplied, Nothing)
        End Sub

        Public Overloads Sub GetNewsAsync(ByVal oNewsFeederSupplied As String, ByVal userState As Object)
            If (Me.GetNewsOperationCompleted Is Nothing) Then
                Me.GetNewsOperationCompleted = AddressOf Me.OnGetNewsOperationCompleted
            End If
            Me.InvokeAsync("GetNews", New Object() {oNewsFeederSupplied}, Me.GetNewsOperationCompleted, userState)
        End Sub

        Private Sub OnGetNewsOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completed result is dropped and no event args are
            ' built.
            If (Not (Me.GetNewsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetNewsCompleted(Me, New GalvoRixEvents.GetNewsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        Private Function IsLocalFileSystemWebService(ByVal serviceUrl As String) As Boolean
            If ((serviceUrl Is Nothing) _
                        OrElse (serviceUrl Is String.Empty)) Then
                Return False
            End If
            Dim wsUri As System.Uri = New System.Uri(serviceUrl)
            If ((wsUri.Port >= 1024) _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return True
            End If
            Return False
        End Function
    End Class
End Namespace

Namespace GalvoRixEvents

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3062.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GetNewsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Friend, so only this assembly, here the proxy's completion handler, creates these args
        ''' from InvokeCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so reading Result after a failure
                ' raises an exception instead of returning a value.
                Me.RaiseExceptionIfNecessary()
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class
End Namespace
