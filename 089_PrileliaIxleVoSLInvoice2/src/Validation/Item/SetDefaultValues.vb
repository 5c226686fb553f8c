Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.Finance.Types.Data
Imports System.Collections.Generic

Namespace Validation.Item
    ''' <summary>
    ''' Sets sales invoice defaults from the customer and config after the SLMULTCOMP batch check.
    ''' </summary>
    Public Class SetDefaultValues
        Inherits Finance.Common.SetInvoiceDefaults


        Public Property CustomerDAO() As ICustomerDAO

        Public Property ControlAccountDAO() As IControlAccountDAO


        Protected Overrides Function InternalValidate(ByVal invoiceBaseDTO As InvoiceBaseDTO) As Boolean

            Try

                Dim invDTO As SLInvoiceDTO = CType(invoiceBaseDTO, SLInvoiceDTO)

                'SLMULTCOMP: if the global SL signup line allow us to use supplier per batch.
                If SageConfig.GetString("SLMULTCOMP") = "YES" AndAlso Left(invDTO.SLInvoiceBatchDTO.BatchNo, 1) <> "S" Then
                    'if the batch no doesn't start with S then we add an error message and return false
                    AddMessage("SetDefaultValuesException.SLMULTCOMPWrongSupplier")
                    ' With SLMULTCOMP set to "YES", the batch number must start with "S". An empty
                    ' or Nothing batch number gives "" from Left, so it fails too. The base
                    ' defaults are then skipped.
                    Return False
                End If

                ' Base defaults run only after the batch check passes.
                MyBase.InternalValidate(invoiceBaseDTO)

                Return True
            Catch ex As Exception
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Set the currency, if not populated, to either
        ''' the customers's currency or the system base currency.
        ''' </summary>
        ''' <param name="transItem"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub SetCurrency(ByVal transItem As Financial.IFinancialTransItem)

            With transItem

                If String.IsNullOrWhiteSpace(.AccountCurrency) Then

                    ' Applies only when AccountCurrency is blank. The customer's currency is used,
                    ' or BASECURR when the customer has no currency code.
                    .AccountCurrency = If(String.IsNullOrEmpty(transItem.AccountDTO.CurrencyCode), SageConfig.GetString("BASECURR"), transItem.AccountDTO.CurrencyCode)

                End If

            End With

        End Sub


        ''' <summary>
        ''' Set the direct debit, VAT state, EC VAT registration and user name, if empty,
        ''' to the customer's values or the current user.
        ''' </summary>
        ''' <param name="invoiceBaseDTO"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub SetInvoice(ByVal invoiceBaseDTO As InvoiceBaseDTO)
            ' Set before the base call so messages raised while setting defaults get the ItemNo
            ' parameter.
            MessageParameters = New List(Of String)(New String() {"ItemNo"})
            MyBase.SetInvoice(invoiceBaseDTO)

            Dim invDTO As SLInvoiceDTO = CType(invoiceBaseDTO, SLInvoiceDTO)

            Dim customerDTO As Finance.Types.Data.CustomerDTO = CType(invDTO.AccountDTO, Finance.Types.Data.CustomerDTO)

            With invDTO

                'fixed rate can only be No at the moment.
                .FixedRate = "N"
                ' FixedRate and PostingIndicator are overwritten every time. The fields below are
                ' filled only when they are blank.
                .PostingIndicator = "N"

                ' A value already on the invoice is kept. The customer's value is copied only when
                ' this field is null, empty or whitespace.
                If String.IsNullOrWhiteSpace(.DirectDebit) Then

                    .DirectDebit = customerDTO.DirectDebit

                End If
                'Standard field: The state of the customer VAT number. semi mandatory in backend.

                If String.IsNullOrWhiteSpace(.CVatState) Then

                    .CVatState = customerDTO.VatState

                End If

                'Standard field: The European Community VAT registration number of the customer.

                If String.IsNullOrWhiteSpace(.ECVatReg) Then

                    .ECVatReg = customerDTO.ECVatReg

                End If

                If String.IsNullOrWhiteSpace(invDTO.UserName) Then
                    ' The Sage user name from config is used when no user name was supplied.
                    invDTO.UserName = SageConfig.SageUserName
                End If

            End With

        End Sub

    End Class



End Namespace
