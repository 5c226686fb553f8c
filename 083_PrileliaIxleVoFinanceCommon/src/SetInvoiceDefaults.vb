Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item

Public MustInherit Class SetInvoiceDefaultsNew
  Inherits DatesValidatorNew(Of InvoiceBaseDTO)

  Protected Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Always returns True; the only effect is changing baseDTO, with dates first and then the fields
  ''' taken from the account.
  ''' </summary>
  Protected Overrides Function InternalValidate(baseDTO As InvoiceBaseDTO) As Boolean

    SetDates(baseDTO)
    SetInvoice(baseDTO)
    Return True

  End Function

  Protected Overridable Sub SetDates(invoiceBaseDTO As InvoiceBaseDTO)

    ' Set defaults
    If Not invoiceBaseDTO.Dated.HasValue Then
      ' An existing date is kept; only a missing one is set to today's date from TodaysDate.
      invoiceBaseDTO.Dated = TodaysDate.FullDate()
    End If

  End Sub

  Protected Overridable Sub SetInvoice(invoiceBaseDTO As InvoiceBaseDTO)

    Dim accountBaseDTO As AccountBaseDTO = invoiceBaseDTO.AccountDTO

    ' With no account attached there is nothing to copy, so all name, address, code and currency
    ' fields are left as supplied.
    If accountBaseDTO IsNot Nothing Then

      With invoiceBaseDTO

        ' Name and Alpha treat empty or whitespace text as unset, but the address lines are filled
        ' only when Nothing, so an Address1 of "" stays "" while Nothing becomes the account's
        ' Address1.
        If String.IsNullOrWhiteSpace(.Name) Then .Name = accountBaseDTO.Name
        If .Address1 Is Nothing Then .Address1 = accountBaseDTO.Address1
        If .Address2 Is Nothing Then .Address2 = accountBaseDTO.Address2
        If .Address3 Is Nothing Then .Address3 = accountBaseDTO.Address3

        If String.IsNullOrWhiteSpace(.Alpha) Then .Alpha = accountBaseDTO.Alpha

        ' Address4 takes the account's County through IAddressArray; the CType cast requires the
        ' account object to implement that interface.
        SetAddressLine4(invoiceBaseDTO, accountBaseDTO)

        .AccountDTO = accountBaseDTO

        If .VATRegister Is Nothing Then .VATRegister = accountBaseDTO.VATRegister

        SetAnalysisCodes(invoiceBaseDTO, accountBaseDTO)

        If String.IsNullOrWhiteSpace(.Name) Then .Name = accountBaseDTO.Name
        ' UserName falls back to the configured Sage user name when blank.
        If String.IsNullOrWhiteSpace(.UserName) Then .UserName = SageConfig.SageUserName
        ' SetCurrency reads .AccountDTO, which here is the non-null account checked above.
        SetCurrency(invoiceBaseDTO)

        .AccountDTO = accountBaseDTO
      End With

    End If

  End Sub

  Protected Overridable Sub SetAddressLine4(transItem As IFinancialTransItem, accountBaseDTO As AccountBaseDTO)
    With transItem
      If .Address4 Is Nothing Then .Address4 = CType(accountBaseDTO, IAddressArray).County
    End With
  End Sub

  Protected Overridable Sub SetAnalysisCodes(transItem As IFinancialTransItem, accountBaseDTO As AccountBaseDTO)

    With transItem
      ' Each of the three codes is filled on its own, so a transaction with only Code2 set keeps
      ' it and takes Code1 and Code3 from the account.
      If String.IsNullOrWhiteSpace(.AnalysisCodes.Code1) Then .AnalysisCodes.Code1 = accountBaseDTO.AnalysisCodes.Code1
      If String.IsNullOrWhiteSpace(.AnalysisCodes.Code2) Then .AnalysisCodes.Code2 = accountBaseDTO.AnalysisCodes.Code2
      If String.IsNullOrWhiteSpace(.AnalysisCodes.Code3) Then .AnalysisCodes.Code3 = accountBaseDTO.AnalysisCodes.Code3
    End With

  End Sub

  Protected Overridable Sub SetCurrency(transItem As IFinancialTransItem)
    With transItem
      ' Expects AccountDTO to be set; SetInvoice calls this only inside its account check.
      If String.IsNullOrWhiteSpace(.AccountCurrency) Then .AccountCurrency = .AccountDTO.CurrencyCode
    End With
  End Sub

