Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CrmService
    
    ''' <summary>
    ''' The binding name ties the class to the binding that every SoapDocumentMethod below belongs
    ''' to. Each public operation passes its arguments to Invoke or InvokeAsync of the base
    ''' SoapHttpClientProtocol. The base class finds the synchronous method of that name, builds the
    ''' SOAP request from its attributes, posts it to Url, and turns the response back into the
    ''' declared return type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebServiceSoapBinding", [Namespace]:="http://tempuri.org/type")>  _
    Public Class WebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One lazily created callback field per operation, so each async call of that operation
        ''' reuses the same delegate.
        ''' </summary>
        Private logonOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Backing field for the session header. One instance is shared by every call made through
        ''' this proxy, so concurrent calls on one proxy all send the same session.
        ''' </summary>
        Private sessionHeaderValueField As SessionHeader
        
        ''' <summary>
        ''' Like every callback field here, it stays Nothing until the first async call of its
        ''' operation. After that it is never cleared, so the delegate lives as long as the proxy.
        ''' </summary>
        Private logoffOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' It is paired with OnnextOperationCompleted. Each async method both fills and passes its
        ''' own field, so renaming one without the other leaves a method that no longer compiles or
        ''' that hands over the wrong callback.
        ''' </summary>
        Private nextOperationCompleted As System.Threading.SendOrPostCallback
        
        Private nextqueryrecordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private queryOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled only by the three-argument queryentityAsync. The two-argument overload reaches it
        ''' by forwarding, so both async forms share one delegate.
        ''' </summary>
        Private queryentityOperationCompleted As System.Threading.SendOrPostCallback
        
        Private queryidOperationCompleted As System.Threading.SendOrPostCallback
        
        Private queryidnodateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private queryrecordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private addOperationCompleted As System.Threading.SendOrPostCallback
        
        Private addrecordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private updaterecordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private updateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private deleteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private addresourceOperationCompleted As System.Threading.SendOrPostCallback
        
        Private altercolumnwidthOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getmetadataOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getallmetadataOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getdropdownvaluesOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the last of the per-operation fields. A new operation follows the same shape:
        ''' one field, one event, a synchronous method, two async overloads and a completion method.
        ''' </summary>
        Private getversionstringOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the credentials choice belongs to the caller and not to the constructor. The
        ''' Url setter reads it to decide whether it may clear default credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            ' The base constructor runs first and leaves UseDefaultCredentials false. Timeouts,
            ' proxy settings and other transport options keep the base class defaults, since
            ' nothing below changes them.
            MyBase.New
            ' This goes through the shadowed Url setter. At this point MyBase.Url is still
            ' Nothing, so the local check on the old address returns false and the credentials are
            ' left alone.
            Me.Url = Global.Prilelia.Sage200.My.MySettings.Default.Prilelia_Sage200_CrmService_WebService
            ' The test runs on the address just stored. For example, a setting whose host is
            ' localhost on port 8080 takes the first branch. The same host on port 80, any other
            ' host name, or a setting of Nothing takes the Else branch.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Default credentials are those of the account running the process. A local
                ' service that checks Windows identity therefore sees the current user without a
                ' password being set in code.
                Me.UseDefaultCredentials = true
                ' This must come after the assignment on the previous line. The shadowed
                ' UseDefaultCredentials setter marks the flag as explicit, and this line resets it
                ' so the constructor's own choice still counts as implicit. Swapping the two lines
                ' would stop a later Url change from clearing the credentials.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local starting address the flag is marked explicit, so later Url
                ' changes never touch UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Every operation except logon carries a SoapHeader attribute that names this property by
        ''' the string "SessionHeaderValue". Renaming the property without changing those attribute
        ''' strings breaks the header on every call. Set this from the logon outcome before calling
        ''' any other operation.
        ''' </summary>
        Public Property SessionHeaderValue() As SessionHeader
            Get
                ' The getter returns the stored header object itself, not a copy. Changing its
                ' members after a call therefore changes what later calls on this proxy send.
                Return Me.sessionHeaderValueField
            End Get
            Set
                ' No check is made, and Nothing is accepted. Whatever is stored here is what the
                ' next call with a session header sends, so replacing it moves every later call on
                ' this proxy to the new session.
                Me.sessionHeaderValueField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This property shadows the base one rather than overriding it. Code that holds the proxy
        ''' through a SoapHttpClientProtocol reference reaches the base Url directly and skips the
        ''' credentials check below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Example: the old address is localhost on port 8080, the flag is false, and the
                ' new address is another host. All three tests pass and default credentials are
                ' switched off. Moving between two localhost ports, or any change after an
                ' explicit credentials assignment, leaves them as they were. Because of AndAlso,
                ' the new address is parsed only when the first two tests pass.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writing to MyBase bypasses the shadowed setter below. The flag therefore
                    ' stays false, and the credentials choice stays implicit for any later address
                    ' change.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base URL is assigned only after the check above, because the check has to
                ' read the old address from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Also shadowed, so an assignment made through a base-class reference changes credentials
        ''' without setting the flag. A later Url change made through this class can then still
        ''' clear them.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment counts as explicit, including setting it to false. From then on
                ' the Url setter never changes the credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event logonCompleted As logonCompletedEventHandler
        
        '''<remarks/>
        Public Event logoffCompleted As logoffCompletedEventHandler
        
        '''<remarks/>
        Public Event nextCompleted As nextCompletedEventHandler
        
        '''<remarks/>
        Public Event nextqueryrecordCompleted As nextqueryrecordCompletedEventHandler
        
        '''<remarks/>
        Public Event queryCompleted As queryCompletedEventHandler
        
        '''<remarks/>
        Public Event queryentityCompleted As queryentityCompletedEventHandler
        
        '''<remarks/>
        Public Event queryidCompleted As queryidCompletedEventHandler
        
        '''<remarks/>
        Public Event queryidnodateCompleted As queryidnodateCompletedEventHandler
        
        '''<remarks/>
        Public Event queryrecordCompleted As queryrecordCompletedEventHandler
        
        '''<remarks/>
        Public Event addCompleted As addCompletedEventHandler
        
        '''<remarks/>
        Public Event addrecordCompleted As addrecordCompletedEventHandler
        
        '''<remarks/>
        Public Event updaterecordCompleted As updaterecordCompletedEventHandler
        
        '''<remarks/>
        Public Event updateCompleted As updateCompletedEventHandler
        
        '''<remarks/>
        Public Event deleteCompleted As deleteCompletedEventHandler
        
        '''<remarks/>
        Public Event addresourceCompleted As addresourceCompletedEventHandler
        
        '''<remarks/>
        Public Event altercolumnwidthCompleted As altercolumnwidthCompletedEventHandler
        
        '''<remarks/>
        Public Event getmetadataCompleted As getmetadataCompletedEventHandler
        
        '''<remarks/>
        Public Event getallmetadataCompleted As getallmetadataCompletedEventHandler
        
        '''<remarks/>
        Public Event getdropdownvaluesCompleted As getdropdownvaluesCompletedEventHandler
        
        '''<remarks/>
        Public Event getversionstringCompleted As getversionstringCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="logonresponsetype", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logon(ByVal username As String, ByVal password As String) As <System.Xml.Serialization.XmlElementAttribute("result")> logonresult
            ' Invoke finds the web method by the name string and serializes the array against that
            ' method's parameters by position. The string must match the method name, and the
            ' array order must match the parameter order. results(0) is the single "result"
            ' element of the response.
            Dim results() As Object = Me.Invoke("logon", New Object() {username, password})
            ' A SOAP fault from the server reaches the caller here as the SoapException raised by
            ' Invoke, and a transport failure as a WebException. logon carries no SoapHeader
            ' attribute, so no session header goes with it even when SessionHeaderValue is already
            ' set.
            Return CType(results(0),logonresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logonAsync(ByVal username As String, ByVal password As String)
            ' The short overload passes Nothing as userState. The completion handler then gets
            ' Nothing as UserState and cannot tell this call from another logon still in flight.
            Me.logonAsync(username, password, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logonAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
            ' The callback delegate is created once per proxy on first use and reused for every
            ' later call of this operation.
            If (Me.logonOperationCompleted Is Nothing) Then
                ' AddressOf binds the delegate to this instance, so the completion raises the
                ' event of the proxy that started the call and not of another proxy.
                Me.logonOperationCompleted = AddressOf Me.OnlogonOperationCompleted
            End If
            ' InvokeAsync uses the metadata of the synchronous logon method through its name. The
            ' async request is therefore serialized the same way, although this overload carries
            ' no XML attributes of its own.
            Me.InvokeAsync("logon", New Object() {username, password}, Me.logonOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when an async logon finishes. If no handler is attached to logonCompleted, the
        ''' outcome is dropped, including any error. Failures of an async call reach the caller only
        ''' through the Error property of the event args, never as a thrown exception. The same
        ''' pattern holds for every On...OperationCompleted method below.
        ''' </summary>
        Private Sub OnlogonOperationCompleted(ByVal arg As Object)
            ' logonCompletedEvent is the hidden delegate field the language creates for the
            ' logonCompleted event. It is Nothing until a handler is added with AddHandler or
            ' Handles, and the check runs at completion time, so a handler added while the call is
            ' in flight still runs.
            If (Not (Me.logonCompletedEvent) Is Nothing) Then
                ' The argument is always the InvokeCompletedEventArgs that InvokeAsync hands to
                ' the callback. It holds the results, the error, the cancellation flag and the
                ' caller's userState.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event is raised through the synchronization context captured when
                ' InvokeAsync was called. In a UI application, handlers therefore run on the
                ' thread that started the call.
                RaiseEvent logonCompleted(Me, New logonCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="logoffresponsetype", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logoff(ByVal sessionId As String) As <System.Xml.Serialization.XmlElementAttribute("result")> logoffresult
            ' logoff sends the session in two places: the session header and the sessionId
            ' argument in the body.
            Dim results() As Object = Me.Invoke("logoff", New Object() {sessionId})
            ' The proxy does not clear SessionHeaderValue after this call. The old header stays in
            ' place and goes out with every later call until the caller replaces it.
            Return CType(results(0),logoffresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logoffAsync(ByVal sessionId As String)
            ' This forwards with a userState of Nothing, like every short async overload in this
            ' class.
            Me.logoffAsync(sessionId, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logoffAsync(ByVal sessionId As String, ByVal userState As Object)
            If (Me.logoffOperationCompleted Is Nothing) Then
                Me.logoffOperationCompleted = AddressOf Me.OnlogoffOperationCompleted
            End If
            ' The body argument and the header are filled independently, so the proxy sends a
            ' sessionId that differs from SessionHeaderValue exactly as given, without any check.
            Me.InvokeAsync("logoff", New Object() {sessionId}, Me.logoffOperationCompleted, userState)
        End Sub
        
        Private Sub OnlogoffOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the outcome of an async logoff is dropped, so a failed
            ' logoff goes unnoticed unless something listens to logoffCompleted.
            If (Not (Me.logoffCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent logoffCompleted(Me, New logoffCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="nextresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function [next]() As <System.Xml.Serialization.XmlElementAttribute("result")> queryresult
            ' [next] is bracketed because Next is a Visual Basic keyword; the SOAP operation is
            ' still called "next". New Object(-1) {} is an empty argument array, since an upper
            ' bound of -1 gives zero elements. With no arguments, only the session header can tell
            ' the server which result set to continue.
            Dim results() As Object = Me.Invoke("next", New Object(-1) {})
            ' The proxy keeps no paging position of its own. Any position between calls of next
            ' can only live with the server session named by the header.
            Return CType(results(0),queryresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub nextAsync()
            ' Even with no operation arguments, the async form still takes a userState, and this
            ' overload supplies Nothing.
            Me.nextAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub nextAsync(ByVal userState As Object)
            If (Me.nextOperationCompleted Is Nothing) Then
                Me.nextOperationCompleted = AddressOf Me.OnnextOperationCompleted
            End If
            ' The zero-length array must match the zero parameters of [next]. Passing any element
            ' would not line up with the method's parameter list during serialization.
            Me.InvokeAsync("next", New Object(-1) {}, Me.nextOperationCompleted, userState)
        End Sub
        
        Private Sub OnnextOperationCompleted(ByVal arg As Object)
            If (Not (Me.nextCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' If a handler throws, the exception rises from this callback on the thread of the
                ' captured synchronization context, not from nextAsync, which has already
                ' returned.
                RaiseEvent nextCompleted(Me, New nextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="nextqueryrecordresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function nextqueryrecord() As <System.Xml.Serialization.XmlElementAttribute("result")> queryrecordresult
            ' Takes no arguments either, so the session header is the only link to the earlier
            ' queryrecord call whose rows it continues.
            Dim results() As Object = Me.Invoke("nextqueryrecord", New Object(-1) {})
            ' Its return type matches queryrecord, while next returns the queryresult type used by
            ' query. Each continuation operation is therefore tied to its own starting operation
            ' by result type.
            Return CType(results(0),queryrecordresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub nextqueryrecordAsync()
            ' This forwards with Nothing as userState, so completions of overlapping
            ' nextqueryrecord calls made this way cannot be matched to their calls.
            Me.nextqueryrecordAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub nextqueryrecordAsync(ByVal userState As Object)
            If (Me.nextqueryrecordOperationCompleted Is Nothing) Then
                Me.nextqueryrecordOperationCompleted = AddressOf Me.OnnextqueryrecordOperationCompleted
            End If
            ' No arguments are sent here either. The request body is the wrapped element alone,
            ' with the session header beside it.
            Me.InvokeAsync("nextqueryrecord", New Object(-1) {}, Me.nextqueryrecordOperationCompleted, userState)
        End Sub
        
        Private Sub OnnextqueryrecordOperationCompleted(ByVal arg As Object)
            If (Not (Me.nextqueryrecordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The completion method casts its argument back to InvokeCompletedEventArgs.
                ' Calling it with any other object would throw, so only InvokeAsync is meant to
                ' call it through the stored delegate.
                RaiseEvent nextqueryrecordCompleted(Me, New nextqueryrecordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="queryresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function query(ByVal queryString As String, ByVal entityname As String) As <System.Xml.Serialization.XmlElementAttribute("result")> queryresult
            ' With the wrapped literal style, each parameter becomes an element named after the
            ' parameter of this synchronous method, here queryString and entityname. Renaming
            ' either parameter changes the XML the server receives.
            Dim results() As Object = Me.Invoke("query", New Object() {queryString, entityname})
            ' If the response deserializes to a type other than queryresult, the cast throws
            ' InvalidCastException at this line, after the server has already done the work.
            Return CType(results(0),queryresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub queryAsync(ByVal queryString As String, ByVal entityname As String)
            ' Argument order is the only link to the wire format, so the forwarding call keeps
            ' queryString first and entityname second.
            Me.queryAsync(queryString, entityname, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub queryAsync(ByVal queryString As String, ByVal entityname As String, ByVal userState As Object)
            If (Me.queryOperationCompleted Is Nothing) Then
                Me.queryOperationCompleted = AddressOf Me.OnqueryOperationCompleted
            End If
            ' The strings are placed in a new array when the call is made. Reassigning the
            ' caller's variables afterwards does not change the request.
            Me.InvokeAsync("query", New Object() {queryString, entityname}, Me.queryOperationCompleted, userState)
        End Sub
        
        Private Sub OnqueryOperationCompleted(ByVal arg As Object)
            If (Not (Me.queryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed through unchanged. The event
                ' args are the only place an async query's failure can be seen.
                RaiseEvent queryCompleted(Me, New queryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="queryentityresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function queryentity(ByVal id As Integer, ByVal entityname As String) As <System.Xml.Serialization.XmlElementAttribute("result")> queryentityresult
            ' The integer id is boxed into the Object array and written as the text of its
            ' element. Because the order is positional, swapping id and entityname in this array
            ' makes serialization fail before anything is sent, rather than reaching the server.
            Dim results() As Object = Me.Invoke("queryentity", New Object() {id, entityname})
            Return CType(results(0),queryentityresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub queryentityAsync(ByVal id As Integer, ByVal entityname As String)
            ' The async overload takes id as Integer too, so a caller with a non-integer key
            ' cannot use this operation without converting first.
            Me.queryentityAsync(id, entityname, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub queryentityAsync(ByVal id As Integer, ByVal entityname As String, ByVal userState As Object)
            If (Me.queryentityOperationCompleted Is Nothing) Then
                Me.queryentityOperationCompleted = AddressOf Me.OnqueryentityOperationCompleted
            End If
            ' The same positional order as the synchronous method is required, because InvokeAsync
            ' matches this array against the synchronous queryentity parameters.
            Me.InvokeAsync("queryentity", New Object() {id, entityname}, Me.queryentityOperationCompleted, userState)
        End Sub
        
        Private Sub OnqueryentityOperationCompleted(ByVal arg As Object)
            If (Not (Me.queryentityCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent queryentityCompleted(Me, New queryentityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="queryidresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function queryid(ByVal queryString As String, ByVal entityname As String, ByVal orderby As String, ByVal journaltoken As Date, <System.Xml.Serialization.XmlIgnoreAttribute()> ByVal journaltokenSpecified As Boolean, ByVal showdeletedrecords As Boolean) As <System.Xml.Serialization.XmlElementAttribute("result")> queryidresult
            ' Because journaltokenSpecified carries XmlIgnore, it is not sent as an element. The
            ' XML serializer instead treats it as the "specified" flag for journaltoken. When it
            ' is false, the journaltoken element is left out of the request, whatever date was
            ' passed.
            Dim results() As Object = Me.Invoke("queryid", New Object() {queryString, entityname, orderby, journaltoken, journaltokenSpecified, showdeletedrecords})
            ' Example: passing any date with journaltokenSpecified False sends queryString,
            ' entityname, orderby and showdeletedrecords only. Passing True sends the date as
            ' well. showdeletedrecords is always sent, as the text true or false.
            Return CType(results(0),queryidresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub queryidAsync(ByVal queryString As String, ByVal entityname As String, ByVal orderby As String, ByVal journaltoken As Date, ByVal journaltokenSpecified As Boolean, ByVal showdeletedrecords As Boolean)
            ' The async overloads carry no XmlIgnore on journaltokenSpecified. That makes no
            ' difference, because the request is built from the attributes of the synchronous
            ' queryid.
            Me.queryidAsync(queryString, entityname, orderby, journaltoken, journaltokenSpecified, showdeletedrecords, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub queryidAsync(ByVal queryString As String, ByVal entityname As String, ByVal orderby As String, ByVal journaltoken As Date, ByVal journaltokenSpecified As Boolean, ByVal showdeletedrecords As Boolean, ByVal userState As Object)
            If (Me.queryidOperationCompleted Is Nothing) Then
                Me.queryidOperationCompleted = AddressOf Me.OnqueryidOperationCompleted
            End If
            ' journaltokenSpecified still takes a slot in the array, fifth of six. Leaving it out
            ' would shift showdeletedrecords into its place and break the positional match.
            Me.InvokeAsync("queryid", New Object() {queryString, entityname, orderby, journaltoken, journaltokenSpecified, showdeletedrecords}, Me.queryidOperationCompleted, userState)
        End Sub
        
        Private Sub OnqueryidOperationCompleted(ByVal arg As Object)
            If (Not (Me.queryidCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event fires for cancelled and failed calls as well as successful ones.
                ' Handlers have to check Error and Cancelled before reading the result.
                RaiseEvent queryidCompleted(Me, New queryidCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="queryidnodateresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function queryidnodate(ByVal queryString As String, ByVal entityname As String, ByVal showdeletedrecords As Boolean) As <System.Xml.Serialization.XmlElementAttribute("result")> queryidnodateresult
            ' Same as queryid but with no journal token, so the query cannot be limited by date.
            Dim results() As Object = Me.Invoke("queryidnodate", New Object() {queryString, entityname, showdeletedrecords})
            ' Three arguments go out, in the order queryString, entityname, showdeletedrecords.
            ' There is no orderby parameter, so the order of the returned ids rests with the
            ' server.
            Return CType(results(0),queryidnodateresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub queryidnodateAsync(ByVal queryString As String, ByVal entityname As String, ByVal showdeletedrecords As Boolean)
            ' This forwards with Nothing as userState. The four-argument overload is the one that
            ' lets a caller match the completion to its call.
            Me.queryidnodateAsync(queryString, entityname, showdeletedrecords, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub queryidnodateAsync(ByVal queryString As String, ByVal entityname As String, ByVal showdeletedrecords As Boolean, ByVal userState As Object)
            If (Me.queryidnodateOperationCompleted Is Nothing) Then
                Me.queryidnodateOperationCompleted = AddressOf Me.OnqueryidnodateOperationCompleted
            End If
            ' The same array order as the synchronous method is used. A Boolean in the third slot
            ' is required, since that slot maps to showdeletedrecords.
            Me.InvokeAsync("queryidnodate", New Object() {queryString, entityname, showdeletedrecords}, Me.queryidnodateOperationCompleted, userState)
        End Sub
        
        Private Sub OnqueryidnodateOperationCompleted(ByVal arg As Object)
            If (Not (Me.queryidnodateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent queryidnodateCompleted(Me, New queryidnodateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="queryrecordresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function queryrecord(ByVal fieldlist As String, ByVal queryString As String, ByVal entityname As String, ByVal orderby As String) As <System.Xml.Serialization.XmlElementAttribute("result")> queryrecordresult
            ' fieldlist comes first here, before queryString, unlike query and queryid. Positional
            ' callers must keep that order.
            Dim results() As Object = Me.Invoke("queryrecord", New Object() {fieldlist, queryString, entityname, orderby})
            ' Example of the order: a caller passing a field list, a query, an entity name and an
            ' ordering fills the four slots exactly in that sequence. Passing the query first
            ' would send it as the fieldlist element.
            Return CType(results(0),queryrecordresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub queryrecordAsync(ByVal fieldlist As String, ByVal queryString As String, ByVal entityname As String, ByVal orderby As String)
            ' This forwards all four strings unchanged and in the same order, adding Nothing as
            ' userState.
            Me.queryrecordAsync(fieldlist, queryString, entityname, orderby, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub queryrecordAsync(ByVal fieldlist As String, ByVal queryString As String, ByVal entityname As String, ByVal orderby As String, ByVal userState As Object)
            If (Me.queryrecordOperationCompleted Is Nothing) Then
                Me.queryrecordOperationCompleted = AddressOf Me.OnqueryrecordOperationCompleted
            End If
            ' The argument array is rebuilt here in the same order as the synchronous queryrecord.
            ' A change to one method's parameter order has to be made in both.
            Me.InvokeAsync("queryrecord", New Object() {fieldlist, queryString, entityname, orderby}, Me.queryrecordOperationCompleted, userState)
        End Sub
        
        Private Sub OnqueryrecordOperationCompleted(ByVal arg As Object)
            If (Not (Me.queryrecordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A handler that reads more rows can call nextqueryrecordAsync from inside this
                ' event. That starts a new request with its own completion, rather than continuing
                ' this one.
                RaiseEvent queryrecordCompleted(Me, New queryrecordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="addresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function add(ByVal entityname As String, <System.Xml.Serialization.XmlElementAttribute("records")> ByVal records() As ewarebase) As <System.Xml.Serialization.XmlElementAttribute("result")> addresult
            ' XmlElement("records") on the array writes each record as its own repeated "records"
            ' element, with no wrapping element. An empty array sends no records elements at all.
            Dim results() As Object = Me.Invoke("add", New Object() {entityname, records})
            ' Each element is serialized through the ewarebase declaration. An object of a
            ' subclass the serializer has not been told about makes Invoke throw before the
            ' request is sent.
            Return CType(results(0),addresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub addAsync(ByVal entityname As String, ByVal records() As ewarebase)
            ' The records array is passed by reference, not copied. Changing its contents before
            ' the request is written could change what is sent.
            Me.addAsync(entityname, records, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub addAsync(ByVal entityname As String, ByVal records() As ewarebase, ByVal userState As Object)
            If (Me.addOperationCompleted Is Nothing) Then
                Me.addOperationCompleted = AddressOf Me.OnaddOperationCompleted
            End If
            ' entityname and records keep the same two slots as in the synchronous add. The array
            ' itself travels as one argument in the second slot.
            Me.InvokeAsync("add", New Object() {entityname, records}, Me.addOperationCompleted, userState)
        End Sub
        
        Private Sub OnaddOperationCompleted(ByVal arg As Object)
            If (Not (Me.addCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completion always raises addCompleted, never addrecordCompleted. The two
                ' operations share a result type but report through separate events.
                RaiseEvent addCompleted(Me, New addCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="addrecordresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function addrecord(ByVal entityname As String, <System.Xml.Serialization.XmlElementAttribute("records")> ByVal records() As ewarebase) As <System.Xml.Serialization.XmlElementAttribute("result")> addresult
            ' A separate SOAP operation from add, but it returns the same addresult type.
            Dim results() As Object = Me.Invoke("addrecord", New Object() {entityname, records})
            ' The request element is named addrecord, not add, and its records are written as
            ' repeated records elements in the same way. Only the operation name tells the two
            ' apart on the wire.
            Return CType(results(0),addresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub addrecordAsync(ByVal entityname As String, ByVal records() As ewarebase)
            ' This forwards with Nothing as userState, like the short overloads of add, update and
            ' delete.
            Me.addrecordAsync(entityname, records, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub addrecordAsync(ByVal entityname As String, ByVal records() As ewarebase, ByVal userState As Object)
            If (Me.addrecordOperationCompleted Is Nothing) Then
                Me.addrecordOperationCompleted = AddressOf Me.OnaddrecordOperationCompleted
            End If
            ' The operation name passed here has to be "addrecord". Passing "add" would silently
            ' run the other operation with the same arguments.
            Me.InvokeAsync("addrecord", New Object() {entityname, records}, Me.addrecordOperationCompleted, userState)
        End Sub
        
        Private Sub OnaddrecordOperationCompleted(ByVal arg As Object)
            If (Not (Me.addrecordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent addrecordCompleted(Me, New addrecordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="updaterecordresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function updaterecord(ByVal entityname As String, <System.Xml.Serialization.XmlElementAttribute("records")> ByVal records() As ewarebase) As <System.Xml.Serialization.XmlElementAttribute("result")> updateresult
            ' A separate SOAP operation from update, but it returns the same updateresult type.
            Dim results() As Object = Me.Invoke("updaterecord", New Object() {entityname, records})
            ' The records are written as repeated records elements. An array of Nothing entries or
            ' mixed subclasses follows the same serializer rules as add.
            Return CType(results(0),updateresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub updaterecordAsync(ByVal entityname As String, ByVal records() As ewarebase)
            ' The async form takes the same two arguments and hands them to the three-argument
            ' overload unchanged.
            Me.updaterecordAsync(entityname, records, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub updaterecordAsync(ByVal entityname As String, ByVal records() As ewarebase, ByVal userState As Object)
            If (Me.updaterecordOperationCompleted Is Nothing) Then
                Me.updaterecordOperationCompleted = AddressOf Me.OnupdaterecordOperationCompleted
            End If
            ' The updaterecord string selects both the method metadata and the SOAP operation, so
            ' it must match the synchronous method name exactly.
            Me.InvokeAsync("updaterecord", New Object() {entityname, records}, Me.updaterecordOperationCompleted, userState)
        End Sub
        
        Private Sub OnupdaterecordOperationCompleted(ByVal arg As Object)
            If (Not (Me.updaterecordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' updaterecordCompleted is raised separately from updateCompleted, even though
                ' both carry an updateresult.
                RaiseEvent updaterecordCompleted(Me, New updaterecordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="updateresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function update(ByVal entityname As String, <System.Xml.Serialization.XmlElementAttribute("records")> ByVal records() As ewarebase) As <System.Xml.Serialization.XmlElementAttribute("result")> updateresult
            ' Same shape as add: the entity name goes in the first slot and the records array in
            ' the second. The server receives an update element holding them.
            Dim results() As Object = Me.Invoke("update", New Object() {entityname, records})
            Return CType(results(0),updateresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub updateAsync(ByVal entityname As String, ByVal records() As ewarebase)
            ' This forwards with Nothing as userState, so overlapping update calls started this
            ' way look alike to the handler.
            Me.updateAsync(entityname, records, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub updateAsync(ByVal entityname As String, ByVal records() As ewarebase, ByVal userState As Object)
            If (Me.updateOperationCompleted Is Nothing) Then
                Me.updateOperationCompleted = AddressOf Me.OnupdateOperationCompleted
            End If
            ' The records array is placed in the request without being copied, as in the
            ' synchronous update.
            Me.InvokeAsync("update", New Object() {entityname, records}, Me.updateOperationCompleted, userState)
        End Sub
        
        Private Sub OnupdateOperationCompleted(ByVal arg As Object)
            If (Not (Me.updateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Failures in an async update reach the caller only through the Error of these
                ' args. Nothing is thrown to the code that started the call.
                RaiseEvent updateCompleted(Me, New updateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="deleteresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function delete(ByVal entityname As String, <System.Xml.Serialization.XmlElementAttribute("records")> ByVal records() As ewarebase) As <System.Xml.Serialization.XmlElementAttribute("result")> deleteresult
            ' The records to delete are passed as full ewarebase objects, in the same shape used
            ' for add and update.
            Dim results() As Object = Me.Invoke("delete", New Object() {entityname, records})
            ' The deleteresult is returned as the server sent it. No check is made here on how
            ' many of the passed records were removed.
            Return CType(results(0),deleteresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub deleteAsync(ByVal entityname As String, ByVal records() As ewarebase)
            ' This forwards with Nothing as userState, keeping the entity name and records
            ' unchanged.
            Me.deleteAsync(entityname, records, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub deleteAsync(ByVal entityname As String, ByVal records() As ewarebase, ByVal userState As Object)
            If (Me.deleteOperationCompleted Is Nothing) Then
                Me.deleteOperationCompleted = AddressOf Me.OndeleteOperationCompleted
            End If
            ' The argument array mirrors the synchronous delete. Keeping the order entityname,
            ' records is required for the positional match.
            Me.InvokeAsync("delete", New Object() {entityname, records}, Me.deleteOperationCompleted, userState)
        End Sub
        
        Private Sub OndeleteOperationCompleted(ByVal arg As Object)
            If (Not (Me.deleteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Only deleteCompleted is raised. A caller using several record operations needs a
                ' handler on each event it starts.
                RaiseEvent deleteCompleted(Me, New deleteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="addresourceresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function addresource(ByVal entityname As String, <System.Xml.Serialization.XmlElementAttribute("records")> ByVal records() As ewarebase) As <System.Xml.Serialization.XmlElementAttribute("result")> addresourceresult
            ' The shape is the same as add, with entityname and a repeated records element. The
            ' server receives an addresource element instead.
            Dim results() As Object = Me.Invoke("addresource", New Object() {entityname, records})
            ' The result is cast to addresourceresult, a type of its own that is not shared with
            ' add or addrecord.
            Return CType(results(0),addresourceresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub addresourceAsync(ByVal entityname As String, ByVal records() As ewarebase)
            ' This forwards with Nothing as userState to the three-argument overload.
            Me.addresourceAsync(entityname, records, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub addresourceAsync(ByVal entityname As String, ByVal records() As ewarebase, ByVal userState As Object)
            If (Me.addresourceOperationCompleted Is Nothing) Then
                Me.addresourceOperationCompleted = AddressOf Me.OnaddresourceOperationCompleted
            End If
            ' The "addresource" string has to match the synchronous method name so InvokeAsync
            ' picks up its request and response element names.
            Me.InvokeAsync("addresource", New Object() {entityname, records}, Me.addresourceOperationCompleted, userState)
        End Sub
        
        Private Sub OnaddresourceOperationCompleted(ByVal arg As Object)
            If (Not (Me.addresourceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent addresourceCompleted(Me, New addresourceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestElementName:="columnwidth", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="columnwidthresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function altercolumnwidth(ByVal entityname As String, ByVal columnname As String, ByVal width As String) As <System.Xml.Serialization.XmlElementAttribute("result")> columnwidthresult
            ' RequestElementName makes the request body element "columnwidth" rather than the
            ' method name. The Invoke string must still be "altercolumnwidth", since it names the
            ' .NET method. The width is sent as text, not as a number.
            Dim results() As Object = Me.Invoke("altercolumnwidth", New Object() {entityname, columnname, width})
            ' Example of the message: a call with an entity name, a column name and the text of a
            ' width sends a columnwidth element holding entityname, columnname and width. The
            ' reply is read from a columnwidthresponse element.
            Return CType(results(0),columnwidthresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub altercolumnwidthAsync(ByVal entityname As String, ByVal columnname As String, ByVal width As String)
            ' The width stays a String in the async overloads too, so any text the caller passes
            ' is sent unchecked.
            Me.altercolumnwidthAsync(entityname, columnname, width, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub altercolumnwidthAsync(ByVal entityname As String, ByVal columnname As String, ByVal width As String, ByVal userState As Object)
            If (Me.altercolumnwidthOperationCompleted Is Nothing) Then
                Me.altercolumnwidthOperationCompleted = AddressOf Me.OnaltercolumnwidthOperationCompleted
            End If
            ' The method name, not the request element name, goes here. Using "columnwidth" would
            ' fail to find the method metadata.
            Me.InvokeAsync("altercolumnwidth", New Object() {entityname, columnname, width}, Me.altercolumnwidthOperationCompleted, userState)
        End Sub
        
        Private Sub OnaltercolumnwidthOperationCompleted(ByVal arg As Object)
            If (Not (Me.altercolumnwidthCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event is named after the method, altercolumnwidthCompleted, even though the
                ' wire elements use the columnwidth name.
                RaiseEvent altercolumnwidthCompleted(Me, New altercolumnwidthCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="getmetadataresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getmetadata(ByVal entityname As String) As <System.Xml.Serialization.XmlElementAttribute("result")> getmetadataresult
            Dim results() As Object = Me.Invoke("getmetadata", New Object() {entityname})
            ' One entity name goes in, and one getmetadataresult comes back for that entity.
            Return CType(results(0),getmetadataresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getmetadataAsync(ByVal entityname As String)
            ' This forwards with Nothing as userState.
            Me.getmetadataAsync(entityname, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getmetadataAsync(ByVal entityname As String, ByVal userState As Object)
            If (Me.getmetadataOperationCompleted Is Nothing) Then
                Me.getmetadataOperationCompleted = AddressOf Me.OngetmetadataOperationCompleted
            End If
            ' A single-element array holds the entity name, matching the one parameter of
            ' getmetadata.
            Me.InvokeAsync("getmetadata", New Object() {entityname}, Me.getmetadataOperationCompleted, userState)
        End Sub
        
        Private Sub OngetmetadataOperationCompleted(ByVal arg As Object)
            If (Not (Me.getmetadataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getmetadataCompleted(Me, New getmetadataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="getallmetadataresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getallmetadata() As <System.Xml.Serialization.XmlElementAttribute("result")> getallmetadataresult
            ' No entity is named, so the request body is an empty getallmetadata element. The
            ' session header is the only other data sent.
            Dim results() As Object = Me.Invoke("getallmetadata", New Object(-1) {})
            Return CType(results(0),getallmetadataresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getallmetadataAsync()
            ' This forwards with Nothing as userState.
            Me.getallmetadataAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getallmetadataAsync(ByVal userState As Object)
            If (Me.getallmetadataOperationCompleted Is Nothing) Then
                Me.getallmetadataOperationCompleted = AddressOf Me.OngetallmetadataOperationCompleted
            End If
            ' The empty array matches the zero parameters of getallmetadata, as with next and
            ' nextqueryrecord.
            Me.InvokeAsync("getallmetadata", New Object(-1) {}, Me.getallmetadataOperationCompleted, userState)
        End Sub
        
        Private Sub OngetallmetadataOperationCompleted(ByVal arg As Object)
            If (Not (Me.getallmetadataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getallmetadataCompleted(Me, New getallmetadataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="getdropdownvaluesresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getdropdownvalues(ByVal entityname As String) As <System.Xml.Serialization.XmlArrayAttribute("result"), System.Xml.Serialization.XmlArrayItemAttribute("records", IsNullable:=false)> dropdownvalues()
            ' The response is a "result" element holding repeated "records" items, and it is read
            ' straight into an array rather than a result wrapper like the other operations.
            Dim results() As Object = Me.Invoke("getdropdownvalues", New Object() {entityname})
            ' The array comes back as a whole. The IsNullable setting on the item attribute means
            ' an items element is never expected to be written as a nil value.
            Return CType(results(0),dropdownvalues())
        End Function
        
        '''<remarks/>
        Public Overloads Sub getdropdownvaluesAsync(ByVal entityname As String)
            ' This forwards with Nothing as userState.
            Me.getdropdownvaluesAsync(entityname, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getdropdownvaluesAsync(ByVal entityname As String, ByVal userState As Object)
            If (Me.getdropdownvaluesOperationCompleted Is Nothing) Then
                Me.getdropdownvaluesOperationCompleted = AddressOf Me.OngetdropdownvaluesOperationCompleted
            End If
            ' The entity name is the only argument. The async path reads the same array response
            ' through the synchronous method's attributes.
            Me.InvokeAsync("getdropdownvalues", New Object() {entityname}, Me.getdropdownvaluesOperationCompleted, userState)
        End Sub
        
        Private Sub OngetdropdownvaluesOperationCompleted(ByVal arg As Object)
            If (Not (Me.getdropdownvaluesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getdropdownvaluesCompleted(Me, New getdropdownvaluesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SessionHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://tempuri.org/type", ResponseElementName:="getversionstringresponse", ResponseNamespace:="http://tempuri.org/type", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getversionstring() As <System.Xml.Serialization.XmlElementAttribute("result")> getversionstringresult
            ' This call also carries the session header, so it goes through the same session as
            ' the data operations.
            Dim results() As Object = Me.Invoke("getversionstring", New Object(-1) {})
            Return CType(results(0),getversionstringresult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getversionstringAsync()
            ' This forwards with Nothing as userState.
            Me.getversionstringAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getversionstringAsync(ByVal userState As Object)
            If (Me.getversionstringOperationCompleted Is Nothing) Then
                Me.getversionstringOperationCompleted = AddressOf Me.OngetversionstringOperationCompleted
            End If
            ' The zero-length argument array matches the parameterless getversionstring.
            Me.InvokeAsync("getversionstring", New Object(-1) {}, Me.getversionstringOperationCompleted, userState)
        End Sub
        
        Private Sub OngetversionstringOperationCompleted(ByVal arg As Object)
            If (Not (Me.getversionstringCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' As with every completion method here, handlers added after the call started
                ' still run, because the null check happens only when the call finishes.
                RaiseEvent getversionstringCompleted(Me, New getversionstringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels only the pending call started with this same userState. Calls made through
            ' the overloads without userState pass Nothing, so they cannot be told apart for
            ' cancellation. Give each concurrent call its own userState object.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' The test looks only at the host name and port. It decides the default-credentials
        ''' behavior in the constructor and in the Url setter, and nothing else.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A null address counts as not local, so the constructor and Url setter treat a
            ' missing address like a remote one.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Returning false here sends the constructor into its Else branch, so a proxy
                ' built with no configured address marks the credentials as set explicitly.
                Return false
            End If
            ' A relative or malformed address makes the Uri constructor throw UriFormatException.
            ' That exception reaches the constructor of this class and the Url setter, because
            ' neither catches it.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' The port used is the effective one, so an address with no port takes the scheme
            ' default, such as 80 or 443, and fails the 1024 test.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' Example: a host of LOCALHOST on port 8080 returns true, because the name
                ' comparison ignores case. An IP loopback address on port 8080, or localhost on
                ' port 1023, returns false, since only the literal host name and a port of 1024 or
                ' more count.
                Return true
            End If
            ' Any other parsed address falls through to false. That includes an absolute file
            ' path, whose Uri has an empty host.
            Return false
        End Function
    End Class
    
End Namespace
