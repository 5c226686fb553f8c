' Rejects a cash book item whose cheque number CEVATRegDAO already reports for the current
' company, account, period and ledger type. Items without a cheque number pass.
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.API.Types.Interfaces

Namespace Validation.CashItem

    Public Class CheckChequeNo
        Inherits CBItemValidator

        Public Property CEVATRegDAO As ICEVATRegDAO
        Public Property CurrentCompanyNameProvider As ICurrentCompanyNameProvider


        Protected Overrides Function InternalValidate(objectToValidate As CBItemDTO) As Boolean


            With objectToValidate

                If Not String.IsNullOrWhiteSpace(.ItemNo) Then
                    ' Purchase ledger items are looked up as CBPMT, and all others as CBREC.
                    Dim cbName As String = IIf(objectToValidate.Batch.ModuleLedger = Finance.Types.Financial.ModuleLedgerEnum.PL, "CBPMT", "CBREC")

                    ' The period key is the third and fourth characters of TransYear followed by
                    ' TransPeriod; year 1234 with period 05 gives 3405.
                    If CEVATRegDAO.Exist(CurrentCompanyNameProvider.GetCurrentCompanyName(), .ItemNo, .Account, Mid(.TransYear, 3, 2) + .TransPeriod, cbName) Then
                        AddMessage("ItemHeaderValidator.TransReferenceUsed", .ItemNo, .Account)
                        Return False
                    End If
                End If

            End With
            Return True
        End Function

    End Class
End Namespace
