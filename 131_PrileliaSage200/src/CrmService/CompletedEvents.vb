Option Strict Off
Option Explicit On

' The parts of the CRM service proxy that the other proxy files name and don't hold: the record
' field type enum, the completed-event delegates of every operation, and the completed-event
' arguments of the operations that Reference.7.vb leaves out.
Namespace CrmService

    ''' <summary>
    ''' XmlSerializer writes and reads each member by its name as text in the given schema
    ''' namespace. Renaming a member changes the XML it expects, and a value arriving from the
    ''' service that matches no member makes deserialisation fail.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/type")>  _
    Public Enum crmrecordtype
        ''' <summary>
        ''' The brackets are needed because String is a VB keyword. The name still serialises as
        ''' "string".
        ''' </summary>
        [string]
        datetime
        ''' <summary>
        ''' Bracketed for the same reason as [string]; it serialises as "integer".
        ''' </summary>
        [integer]
        ''' <summary>
        ''' Bracketed because Decimal is a keyword; it serialises as "decimal".
        ''' </summary>
        [decimal]
        ''' <summary>
        ''' With no explicit values, members number from 0 in order, so crmrecord is 4. Reordering
        ''' members changes the numbers but not the XML text.
        ''' </summary>
        crmrecord
        multiselectfield
    End Enum

    ''' <summary>
    ''' Each delegate fits the event-based async pattern: the proxy raises the event when the
    ''' matching async call finishes. The handler gets the sender and the typed arguments, whose
    ''' Result holds the call's return value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub logonCompletedEventHandler(ByVal sender As Object, ByVal e As logonCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub logoffCompletedEventHandler(ByVal sender As Object, ByVal e As logoffCompletedEventArgs)

    ''' <summary>
    ''' Fires when a paging call on the service completes. The handler reads the page from its
    ''' arguments.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub nextCompletedEventHandler(ByVal sender As Object, ByVal e As nextCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub nextqueryrecordCompletedEventHandler(ByVal sender As Object, ByVal e As nextqueryrecordCompletedEventArgs)

    ''' <summary>
    ''' Query handlers should check e.Error and e.Cancelled before reading Result, because Result
    ''' throws on failure.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub queryCompletedEventHandler(ByVal sender As Object, ByVal e As queryCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub queryentityCompletedEventHandler(ByVal sender As Object, ByVal e As queryentityCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub queryidCompletedEventHandler(ByVal sender As Object, ByVal e As queryidCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub queryidnodateCompletedEventHandler(ByVal sender As Object, ByVal e As queryidnodateCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub queryrecordCompletedEventHandler(ByVal sender As Object, ByVal e As queryrecordCompletedEventArgs)

    ''' <summary>
    ''' The add and addrecord events are separate, so a handler for one never sees the other's
    ''' completion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub addCompletedEventHandler(ByVal sender As Object, ByVal e As addCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub addrecordCompletedEventHandler(ByVal sender As Object, ByVal e As addrecordCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub updaterecordCompletedEventHandler(ByVal sender As Object, ByVal e As updaterecordCompletedEventArgs)

    ''' <summary>
    ''' Paired with updateCompletedEventArgs below, whose Result is an updateresult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub updateCompletedEventHandler(ByVal sender As Object, ByVal e As updateCompletedEventArgs)

    ''' <summary>
    ''' Paired with deleteCompletedEventArgs below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub deleteCompletedEventHandler(ByVal sender As Object, ByVal e As deleteCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub addresourceCompletedEventHandler(ByVal sender As Object, ByVal e As addresourceCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub altercolumnwidthCompletedEventHandler(ByVal sender As Object, ByVal e As altercolumnwidthCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub getmetadataCompletedEventHandler(ByVal sender As Object, ByVal e As getmetadataCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub getallmetadataCompletedEventHandler(ByVal sender As Object, ByVal e As getallmetadataCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub getdropdownvaluesCompletedEventHandler(ByVal sender As Object, ByVal e As getdropdownvaluesCompletedEventArgs)

    ''' <summary>
    ''' Last of the delegates; its arguments' Result is a getversionstringresult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub getversionstringCompletedEventHandler(ByVal sender As Object, ByVal e As getversionstringCompletedEventArgs)

    ''' <summary>
    ''' Wraps the finished async update call. The base class holds the error, cancellation flag and
    ''' user state, and this class adds the typed result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class updateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' This is the object array returned by the SOAP invoke. The return value is its first
        ''' element, which is the only one Result reads.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly, meaning the proxy, creates these arguments. The
        ''' exception, cancellation flag and caller's user state go to AsyncCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is only stored here. It is cast when Result is read, not when the event is
            ' raised.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As updateresult
            Get
                ' If the call failed this throws a TargetInvocationException wrapping Error, and
                ' if it was cancelled it throws InvalidOperationException. A result is never
                ' handed out from a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                ' If the first element is Nothing, Result is Nothing. An element of another type
                ' throws InvalidCastException, and an empty array throws IndexOutOfRangeException.
                Return CType(Me.results(0),updateresult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class deleteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Same layout as the update arguments, with the first element holding a deleteresult.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As deleteresult
            Get
                Me.RaiseExceptionIfNecessary
                ' Result cannot be read from a cancelled delete; the check above throws first.
                Return CType(Me.results(0),deleteresult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class addresourceCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The first element of the invoke results is the addresourceresult.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As addresourceresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),addresourceresult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class altercolumnwidthCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' This holds the result of the column width call, typed as columnwidthresult rather than a
        ''' name after the operation.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As columnwidthresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),columnwidthresult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getmetadataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The getmetadata call's return value sits in the first element.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As getmetadataresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),getmetadataresult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getallmetadataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The same scheme holds for getallmetadata, with its own result type.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As getallmetadataresult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),getallmetadataresult)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getdropdownvaluesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Unlike the others, the return value is an array. The whole first element is cast to
        ''' dropdownvalues(), so one call returning a three-item list gives a three-element array.
        ''' </summary>
        Public ReadOnly Property Result() As dropdownvalues()
            Get
                Me.RaiseExceptionIfNecessary
                ' An element that is not a dropdownvalues array throws here rather than giving an
                ' empty array.
                Return CType(Me.results(0),dropdownvalues())
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getversionstringCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The first element holds the version string result object, not a plain String.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As getversionstringresult
            Get
                Me.RaiseExceptionIfNecessary
                ' After the error check, this returns the service's version result as received.
                Return CType(Me.results(0),getversionstringresult)
            End Get
        End Property
    End Class

End Namespace
