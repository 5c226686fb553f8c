' Runs a browser sign-in and returns the code and provider through AuthCodeObtained. Initialise
' starts an HttpListener on a loopback callback URL. ShowLoginForm then opens the base URL with
' that callback carried as JSON state. _redirectUrl is shared state: the listener strategies set
' it, and it is cleared once a request arrives or setup fails. When it is empty, ShowLoginForm
' knows it must build a new listener. If no listener can start, UseAlternateMethod is raised, and
' the caller can pass the final URL to ProcessAuthenticationCode instead.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Newtonsoft.Json

Public Class LoginForm
    Implements ILoginForm

    ''' <summary>
    ''' GetUrl appends the escaped state straight onto this string, so it has to end ready to take
    ''' that value.
    ''' </summary>
    Private ReadOnly _baseUrl As String
    ''' <summary>
    ''' Callback URL of the waiting listener; while it is non-empty, ShowLoginForm reuses that
    ''' listener instead of starting another.
    ''' </summary>
    Private _redirectUrl As String

    Public Sub New(baseUrl As String)
        _baseUrl = baseUrl
    End Sub

    ''' <summary>
    ''' ContentLength64 is set before writing; closing the output stream completes the response to
    ''' the browser.
    ''' </summary>
    Private Sub WriteResponse(responseObj As HttpListenerResponse, responseTxt As String)
        Dim buffer As Byte() = Encoding.UTF8.GetBytes(responseTxt)
        responseObj.ContentLength64 = buffer.Length
        Dim output As Stream = responseObj.OutputStream
        output.Write(buffer, 0, buffer.Length)
        output.Close()
    End Sub

    Private Sub Initialise()
        If Not HttpListener.IsSupported Then
            RaiseEvent UseAlternateMethod()
            Exit Sub
        End If
        Dim listener As HttpListener = Nothing

        ' The innermost call runs first: port 80 under Temporary_Listen_Addresses, then a free
        ' loopback port, then a netsh reservation on a new port. Each step passes an already
        ' started listener through unchanged, so later steps run only after earlier ones return
        ' Nothing.
        listener = TryNetSh(TryRandomPortHttpListener(TryTemporaryListener(listener, _redirectUrl), _redirectUrl), _redirectUrl)

        If listener Is Nothing Then
            _redirectUrl = Nothing
            RaiseEvent UseAlternateMethod()
            Exit Sub
        End If

        ' Captured so the continuation, and every event it raises, runs on the caller's
        ' synchronization context; this call throws when that context is absent.
        Dim originalTaskScheduler As TaskScheduler = TaskScheduler.FromCurrentSynchronizationContext()

        ' Only one request is awaited and the listener is closed afterwards, so only the first
        ' callback counts.
        listener.GetContextAsync().ContinueWith(
            Sub(t)
                ' Cleared first so the next ShowLoginForm builds a fresh listener.
                _redirectUrl = Nothing
                Try
                    If t.Exception IsNot Nothing Then
                        RaiseEvent AuthCodeObtained(Nothing, Nothing, t.Exception)
                    Else
                        GotContext(t.Result)
                    End If
                Finally
                    listener.Close()
                End Try
            End Sub, originalTaskScheduler)
    End Sub

    ''' <summary>
    ''' The page is written before parsing, so the browser gets a reply even when the query lacks a
    ''' code.
    ''' </summary>
    Private Sub GotContext(context As HttpListenerContext)
        Try
            WriteResponse(context.Response, "You may now close this window and return to the Prilelia Registration Wizard.")
            Dim request As HttpListenerRequest = context.Request

            Dim token As String = GetTokenFromUri(request.Url)
            Dim provider As String = GetProviderFromUri(request.Url)
            ' Both parameters must be present; GetQueryParameter throws otherwise, and the catch
            ' reports that through the event.
            RaiseEvent AuthCodeObtained(token, provider, Nothing)
        Catch ex As Exception
            RaiseEvent AuthCodeObtained(Nothing, Nothing, ex)
        End Try
    End Sub

    Public Event AuthCodeObtained(authCode As String, provider As String, ex As Exception) Implements ILoginForm.AuthCodeObtained
    Public Event UseAlternateMethod() Implements ILoginForm.UseAlternateMethod

    Public Sub ShowLoginForm() Implements ILoginForm.ShowLoginForm
        Try
            ' A listener is created only when none is waiting, so repeated calls reuse the pending
            ' callback URL.
            If String.IsNullOrWhiteSpace(_redirectUrl) Then
                Try
                    Initialise()
                Catch ex As Exception
                    _redirectUrl = Nothing
                    Throw
                End Try
            End If
            Process.Start(GetUrl(_redirectUrl, _baseUrl))
        Catch ex As Exception
            ' Any failure, including listener setup, is reported through the event instead of
            ' being thrown.
            Dim newEx As Exception = New Exception(String.Format("Error starting url process- {0}", ex.Message), ex)
            RaiseEvent AuthCodeObtained(Nothing, Nothing, newEx)
        End Try
    End Sub

    ''' <summary>
    ''' Used without a listener: the caller supplies the full redirected URL. Bad URLs or missing
    ''' parameters throw to the caller; True is returned only after the event is raised.
    ''' </summary>
    Public Function ProcessAuthenticationCode(authenticatedUrl As String) As Boolean Implements ILoginForm.ProcessAuthenticationCode
        Dim authUri As Uri = New Uri(authenticatedUrl)
        Dim token As String = GetTokenFromUri(authUri)
        Dim provider As String = GetProviderFromUri(authUri)

        RaiseEvent AuthCodeObtained(token, provider, Nothing)

        Return True
    End Function
