Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class LedgerAllocationMessageMapUK
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Prilelia.Sage200.Finance.Common.LedgerAllocationMessageMapUK", GetType(LedgerAllocationMessageMapUK).Assembly)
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
        
        Friend Shared ReadOnly Property AccountCodeRequired() As String
            Get
                Return ResourceManager.GetString("AccountCodeRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BankCodeRequired() As String
            Get
                Return ResourceManager.GetString("BankCodeRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CashAmountRequired() As String
            Get
                Return ResourceManager.GetString("CashAmountRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CRGreaterAllocatedAmount() As String
            Get
                Return ResourceManager.GetString("CRGreaterAllocatedAmount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DBGreaterAllocatedAmount() As String
            Get
                Return ResourceManager.GetString("DBGreaterAllocatedAmount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DuplicatePaymentReference() As String
            Get
                Return ResourceManager.GetString("DuplicatePaymentReference", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DuplicateReceiptReference() As String
            Get
                Return ResourceManager.GetString("DuplicateReceiptReference", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidBankCode() As String
            Get
                Return ResourceManager.GetString("InvalidBankCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidDebitEntry() As String
            Get
                Return ResourceManager.GetString("InvalidDebitEntry", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidTrader() As String
            Get
                Return ResourceManager.GetString("InvalidTrader", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NotBalanceDiscrepancyDiscount() As String
            Get
                Return ResourceManager.GetString("NotBalanceDiscrepancyDiscount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NotBalancedReduceCreditTotal() As String
            Get
                Return ResourceManager.GetString("NotBalancedReduceCreditTotal", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OutstandingItemReferenceRequired() As String
            Get
                Return ResourceManager.GetString("OutstandingItemReferenceRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PaymentDuplicateReference() As String
            Get
                Return ResourceManager.GetString("PaymentDuplicateReference", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PaymentReferrenceRequired() As String
            Get
                Return ResourceManager.GetString("PaymentReferrenceRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ReceiptDuplicateReference() As String
            Get
                Return ResourceManager.GetString("ReceiptDuplicateReference", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ReferenceRequired() As String
            Get
                Return ResourceManager.GetString("ReferenceRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SalesReceiptReferenceRequired() As String
            Get
                Return ResourceManager.GetString("SalesReceiptReferenceRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ZeroCreditEnteries() As String
            Get
                Return ResourceManager.GetString("ZeroCreditEnteries", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ZeroDebitEnteries() As String
            Get
                Return ResourceManager.GetString("ZeroDebitEnteries", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
