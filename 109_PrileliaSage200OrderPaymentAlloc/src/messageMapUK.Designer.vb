Option Strict On
Option Explicit On

Imports System

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class messageMapUK

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Sub New()
        MyBase.New()
    End Sub

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Prilelia.Sage200Enterprise.OrderPaymentAllocation.messageMapUK", GetType(messageMapUK).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property

    Friend Shared ReadOnly Property InvalidDocumentNumber() As String
        Get
            Return ResourceManager.GetString("InvalidDocumentNumber", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property InvalidPaymentMethod() As String
        Get
            Return ResourceManager.GetString("InvalidPaymentMethod", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property InvoiceNotPosted() As String
        Get
            Return ResourceManager.GetString("InvoiceNotPosted", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property OrderNotFound() As String
        Get
            Return ResourceManager.GetString("OrderNotFound", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PaymentAgainstOrderAlreadyMade() As String
        Get
            Return ResourceManager.GetString("PaymentAgainstOrderAlreadyMade", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PaymentGreaterThanOrder() As String
        Get
            Return ResourceManager.GetString("PaymentGreaterThanOrder", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PaymentReceivedHigherThanGrossPayment() As String
        Get
            Return ResourceManager.GetString("PaymentReceivedHigherThanGrossPayment", resourceCulture)
        End Get
    End Property
End Class
