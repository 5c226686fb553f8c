' Applies the same value rules as ValueValidator on the DetailValidatorNew base, taking a
' BusinessDTO cast to IFinancialTransDetail. A missing or all-zero value set fails,
' TransactionValue is filled from LocalValue, and a missing LocalValue is converted through
' ItemDTO.AccountBaseCurrConv. Unlike the other New validators here, it sets no message
' parameters.
Imports System.Text

Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Detail
    Public Class ValueValidatorNew
        Inherits DetailValidatorNew

        Protected Overrides Function InternalValidate(financialTransDetail As DTO.Base.BusinessDTO) As Boolean
            Dim nljournalDetail As IFinancialTransDetail

            ' The cast throws InvalidCastException for a DTO that does not implement
            ' IFinancialTransDetail.
            nljournalDetail = CType(financialTransDetail, IFinancialTransDetail)
            With nljournalDetail
                If .LocalValue Is Nothing And .GrossValue Is Nothing And .TransactionValue Is Nothing Then
                    AddMessage("MissingDetailValue")
                    Return False
                End If
                If .TransactionValue Is Nothing AndAlso Not .LocalValue Is Nothing Then
                    ' Copying first means the zero check and conversion below see a transaction
                    ' value whenever a local value exists.
                    .TransactionValue = .LocalValue
                End If

                'transaction values
                If (.LocalValue = 0 AndAlso .TransactionValue = 0) _
                   AndAlso .GrossValue = 0 Then
                    ' This fails only when all three values equal zero. If GrossValue is Nothing,
                    ' the comparison is Nothing and If treats it as false, so the detail passes.
                    AddMessage("MissingDetailValue")
                    Return False
                Else
                    ''Copy transaction value to local
                    If .LocalValue Is Nothing AndAlso .ItemDTO.AccountBaseCurrConv Is Nothing Then
                        ' A missing converter throws only when LocalValue has to be derived.
                        Throw New ServiceException("AccountBaseCurrConv object not set before ValueValidator is run")
                    End If
                    If .LocalValue Is Nothing Then
                        ' Here TransactionValue may still be Nothing if only GrossValue was
                        ' supplied.
                        .LocalValue = .ItemDTO.AccountBaseCurrConv.Convert(.TransactionValue)
                    End If
                    Return True
                End If
            End With
        End Function
    End Class
End Namespace
