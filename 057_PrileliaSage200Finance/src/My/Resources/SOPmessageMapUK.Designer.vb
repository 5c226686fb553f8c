Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class SOPmessageMapUK
        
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Prilelia.Sage200.Finance.SOPmessageMapUK", GetType(SOPmessageMapUK).Assembly)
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
        
        Friend Shared ReadOnly Property AccountOnHold() As String
            Get
                Return ResourceManager.GetString("AccountOnHold", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllocationException() As String
            Get
                Return ResourceManager.GetString("AllocationException", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CompletedOrder() As String
            Get
                Return ResourceManager.GetString("CompletedOrder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CreateHoldOrder() As String
            Get
                Return ResourceManager.GetString("CreateHoldOrder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CustomerRequired() As String
            Get
                Return ResourceManager.GetString("CustomerRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DetailValueMissingExistingValue() As String
            Get
                Return ResourceManager.GetString("DetailValueMissingExistingValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DocumentNoRequired() As String
            Get
                Return ResourceManager.GetString("DocumentNoRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExistingOrderWithoutLineNumbers() As String
            Get
                Return ResourceManager.GetString("ExistingOrderWithoutLineNumbers", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Generic() As String
            Get
                Return ResourceManager.GetString("Generic", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HiddenAccount() As String
            Get
                Return ResourceManager.GetString("HiddenAccount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InconsistentDocumentNumber() As String
            Get
                Return ResourceManager.GetString("InconsistentDocumentNumber", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InsufficientQuantity() As String
            Get
                Return ResourceManager.GetString("InsufficientQuantity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidCode() As String
            Get
                Return ResourceManager.GetString("InvalidCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidCountryCode() As String
            Get
                Return ResourceManager.GetString("InvalidCountryCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidCustomer() As String
            Get
                Return ResourceManager.GetString("InvalidCustomer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidCustomerWarehouse() As String
            Get
                Return ResourceManager.GetString("InvalidCustomerWarehouse", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidDetailTaxCode() As String
            Get
                Return ResourceManager.GetString("InvalidDetailTaxCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidDocumentNo() As String
            Get
                Return ResourceManager.GetString("InvalidDocumentNo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidDocumentType() As String
            Get
                Return ResourceManager.GetString("InvalidDocumentType", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidLineNumber() As String
            Get
                Return ResourceManager.GetString("InvalidLineNumber", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidNominalCode() As String
            Get
                Return ResourceManager.GetString("InvalidNominalCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidOnHoldValue() As String
            Get
                Return ResourceManager.GetString("InvalidOnHoldValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidOpportunityID() As String
            Get
                Return ResourceManager.GetString("InvalidOpportunityID", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidPaymentMethod() As String
            Get
                Return ResourceManager.GetString("InvalidPaymentMethod", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidProjectCode() As String
            Get
                Return ResourceManager.GetString("InvalidProjectCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidProjectItem() As String
            Get
                Return ResourceManager.GetString("InvalidProjectItem", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidRevenueCode() As String
            Get
                Return ResourceManager.GetString("InvalidRevenueCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InvalidSellingUnit() As String
            Get
                Return ResourceManager.GetString("InvalidSellingUnit", resourceCulture)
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
        
        Friend Shared ReadOnly Property LineNumbersNotInSequence() As String
            Get
                Return ResourceManager.GetString("LineNumbersNotInSequence", resourceCulture)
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
        
        Friend Shared ReadOnly Property MissMatchDetailTaxNameAndCode() As String
            Get
                Return ResourceManager.GetString("MissMatchDetailTaxNameAndCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MissMatchTaxNameAndCode() As String
            Get
                Return ResourceManager.GetString("MissMatchTaxNameAndCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NoDetailLinesFoundException() As String
            Get
                Return ResourceManager.GetString("NoDetailLinesFoundException", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NoItemNeedsInvoicing() As String
            Get
                Return ResourceManager.GetString("NoItemNeedsInvoicing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NominalSpecificationModificationNotAllowed() As String
            Get
                Return ResourceManager.GetString("NominalSpecificationModificationNotAllowed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OrderBaseContext() As String
            Get
                Return ResourceManager.GetString("OrderBaseContext", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OrderIsNotLive() As String
            Get
                Return ResourceManager.GetString("OrderIsNotLive", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OrderMissingLines() As String
            Get
                Return ResourceManager.GetString("OrderMissingLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OverCreditLimit() As String
            Get
                Return ResourceManager.GetString("OverCreditLimit", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PaymentMethodRequired() As String
            Get
                Return ResourceManager.GetString("PaymentMethodRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ProjectItemRequired() As String
            Get
                Return ResourceManager.GetString("ProjectItemRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SegmentAddressNotAllowed() As String
            Get
                Return ResourceManager.GetString("SegmentAddressNotAllowed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WarehouseRequired() As String
            Get
                Return ResourceManager.GetString("WarehouseRequired", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