End Class

''' <summary>
''' Behaves the same as SetInvoiceDefaultsNew, with the same base class and hooks; a change to one
''' leaves the other as it was.
''' </summary>
Public MustInherit Class SetInvoiceDefaults
  Inherits DatesValidatorNew(Of InvoiceBaseDTO)

  Protected Sub New()
    MyBase.New()
  End Sub

  Protected Overrides Function InternalValidate(baseDTO As InvoiceBaseDTO) As Boolean

    SetDates(baseDTO)
    SetInvoice(baseDTO)
    Return True

  End Function

  Protected Overridable Sub SetDates(invoiceBaseDTO As InvoiceBaseDTO)

    ' Set defaults
    If Not invoiceBaseDTO.Dated.HasValue Then
      invoiceBaseDTO.Dated = TodaysDate.FullDate()
    End If

  End Sub

  Protected Overridable Sub SetInvoice(invoiceBaseDTO As InvoiceBaseDTO)

    Dim accountBaseDTO As AccountBaseDTO = invoiceBaseDTO.AccountDTO

    If accountBaseDTO IsNot Nothing Then

      With invoiceBaseDTO

        If String.IsNullOrWhiteSpace(.Name) Then .Name = accountBaseDTO.Name
        If .Address1 Is Nothing Then .Address1 = accountBaseDTO.Address1
        If .Address2 Is Nothing Then .Address2 = accountBaseDTO.Address2
        If .Address3 Is Nothing Then .Address3 = accountBaseDTO.Address3

        If String.IsNullOrWhiteSpace(.Alpha) Then .Alpha = accountBaseDTO.Alpha

        SetAddressLine4(invoiceBaseDTO, accountBaseDTO)

        .AccountDTO = accountBaseDTO

        If .VATRegister Is Nothing Then .VATRegister = accountBaseDTO.VATRegister

        SetAnalysisCodes(invoiceBaseDTO, accountBaseDTO)

        If String.IsNullOrWhiteSpace(.Name) Then .Name = accountBaseDTO.Name
        If String.IsNullOrWhiteSpace(.UserName) Then .UserName = SageConfig.SageUserName
        SetCurrency(invoiceBaseDTO)

        .AccountDTO = accountBaseDTO
      End With

    End If

  End Sub

  Protected Overridable Sub SetAddressLine4(transItem As IFinancialTransItem, accountBaseDTO As AccountBaseDTO)
    With transItem
      If .Address4 Is Nothing Then .Address4 = CType(accountBaseDTO, IAddressArray).County
    End With
  End Sub

  Protected Overridable Sub SetAnalysisCodes(transItem As IFinancialTransItem, accountBaseDTO As AccountBaseDTO)

    With transItem
      If String.IsNullOrWhiteSpace(.AnalysisCodes.Code1) Then .AnalysisCodes.Code1 = accountBaseDTO.AnalysisCodes.Code1
      If String.IsNullOrWhiteSpace(.AnalysisCodes.Code2) Then .AnalysisCodes.Code2 = accountBaseDTO.AnalysisCodes.Code2
      If String.IsNullOrWhiteSpace(.AnalysisCodes.Code3) Then .AnalysisCodes.Code3 = accountBaseDTO.AnalysisCodes.Code3
    End With

  End Sub

  Protected Overridable Sub SetCurrency(transItem As IFinancialTransItem)
    With transItem
      If String.IsNullOrWhiteSpace(.AccountCurrency) Then .AccountCurrency = .AccountDTO.CurrencyCode
    End With
  End Sub

End Class
