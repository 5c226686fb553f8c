' Copies Sage 200 sales-ledger customers into CustomerDTO objects, and turns plain names back into
' Sage enum values and lookup records. The overridden Populate hooks read a Customer and fill the
' DTO's attachment, memo, terms, layout and pricing fields. PopulateExtra draws on GetLayoutName,
' PopulatePriceing and the external-id lookup to do this. The Find helpers work the other way:
' they add the prefix or suffix that PopulateExtra strips, or query by name, and return Nothing
' when nothing matches. Collaborators come from InstancesManager the first time they are used and
' are then cached, and one shared instance is exposed through GetInstance.
Imports Prilelia.Sage200.Customers.Server
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.Types

Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types

Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.TradeLedger

Imports Sage.Common.Collections.Generic
Imports Sage.Common.DataAccess
Imports Sage.Accounting.PriceBook
Imports Sage.Accounting.SystemManager
Imports Sage.Accounting.Common
Imports Sage.Accounting
Imports Sage.Ledger.Common
Imports Prilelia.Sage200.Finance.Server.SalesLedger
Imports System.Linq
Imports Sage.Accounting.Cashbook
Imports Sage.ObjectStore
Imports Prilelia.Sage200.Finance.Server.Cashbook
Imports Sage.Common.Extensions

Namespace Prilelia.Sage200.Customers.Server
''' <summary>
''' Data-access object for customers, built on the generic trader base with CustomerDTO as its DTO
''' type.
''' </summary>
Public Class CustomersServerSDAO
    Inherits TraderBaseSDAO(Of CustomerDTO)


    Private _customersSDAO As CustomerSDAO
    ''' <summary>
    ''' Resolved from InstancesManager under the key "ICustomerSDAO" on first access and reused
    ''' afterwards; GetSageObjectForCode depends on it.
    ''' </summary>
    Private ReadOnly Property CustomersSDAO() As CustomerSDAO
        Get
            If _customersSDAO Is Nothing Then
                _customersSDAO = InstancesManager.Resolve(Of CustomerSDAO)("ICustomerSDAO")
            End If
            Return _customersSDAO
        End Get
    End Property

    Private _customerByExternalId As IItemByExternalId(Of Sage.Accounting.TradeLedger.Trader)
    ''' <summary>
    ''' Resolved on first access under the key "CustomerByExternalId" and cached; PopulateExtra uses
    ''' it to copy the external id onto the DTO.
    ''' </summary>
    Public ReadOnly Property CustomerByExternalId() As IItemByExternalId(Of Sage.Accounting.TradeLedger.Trader)
        Get
            If _customerByExternalId Is Nothing Then
                _customerByExternalId = InstancesManager.Resolve(Of IItemByExternalId(Of Sage.Accounting.TradeLedger.Trader))("CustomerByExternalId")
            End If
            Return _customerByExternalId
        End Get
    End Property

    Private Function InternalPopulate(customer As Sage.Accounting.SalesLedger.Customer) As CustomerDTO
        Return CreateDTOFromSageObject(customer, Nothing)
    End Function

    Protected Overrides Function CreateDtoInstance() As CustomerDTO
        Return New CustomerDTO
    End Function

    ''' <summary>
    ''' Fetches every layout version for the document type and scans them for the one whose ID
    ''' matches the customer's document setting. It returns an empty string, never Nothing, when no
    ''' version matches.
    ''' </summary>
    Protected Function GetLayoutName(enumValue As DocumentTypeEnum, value As CustomerDocumentType) As String
        Dim layouts As SYSDocumentLayoutVersions = SYSDocumentLayoutVersionsFactory.Factory.Fetch(enumValue)

        For Each layout As SYSDocumentLayoutVersion In layouts
            If layout.SYSDocumentLayoutVersionID.Equals(value.SYSDocumentLayoutVersionID) Then Return layout.Name
        Next
        Return String.Empty
    End Function

    Public Function FindHeadOfficeLayout(name As String) As Object

        Dim headOffice As EnumHeadOfficeStatus

        ' The parse ignores case and uses the name as given, so "branch" yields
        ' EnumHeadOfficeStatus.Branch. The result is returned boxed as Object, or Nothing when
        ' parsing fails.
        If [Enum].TryParse(Of EnumHeadOfficeStatus)(name, True, headOffice) Then
            Return headOffice
        End If

        Return Nothing

    End Function

    Public Function FindStatementLayout(name As String) As Object

        Dim layoutType As StatementLayoutTypeEnum
        ' Appends the suffix that PopulateExtra strips when it writes StatementProduction, so a
        ' value read out of one customer parses back here. For example, "X" is looked up as
        ' "XStatementLayout".
        Dim statementName As String = String.Concat(name, "StatementLayout")

        If Not [Enum].TryParse(Of StatementLayoutTypeEnum)(statementName, True, layoutType) Then
            Return Nothing
        End If

        Return layoutType

    End Function

    Public Function FindAccountType(name As String) As Object

        Dim [type] As EnumTradingAccountType
        ' The caller passes only the part after the "TradingAccountType" prefix, and the prefix is
        ' added here before a case-insensitive parse.
        Dim accountTypeName As String = String.Concat("TradingAccountType", name)

        If Not [Enum].TryParse(Of EnumTradingAccountType)(accountTypeName, True, [type]) Then
            Return Nothing
        End If

        Return [type]

    End Function

    Public Function FindPaymentBasis(name As String) As Object

        Dim [type] As TraderPaymentDueFromEnum
        ' As with account types, the "PaymentDueFrom" prefix is added here, so callers supply only
        ' the remainder of the member name.
        Dim paymentBasisName As String = String.Concat("PaymentDueFrom", name)

        If Not [Enum].TryParse(Of TraderPaymentDueFromEnum)(paymentBasisName, True, [type]) Then
            Return Nothing
        End If

        Return [type]
    End Function

    Public Function FindDiscountGroup(discountGroupName As String) As CustomerDiscountGroup

        ' A blank or whitespace-only name returns Nothing without querying.
        If String.IsNullOrWhiteSpace(discountGroupName) Then
            Return Nothing
        End If

        Dim discountGroups As New CustomerDiscountGroups
        ' Filters on the trimmed name. When several groups share a name, only the first one found
        ' is returned.
        discountGroups.Query.Filters.Add(New Sage.ObjectStore.Filter("Name", discountGroupName.Trim))
        discountGroups.Find()

        Return discountGroups.First

    End Function

    Public Function FindOrderValueDiscount(name As String) As OrderValueDiscount
        ' Unlike the discount-group and price-band lookups, the name is neither trimmed nor
        ' checked for blank before filtering.
        Dim orderValueDiscounts As New OrderValueDiscounts
        orderValueDiscounts.Query.Filters.Add(New Sage.ObjectStore.Filter("Name", name))
        orderValueDiscounts.Find()

        Return orderValueDiscounts.First
    End Function

    Public Function FindPriceBand(priceBandName As String) As PriceBand

        If String.IsNullOrWhiteSpace(priceBandName) Then

            Return Nothing

        Else

            Dim bands As New PriceBands
            bands.Query.Filters.Add(New Sage.ObjectStore.Filter("Name", priceBandName.Trim))
            bands.Find()

            Return bands.First

        End If


    End Function

    ''' <summary>
    ''' analysisCodeIndex is 1-based. With 3 mappings, index 4 returns False at once, while index 3
    ''' reads mapping 2 and checks whether any of its values equals analysisCodeValue.
    ''' </summary>
    Public Function ValidateAnalysisCode(customer As Customer, analysisCodeIndex As Integer, analysisCodeValue As String) As Boolean
        If customer.AnalysisCodeMappings.Count < analysisCodeIndex Then
            Return False
        End If


        If customer.AnalysisCodeMappings(analysisCodeIndex - 1).AnalysisCode.Values.Cast(Of AnalysisCodeValue).Any(Function(analysisCode) analysisCode.Value = analysisCodeValue) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function FindFinanceCharge(financeChargePercentage As Decimal) As FinanceCharge

        Dim dummyFinanceCharge As DummyFinanceCharge = DummyFinanceChargeFactory.Factory.CreateNew
        ' A percentage of exactly 0 returns a newly created dummy finance charge instead of
        ' searching. Any other value must match a stored FinanceChargePercent exactly, or Nothing
        ' is returned.
        If financeChargePercentage = 0 Then

            Return dummyFinanceCharge

        Else
            Dim financeCharges As FinanceCharges = Sage.Accounting.SalesLedger.FinanceChargesFactory.Factory.CreateNew()
            financeCharges.Query.Filters.Add(New Sage.ObjectStore.Filter("FinanceChargePercent", financeChargePercentage))
            financeCharges.Find()

            If financeCharges.First Is Nothing Then
                Return Nothing
            Else
                Return financeCharges.First
            End If

        End If

    End Function


    ''' <summary>
    ''' Copies the display names of at most the first 10 attachments, in collection order, into
    ''' Attachment1 to Attachment10; any further attachments are dropped. The trader must really be
    ''' a Customer, or the implicit conversion throws.
    ''' </summary>
    Protected Overrides Sub PopulateAttachment(trader As Sage.Accounting.TradeLedger.Trader, dto As Prilelia.Sage200.Finance.Server.Types.TraderDTO)
        Dim customer As Customer = trader

        Dim count As Integer
        count = If(customer.Attachments.Count > 10, 10, customer.Attachments.Count)

        For i = 1 To count
            Dim traderAttachment As CustomerAttachment = customer.Attachments(i - 1)
            Dim fileName As String
            ' The column holding the shown name differs by Sage version, so the field name is
            ' chosen per call.
            If SageVersionProvider.IsSage2013AndHigher Then
                fileName = traderAttachment.Fields("FriendlyName").GetString
            Else
                fileName = traderAttachment.Fields("Filename").GetString
            End If

            ' i runs from 1, so attachment i - 1 in the collection lands in slot Attachment i.
            Select Case i
                Case 1
                    dto.Attachment1 = fileName
                Case 2
                    dto.Attachment2 = fileName
                Case 3
                    dto.Attachment3 = fileName
                Case 4
                    dto.Attachment4 = fileName
                Case 5
                    dto.Attachment5 = fileName
                Case 6
                    dto.Attachment6 = fileName
                Case 7
                    dto.Attachment7 = fileName
                Case 8
                    dto.Attachment8 = fileName
                Case 9
                    dto.Attachment9 = fileName
                Case 10
                    dto.Attachment10 = fileName
            End Select

        Next
    End Sub

    Protected Overrides Sub PopulateExtra(trader As Sage.Accounting.TradeLedger.Trader, dto As Prilelia.Sage200.Finance.Server.Types.TraderDTO)
        Dim customer As Customer = trader
        Dim copyTo As CustomerDTO = dto

        copyTo.UsetaxcodeasSOPdefault = customer.UseTaxCodeAsDefault

        copyTo.DUNSCode = customer.DUNSCode

        copyTo.FinanceCharges = customer.FinanceCharge.FinanceChargePercent

        ' Stores the enum member name with its "StatementLayout" suffix removed, which is the form
        ' FindStatementLayout expects back.
        copyTo.StatementProduction = [Enum].GetName(GetType(StatementLayoutTypeEnum), customer.CustomerStatementSettings.StatementLayoutType).Replace("StatementLayout", String.Empty)

        copyTo.UseConsolidatingBilling = customer.CustomerDocumentTerms.UseConsolidatedBilling

        copyTo.InvoiceDiscount = customer.InvoiceDiscountPercent

        copyTo.LineDiscount = customer.LineDiscountPercent

        ' Stores the plain member name of OfficeType, which is the form FindHeadOfficeLayout
        ' parses.
        copyTo.HeadOfficeStatus = [Enum].GetName(GetType(EnumHeadOfficeStatus), customer.OfficeType)

        ' Only branch accounts get AssociatedHeadOffice. For other office types the DTO's existing
        ' value is left as it was.
        If customer.OfficeType = EnumHeadOfficeStatus.Branch Then
            copyTo.AssociatedHeadOffice = customer.CustomerStatementSettings.HeadOfficeTrader.Reference
        End If

        copyTo.SalesInvoiceLayout = GetLayoutName(DocumentTypeEnum.SalesInvoice, customer.CustomerDocumentTerms.InvoiceDocument)
        copyTo.SalesCreditNoteLayout = GetLayoutName(DocumentTypeEnum.SalesCreditNote, customer.CustomerDocumentTerms.CreditNoteDocument)

        'Price
        PopulatePriceing(customer, copyTo)

        CustomerByExternalId.PopulateExternalId(trader, dto)

        ' Clears only the local alias; the caller's dto keeps every value set above.
        copyTo = Nothing
    End Sub

    ''' <summary>
    ''' Fills Memo1 to Memo10 from at most the first 10 memos, keeping only the date part of each
    ''' DateStamp. A customer whose Memos is Nothing leaves the memo fields untouched.
    ''' </summary>
    Protected Overrides Sub PopulateMemo(trader As Sage.Accounting.TradeLedger.Trader, dto As Prilelia.Sage200.Finance.Server.Types.TraderDTO)
        Dim customer As Customer = trader
        If customer.Memos IsNot Nothing Then
            Dim count As Integer
            count = If(customer.Memos.Count > 10, 10, customer.Memos.Count)

            For i = 1 To count
                Dim memo As SYSMemoNote = customer.Memos(i - 1)
                Select Case i
                    Case 1
                        dto.Memo1.Text = memo.Note
                        dto.Memo1.LastUpdated = memo.DateStamp.Date
                    Case 2
                        dto.Memo2.Text = memo.Note
                        dto.Memo2.LastUpdated = memo.DateStamp.Date
                    Case 3
                        dto.Memo3.Text = memo.Note
                        dto.Memo3.LastUpdated = memo.DateStamp.Date
                    Case 4
                        dto.Memo4.Text = memo.Note
                        dto.Memo4.LastUpdated = memo.DateStamp.Date
                    Case 5
                        dto.Memo5.Text = memo.Note
                        dto.Memo5.LastUpdated = memo.DateStamp.Date
                    Case 6
                        dto.Memo6.Text = memo.Note
                        dto.Memo6.LastUpdated = memo.DateStamp.Date
                    Case 7
                        dto.Memo7.Text = memo.Note
                        dto.Memo7.LastUpdated = memo.DateStamp.Date
                    Case 8
                        dto.Memo8.Text = memo.Note
                        dto.Memo8.LastUpdated = memo.DateStamp.Date
                    Case 9
                        dto.Memo9.Text = memo.Note
                        dto.Memo9.LastUpdated = memo.DateStamp.Date
                    Case 10
                        dto.Memo10.Text = memo.Note
                        dto.Memo10.LastUpdated = memo.DateStamp.Date
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resolves stored IDs and keys to names. The price band is always read, but the discount group
    ''' and order value discount are read only when the customer account holds a key for them.
    ''' </summary>
    Private Sub PopulatePriceing(customer As Sage.Accounting.SalesLedger.Customer, copyTo As CustomerDTO)
        Dim priceBand As New PriceBand
        priceBand.Read(customer.CustomerDocumentTerms.PriceBandID)
        copyTo.PriceBand = priceBand.Name

        If customer.CustomerAccount.CustomerDiscountGroupDbKey IsNot Nothing Then
            Dim discountGroup As New CustomerDiscountGroup
            ' The account's discount-group key gates this step, but the record is read by the ID
            ' held in the document terms.
            discountGroup.Read(customer.CustomerDocumentTerms.CustomerDiscountGroupID)
            copyTo.DiscountGroup = discountGroup.Name
        End If

        If customer.CustomerAccount.OrderValueDiscountDbKey IsNot Nothing Then
            Dim orderValueDiscount As New OrderValueDiscount
            orderValueDiscount.Read(customer.CustomerAccount.OrderValueDiscountDbKey)
            copyTo.OrderValueDiscount = orderValueDiscount.Name
        End If
    End Sub

    ''' <summary>
    ''' Lazily created shared instance: the first access constructs it and later accesses return the
    ''' same object.
    ''' </summary>
    Public Shared ReadOnly Property GetInstance As CustomersServerSDAO
        Get
            If _instance Is Nothing Then
                _instance = New CustomersServerSDAO()
            End If
            Return _instance
        End Get
    End Property

    Private Shared _instance As CustomersServerSDAO

    ''' <summary>
    ''' Fully qualified name of the Sage entity type this object handles.
    ''' </summary>
    Protected Overrides ReadOnly Property GetEntityClassName() As String
        Get
            Return "Sage.Accounting.SalesLedger.Customer"
        End Get
    End Property

    ''' <summary>
    ''' Delegates the lookup by customer code to the resolved CustomerSDAO, which is resolved on the
    ''' first call.
    ''' </summary>
    Public Overrides Function GetSageObjectForCode(code As String) As Object
        Return CustomersSDAO.GetCustomerData(code)
    End Function
End Class
End Namespace