End Class

Module ListenerUtility
    Public Function TryTemporaryListener(listener As HttpListener, ByRef redirectURL As String) As HttpListener
        If listener IsNot Nothing Then
            Return listener
        End If

        Dim uriTemplate = New UriBuilder(IPAddress.Loopback.ToString)
        ' HTTP.sys reserves this port 80 namespace for all users, so a non-elevated process can
        ' listen under it; the GUID keeps each path unique.
        Dim path = String.Format("Temporary_Listen_Addresses/{0}/", Guid.NewGuid)
        Dim prefix = String.Format("http://+:80/{0}", path)
        redirectURL = String.Format("{0}/{1}", uriTemplate.ToString(), path)
        Return RunListener(prefix)
    End Function

    Public Function TryRandomPortHttpListener(listener As HttpListener, ByRef redirectURL As String) As HttpListener
        If listener IsNot Nothing Then
            Return listener
        End If

        redirectURL = GetRandomPortUrl()
        Return RunListener(redirectURL)
    End Function

    Private Function GetRandomPortUrl() As String
        Dim redirectUri = New UriBuilder(IPAddress.Loopback.ToString & String.Format("/{0}/", Guid.NewGuid))
        redirectUri.Port = GetPort()
        Return redirectUri.ToString
    End Function

    ''' <summary>
    ''' Last resort: reserve the URL through an elevated netsh, then listen. A declined elevation
    ''' prompt makes Process.Start throw, which yields Nothing.
    ''' </summary>
    Public Function TryNetSh(listener As HttpListener, ByRef redirectURL As String) As HttpListener
        If listener IsNot Nothing Then
            Return listener
        End If

        Dim newUrl As String = GetRandomPortUrl()
        redirectURL = newUrl

        Try
            RunNetSh(newUrl)
        Catch ex As Exception
            Return Nothing
        End Try

        Try
            Return RunListener(newUrl)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A blank or missing value falls back to the OAuth "error" parameter. For example,
    ''' "?error=access_denied" throws "OAuth Error: access_denied"; otherwise a generic parsing
    ''' error is thrown.
    ''' </summary>
    Public Function GetQueryParameter(param As String, uri As Uri) As String
        Dim parameters As Specialized.NameValueCollection = Web.HttpUtility.ParseQueryString(uri.Query)
        Dim token As String = parameters(param)

        If Not String.IsNullOrWhiteSpace(token) Then
            Return token
        End If

        Dim error_ As String = parameters("error")
        If Not String.IsNullOrWhiteSpace(error_) Then
            Throw New Exception("OAuth Error: " & error_)
        End If

        Throw New Exception("Error parsing url")
    End Function

    Public Function GetTokenFromUri(uri As Uri) As String
        Return GetQueryParameter("code", uri)
    End Function

    Public Function GetProviderFromUri(uri As Uri) As String
        Return GetQueryParameter("provider", uri)
    End Function

    Public Function GetUrl(redirect As String, baseUrl As String) As String
        Dim state As UrlState = New UrlState With {.prileliaRedirect = redirect}
        ' Escaping keeps the JSON braces, quotes and colons intact inside the URL; a Nothing
        ' redirect serializes as null.
        Dim jsonState As String = Uri.EscapeDataString(JsonConvert.SerializeObject(state))
        Return baseUrl & jsonState
    End Function

    Private Function GetPort() As Integer
        ' Port 0 makes the OS choose a free port, and stopping at once frees that port so
        ' HttpListener can bind it.
        Dim l = New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = DirectCast(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing when Start fails, for example when access is denied
    ''' without a reservation, which lets the chain move on.
    ''' </summary>
    Private Function RunListener(prefix As String) As HttpListener
        Dim listener As HttpListener = New HttpListener()
        listener.Prefixes.Add(prefix)

        Try
            listener.Start()
        Catch ex As HttpListenerException
            listener = Nothing
        Catch ex As Exception
            listener = Nothing
        End Try

        Return listener
    End Function

    Private Sub RunNetSh(prefix As String)
        Dim userIdName = Environment.GetEnvironmentVariable("USERNAME")
        Dim userDomainName = Environment.GetEnvironmentVariable("USERDOMAIN")
        Dim args$ = String.Format("http add urlacl url={0} user=""{1}\{2}"" listen=yes", prefix, userDomainName, userIdName)
        ' The runas verb needs shell execute. WaitForExit ensures the reservation exists before
        ' RunListener runs; the exit code is ignored, so a failed netsh appears as RunListener
        ' returning Nothing.
        Process.Start(New ProcessStartInfo("netsh", args) With {.Verb = "runas", .CreateNoWindow = True, .WindowStyle = ProcessWindowStyle.Hidden, .UseShellExecute = True}).WaitForExit()
    End Sub

End Module

''' <summary>
''' The property name becomes the JSON key sent in the sign-in URL.
''' </summary>
Friend Class UrlState
    Public Property prileliaRedirect As String
End Class
