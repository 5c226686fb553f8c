#Region "Imports"
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.PR
Imports System.Linq
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Common.Validation.GL
Imports Spring.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.DTO.Base

#End Region

Namespace Validation.FinancialTransaction.PostDetails
Public Class CalculateTotalsValidatorNew
    Inherits SEDTOValidatorNew(Of BusinessDTO)

#Region "Properties"
    Private _SageConfig As ISageConfiguration
    Public Property SageConfig() As ISageConfiguration
        Get
            Return _SageConfig
        End Get
        Set(ByVal value As ISageConfiguration)
            _SageConfig = value
        End Set
    End Property

    Private _ProjectConfig As IProjectConfiguration

    Public Property ProjectConfig() As IProjectConfiguration
        Get
            Return _ProjectConfig
        End Get
        Set(value As IProjectConfiguration)
            _ProjectConfig = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Net totals (ItemTotal, CurrencyItemTotal) count only G and R lines, while gross totals count
    ''' every line, V lines included. For example, a G line of 100 and a V line of 20 give ItemTotal
    ''' 100 and GrossItemTotal 120. A null value counts as 0. Each running sum is rounded after
    ''' every addition: local amounts to LocDp, currency amounts to GetDecimalPlaces.
    ''' </summary>
    Protected Sub CalculateTotals(ByVal transItem As FinancialTransItemDTO)
        With transItem
            Dim DecimalPlaces As Integer = GetDecimalPlaces(transItem)
            .ItemTotal = 0
            .CurrencyItemTotal = 0
            .GrossItemTotal = 0
            Dim LineNumber As Integer = 1
            .CurrencyGrossItemTotal = 0

            For Each detail As IFinancialTransDetail In .Details()
                ' Every detail must implement IVatableFinancialDetail, otherwise the cast throws.
                If (CType(detail, IVatableFinancialDetail).GoodsVATIndicator = "G" _
                    Or CType(detail, IVatableFinancialDetail).GoodsVATIndicator = "R") Then
                    .ItemTotal = APIUtils.NewRound(.ItemTotal + If(detail.LocalValue, 0), SageConfig.LocDp())
                    .CurrencyItemTotal = APIUtils.NewRound(.CurrencyItemTotal + If(detail.CurrencyValue, 0), DecimalPlaces)
                End If
                .GrossItemTotal = APIUtils.NewRound(.GrossItemTotal + If(detail.LocalValue, 0), SageConfig.LocDp())
                .CurrencyGrossItemTotal = APIUtils.NewRound(.CurrencyGrossItemTotal + If(detail.CurrencyValue, 0), DecimalPlaces)
                'Always want to recalculate the line numbers
                detail.LineNumber = LineNumber
                LineNumber += 1
            Next
        End With

    End Sub

    ''' <summary>
    ''' Returns the base decimal places for the financialtrans 
    ''' </summary>
    ''' <param name="transItem">The FinancialTransItem missing the base decimal places.</param>
    ''' <returns>The decimal places for the given transItem.</returns>
    Protected Overridable Function GetDecimalPlaces(ByVal transItem As FinancialTransItemDTO) As Integer
        ' Without a currency conversion, currency totals use the local decimal places.
        If Not transItem.AccountBaseCurrConv Is Nothing Then
            Return transItem.AccountBaseCurrConv.DecimalPlaces
        Else
            Return SageConfig.LocDp()
        End If
    End Function
    Protected Overrides Function InternalValidate(ByVal objectToValidate As BusinessDTO) As Boolean

        Return True
    End Function

#End Region

End Class
''' <summary>
''' This class calculates the totals of a transactions and the vat on each line
''' </summary>
Public Class CalculateTotalsAndVATNew
    Inherits CalculateTotalsValidatorNew
#Region "Properties"

    Private _VATAllocationService As IVATAllocationService
    Public Property VATAllocationService() As IVATAllocationService
        Get
            Return _VATAllocationService
        End Get
        Set(ByVal value As IVATAllocationService)
            _VATAllocationService = value
        End Set
    End Property

    Private _GLCodeValidator As IGLCodeValidator
    Public Property GLCodeValidator() As IGLCodeValidator
        Get
            Return _GLCodeValidator
        End Get
        Set(ByVal value As IGLCodeValidator)
            _GLCodeValidator = value
        End Set
    End Property

    Private _errors As IValidationErrors

#End Region

