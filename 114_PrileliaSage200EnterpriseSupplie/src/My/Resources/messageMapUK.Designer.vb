Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class messageMapUK
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Prilelia.Sage200Enterprise.SalesOrder.messageMapUK", GetType(messageMapUK).Assembly)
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
        
        Friend Shared ReadOnly Property CustomerRequired() As String
            Get
                Return ResourceManager.GetString("CustomerRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidCode() As String
            Get
                Return ResourceManager.GetString("InvalidCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InValidCountryCode() As String
            Get
                Return ResourceManager.GetString("InValidCountryCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidCustomer() As String
            Get
                Return ResourceManager.GetString("InvalidCustomer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidDocumentNo() As String
            Get
                Return ResourceManager.GetString("InvalidDocumentNo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidNominalCode() As String
            Get
                Return ResourceManager.GetString("InvalidNominalCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidPaymentMethod() As String
            Get
                Return ResourceManager.GetString("InvalidPaymentMethod", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidTaxCode() As String
            Get
                Return ResourceManager.GetString("InvalidTaxCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidTaxCodeHeader() As String
            Get
                Return ResourceManager.GetString("InvalidTaxCodeHeader", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidUseOfDiscount() As String
            Get
                Return ResourceManager.GetString("InvalidUseOfDiscount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidUseOfWarehouse() As String
            Get
                Return ResourceManager.GetString("InvalidUseOfWarehouse", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidWarehouse() As String
            Get
                Return ResourceManager.GetString("InvalidWarehouse", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ItemDescriptionRequired() As String
            Get
                Return ResourceManager.GetString("ItemDescriptionRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LineQuantityRequired() As String
            Get
                Return ResourceManager.GetString("LineQuantityRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LineTypeAndLineNumberMismatch() As String
            Get
                Return ResourceManager.GetString("LineTypeAndLineNumberMismatch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OrderIsNotLive() As String
            Get
                Return ResourceManager.GetString("OrderIsNotLive", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
