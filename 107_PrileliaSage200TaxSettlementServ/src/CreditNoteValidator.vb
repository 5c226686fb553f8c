' Creates and saves the tax settlement credit note for one account, then attaches it to the DTO
' for later steps. The add permission is checked first, and a failure is thrown as an access
' exception. A missing account, a missing reference or an unknown customer are reported as
' messages with a False result. When the amount to allocate is missing or zero, no credit note is
' made and this method does not set SageObject. TaxSettlementAllocationValidator treats that case
' as nothing to do.
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results
Imports Sage.Accounting.Common
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.TradeLedger
Imports Sage.Common.Logging
Imports Sage.ObjectStore

Public Class CreditNoteValidator
    Inherits DTOValidatorBase(Of TaxSettlementAccountDTO)

    ''' <summary>
    ''' Customer lookup and permission check, both required by the constructor and never null after
    ''' it.
    ''' </summary>
    Dim _customerDAO As Sage200.Finance.Server.SalesLedger.ICustomerDAO
    Dim _moduleAccessCheck As IModuleAccessCheck

    Public Sub New(customerDAO As Sage200.Finance.Server.SalesLedger.ICustomerDAO, moduleAccessCheck As IModuleAccessCheck)
        If customerDAO Is Nothing Then
            Throw New ArgumentNullException("customerDAO")
        End If

        If moduleAccessCheck Is Nothing Then
            Throw New ArgumentNullException("moduleAccessCheck")
        End If

        _customerDAO = customerDAO
        _moduleAccessCheck = moduleAccessCheck
    End Sub

    Protected Overrides Function InternalValidate(objectToValidate As TaxSettlementAccountDTO) As Boolean
        ' The account code is the parameter for every message this method adds.
        MessageParameters = New List(Of String)({objectToValidate.Account})

        ' The permission check comes before any input check, so a user without add rights always
        ' gets the exception.
        If Not _moduleAccessCheck.CanAdd() Then
            Throw New Sage200AccessException("You cannot create Credit Notes.")
        End If

        If String.IsNullOrWhiteSpace(objectToValidate.Account) Then
            AddMessage("AccountReferenceRequired")
            Return False
        End If

        If String.IsNullOrWhiteSpace(objectToValidate.Reference) Then
            AddMessage("CreditReferenceRequired")
            Return False
        End If

        ' If allocate this time null or zero
        If Not objectToValidate.AllocateThisTime.HasValue() OrElse objectToValidate.AllocateThisTime.Value = 0.0 Then
            Return True
        End If

        Dim trader As Customer = _customerDAO.GetCustomerData(objectToValidate.Account)

        If trader Is Nothing Then
            AddMessage("InvalidTrader")
            Return False
        End If

        ' The whole amount goes into TaxValue with NetValue at zero, so the note carries only tax.
        ' For example, AllocateThisTime 12.5 gives net 0 and tax 12.50.
        Dim creditNote As SalesCreditNoteInstrument = SalesCreditNoteInstrumentFactory.Factory.CreateNew()
        creditNote.Customer = trader
        creditNote.InstrumentNo = objectToValidate.Reference
        creditNote.SecondReferenceNo = objectToValidate.SecondReference
        ' Sage expects instruments to have a date!
        creditNote.InstrumentDate = If(objectToValidate.TransactionDate.HasValue, objectToValidate.TransactionDate.Value, DateTime.Now.Date)
        creditNote.NetValue = 0
        creditNote.TaxValue = CType(objectToValidate.AllocateThisTime.Value, Decimal)

        ' Update is called here, so the note is saved during validation, before any allocation is
        ' built on it.
        creditNote.Update()

        objectToValidate.SageObject = creditNote

        Return True
    End Function

End Class