#Region "Methods"
    ''' <summary>
    ''' The allocation service is given the conversion and ledger before any rounding, and the
    ''' totals are calculated before the summary is built from the details. On the line method,
    ''' AccountBaseCurrConv must be set, because its DecimalPlaces is read directly.
    ''' </summary>
    Protected Overloads Overrides Function InternalValidate(ByVal validationContext As BusinessDTO) As Boolean
        Dim transItem As FinancialTransItemDTO = CType(validationContext, FinancialTransItemDTO)
        With transItem
            ' We will do the calculation on the sum of the values retrieved from the DB, not the recalculated
            ' values.  This ensures rounding issues do not occur. 
            VATAllocationService.AccountBaseCurrConv = transItem.AccountBaseCurrConv
            VATAllocationService.ModuleLedger = transItem.Batch.ModuleLedger
            If ResetTotals() Then
                CalculateTotals(transItem)
            End If
            CreateVATSummaryList(transItem)

            ' If VAT has been calulated on each line then we ought to use this total instead
            If (.VATMethod = FinancialTransVATMethodEnum.Line) Then
                If (AddVATLines(transItem)) Then
                    ' VAT lines have just been added, so every line is renumbered from 1 before
                    ' the totals are recalculated.
                    Dim LineNumber As Integer = 1
                    For Each detail As IFinancialTransDetail In .Details()
                        With detail
                            Dim IsToAddNonRecoverableVAT As Boolean = False
                            .LineNumber = LineNumber
                            'Calculate the non recoverable VAT
                            If .CurrNonRecoverableVat Is Nothing Then
                                IsToAddNonRecoverableVAT = True
                            End If
                            LineNumber += 1
                            For Each Vat As VATItemDTO In detail.VATData
                                If IsToAddNonRecoverableVAT Then
                                    ' add up the non rec VAT in local and foreign from the VAtItemDTOs in the VatData collection.
                                    'Accorind to the documents they are calculated on line level from the VatItemDTO objects 
                                    ' that are in the DM_DETAILS.VATDataCollection
                                    .CurrNonRecoverableVat = APIUtils.NewRound(.CurrNonRecoverableVat.GetValueOrDefault() + Vat.CurrNonRecVAT, transItem.AccountBaseCurrConv.DecimalPlaces)
                                    .LocalNonRecoverableVAT = APIUtils.NewRound(.LocalNonRecoverableVAT.GetValueOrDefault() + Vat.LocalNonRecVAT, SageConfig.LocDp())
                                End If
                            Next
                        End With
                    Next
                    ' We've added additional lines to the VAT, so get the totals again
                    CalculateTotals(transItem)
                    Return True
                End If
                ' Reached when a VAT line fails GL code validation, and the totals are then not
                ' recalculated.
                Return False
            Else
                ' Calculate the VAT total on the header
                .VATTotal = 0
                For Each detail As IFinancialTransDetail In .Details()
                    If CType(detail, IVatableFinancialDetail).GoodsVATIndicator = "V" Then
                        .VATTotal = .VATTotal + detail.TransactionValue

                    End If
                Next
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Indicates whether the calculations should reset the totals. This isn't required for 
    ''' SOP but is required for PP 
    ''' </summary>
    ''' <returns>True if the values should be reset</returns>
    Protected Overridable Function ResetTotals() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Create a VAT Summary List from the VAT Data held in each of the details VAT data
    ''' </summary>
    ''' <param name="transItem">The transItem we're dealing with</param>
    Private Sub CreateVATSummaryList(ByVal transItem As IFinancialTransItem)
        With transItem
            ' The summary is rebuilt on every call. Only lines with no indicator or G contribute,
            ' so R and V lines are left out.
            .VATSummaryList = New ListVatItemsByVatCode()

            ' Only interested in standard goods from PP and SP
            For Each vatDataList As IList In (From detail In .Details
                Where CType(detail, IVatableFinancialDetail).GoodsVATIndicator Is Nothing OrElse CType(detail, IVatableFinancialDetail).GoodsVATIndicator = "G"
                Select detail.VATData)

                For Each vatItem As VATItemDTO In vatDataList
                    ' Items are cloned so that rounding the summary does not change the VATData
                    ' held on the details.
                    .VATSummaryList.Add(CType(vatItem.Clone, VATItemDTO))
                Next
            Next

            For Each vatItem As VATItemDTO In .VATSummaryList
                VATAllocationService.RoundVATItem(vatItem)
            Next

        End With
    End Sub

    ''' <summary>
    ''' Adds the total vat amounts individually to the detail lines for each vat code entered 
    ''' </summary>
    ''' <param name="transItem">The Transaction Item to update</param>
    ''' <remarks>
    ''' First get the total net 
    ''' </remarks>
    Protected Function AddVATLines(ByVal transItem As IFinancialTransItem) As Boolean

        ' Round all the totals
        For Each vatItem As VATItemDTO In transItem.VATSummaryList
            VATAllocationService.RoundVATItem(vatItem)
            ' Summary items also get their currency non-recoverable VAT rounded. Detail VAT items
            ' are rounded before apportioning.
            VATAllocationService.RoundCurrNonRecVAT(vatItem)
        Next
        For Each detail As IFinancialTransDetail In transItem.Details
            For Each vatItem As VATItemDTO In detail.VATData
                VATAllocationService.RoundVATItem(vatItem)
            Next
        Next

        ' Apportion any figures the user has entered
        With transItem
            ' Zero-rated allocation is switched off before every apportion. The user's VAT figure
            ' is apportioned only when it is present and the batch calculates VAT.
            VATAllocationService.AllocateToZeroRated = False
            If (.UserItemVATTotal IsNot Nothing And .Batch.CalculateVAT) Then
                VATAllocationService.ApportionVATCodeTotals(transItem, transItem.UserItemVATTotal)
            Else
                VATAllocationService.ApportionVATCodeTotals(transItem)
            End If

            For Each vatItem In (From financialTransDetail In transItem.Details _
                                 From vatItem1 In financialTransDetail.VATData Select vatItem1)
                vatItem.DebugMe()
            Next
        End With

        Dim NolineCheck As Boolean = False
        ' Non-recoverable VAT by code is calculated only when DA0370 is on and the ledger is CBL.
        If ProjectConfig.DA0370 And
            (transItem.Batch.CalculateVAT Or Not NolineCheck) And
            transItem.Batch.ModuleLedger = Prilelia.IxleVo.Finance.Types.Financial.ModuleLedgerEnum.CBL Then

            ' We only want to calculate the NonRecoverable if we are in CE modulebatch and these items are not added directly 
            ' without calculation or
            ' if we are in ModuleBatch other than CBL and these items are added from Host without calculation 
            transItem.VATSummaryList.DebugMe()

            VATAllocationService.CalcNonRecVATByCode(transItem)
        End If
        transItem.VATSummaryList.DebugMe()
        Dim VatOnNL As Boolean = False
        Dim VatOnGLPendingDueDate As Boolean = False
        ' P sends the VAT to the pending account. C posts it to the nominal code and adds a
        ' reversing contra line. N, or no register, posts only to the nominal code.
        If ProjectConfig.DA0370 And Not String.IsNullOrWhiteSpace(transItem.VatRegister) Then
            Select Case transItem.RegisterType
                Case "P" 'Provision
                    VatOnGLPendingDueDate = True
                Case "C" 'In Cash
                    VatOnNL = True
            End Select
        End If
        Dim nlCode As String
        ' Add the total vat values to the lines
        With transItem
            .VATTotal = 0
            For Each vatItem In transItem.VATSummaryList
                ' VATTotal sums the rounded currency VAT of each summary item. For C, each amount
                ' is subtracted again, so a code with 20 VAT leaves VATTotal at 0.
                .VATTotal = APIUtils.NewRound(.VATTotal + vatItem.RoundCurrVatAmount, transItem.AccountBaseCurrConv.DecimalPlaces)

                If VatOnGLPendingDueDate Then
                    'The VAT is based on GL Contra Account, So you need to use the Reference Account instead of pend vat account
                    If String.IsNullOrWhiteSpace(vatItem.PendingAccount) Then
                        ' The CEPENDVAT setting is used when the item has no pending account of
                        ' its own.
                        nlCode = SageConfig.GetString("CEPENDVAT")
                    Else
                        nlCode = vatItem.PendingAccount
                    End If
                Else
                    ' The original code only loads the Nominal codes for the vat 
                    nlCode = vatItem.NominalCode
                End If
                ' Processing stops at the first code whose line fails validation.
                If Not AddVATLineToList(transItem, vatItem, nlCode) Then
                    Return False
                End If
                If VatOnNL Then
                    If String.IsNullOrWhiteSpace(vatItem.ContraAccount) Then
                        ' The CECONTVAT setting is used when the item has no contra account.
                        nlCode = SageConfig.GetString("CECONTVAT")
                    Else
                        nlCode = vatItem.ContraAccount
                    End If
                    .VATTotal = APIUtils.NewRound(.VATTotal - vatItem.RoundCurrVatAmount, transItem.AccountBaseCurrConv.DecimalPlaces)
                    If Not AddVATLineToList(transItem, vatItem, nlCode, True) Then
                        Return False
                    End If
                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Add the amount for this vatcode to the financial transaction
    ''' </summary>
    ''' <param name="transItem">The transaction to add the line to</param>
    ''' <param name="vatItem">The vat item from which to add the vat</param>
    ''' <param name="nlCode">The NL Code to create the Detail for</param>
    ''' <returns>Whether we successfully added the VAT</returns>
    ''' <remarks>
    ''' This function currently assumes we're dealing with an invoice. For anything else the solution would be to reverse the overall sign of the 
    ''' Curr, Local and VAT Amounts. This is done so that the the totals make sense.
    ''' </remarks>
    Private Function AddVATLineToList(ByVal transItem As IFinancialTransItem,
                                      ByVal vatItem As VATItemDTO,
                                      ByVal nlCode As String,
                                      Optional ByVal reverseSign As Boolean = False
            ) As Boolean

        ' Only add the line if there is a total associated with this vat code
        If vatItem.RoundCurrVatAmount = 0 And vatItem.RoundLocalVatAmount = 0 Then Return True
        ' A code whose rounded VAT is zero in both currencies produces no line and still counts as
        ' success.
        Dim detail As IFinancialTransDetail = transItem.CreateDetail()
        With detail
            ' We just need the ledger code from the line and the total vat amount
            If SageConfig.GetBool("NL_INSTAL") Then

                ' Ensure we don't reject short codes
                Dim allowShortCodes As Boolean = GLCodeValidator.AllowShortCodes
                CType(detail, IGLCodeDetails).NominalCode = nlCode
                ' The validator's AllowShortCodes setting is saved and restored on both outcomes
                ' so the shared validator keeps its setting. Any new exit path here must restore
                ' it too.
                GLCodeValidator.AllowShortCodes = False
                ' The code's messages are collected here and put on the item, as this validator's own.
                _errors = New ValidationErrors()
                If Not GLCodeValidator.Validate(detail, _errors) Then
                    GLCodeValidator.AllowShortCodes = allowShortCodes
                    For Each message As ErrorMessage In _errors.GetErrors("errorList")
                        AddMessage(message.Id, message.Parameters.Select(Function(p) CStr(p)).ToArray())
                    Next
                    Return False
                End If
                GLCodeValidator.AllowShortCodes = allowShortCodes
            Else
                ' Hard wire this lines codes as we are only dealing with a single line
                CType(detail, IGLCodeDetails).NominalCode = "VAT"
            End If
            ' The VAT line carries no description, project code or ExpRevCode.
            .Description = Nothing
            CType(detail, IPRCodeDetails).ProjectCode = Nothing
            CType(detail, IExpRevCode).ExpRevCode = Nothing
            CType(detail, IVatableFinancialDetail).VATCode = vatItem.VatCode
            ' Marking the line V keeps it out of the net totals and the VAT summary, but counts it
            ' in the gross totals.
            CType(detail, IVatableFinancialDetail).GoodsVATIndicator = "V"
            ' The contra line negates every amount, so 20.00 of VAT gives +20.00 on the nominal
            ' line and -20.00 on the contra line.
            If reverseSign Then
                .LocalValue = -vatItem.RoundLocalVatAmount
                .CurrencyValue = -vatItem.RoundCurrVatAmount
                .TransactionValue = -vatItem.RoundCurrVatAmount
                .LocalNonRecoverableVAT = -vatItem.LocalNonRecVAT
                .CurrNonRecoverableVat = -vatItem.CurrNonRecVAT

            Else
                .LocalValue = vatItem.RoundLocalVatAmount
                .CurrencyValue = vatItem.RoundCurrVatAmount
                .TransactionValue = vatItem.RoundCurrVatAmount
                .LocalNonRecoverableVAT = vatItem.LocalNonRecVAT
                .CurrNonRecoverableVat = vatItem.CurrNonRecVAT

            End If
            If SageConfig.GetBool("NL_INSTAL") Then
                CType(detail, IGLCodeDetails).NominalCode = nlCode
            End If
            .VATPercentage = vatItem.PercentageUsed
        End With
        Return True
    End Function

#End Region
End Class
End Namespace
