' Requires a detail to carry some value, copies LocalValue into a missing TransactionValue, and
' derives a missing LocalValue through ItemDTO.AccountBaseCurrConv. It returns False when no value
' is present or all values are zero. It throws when a local value must be derived and there is no
' converter.
Imports System.Text

Imports Spring.Validation

Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Detail
    Public Class ValueValidator
        Inherits DetailValidator

        Protected Overrides Function Validate(financialTransDetail As IFinancialTransDetail) As Boolean
            With financialTransDetail
                If .LocalValue Is Nothing And .GrossValue Is Nothing And .TransactionValue Is Nothing Then
                    AddMessage("MissingDetailValue")
                    Return False
                End If
                If .TransactionValue Is Nothing AndAlso Not .LocalValue Is Nothing Then
                    ' TransactionValue is filled from LocalValue, so a missing transaction value
                    ' never needs conversion.
                    .TransactionValue = .LocalValue
                End If

                'transaction values
                If (.LocalValue = 0 AndAlso .TransactionValue = 0) AndAlso (.GrossValue = 0) Then
                    ' This is reached only when all three values equal zero. A Nothing GrossValue
                    ' makes its comparison Nothing, which If treats as false, so a zero local
                    ' value with no gross value passes.
                    AddMessage("MissingDetailValue")
                    Return False
                Else
                    If .LocalValue Is Nothing AndAlso .ItemDTO.AccountBaseCurrConv Is Nothing Then
                        ' The converter is needed only when LocalValue must be derived; the
                        ' exception escapes instead of giving a False result.
                        Throw New ServiceException("AccountBaseCurrConv object not set before ValueValidator is run")
                    End If
                    'Copy transaction value to local
                    If .LocalValue Is Nothing Then
                        ' This is reached only when LocalValue is missing, which also means
                        ' TransactionValue or GrossValue was supplied.
                        .LocalValue = .ItemDTO.AccountBaseCurrConv.Convert(.TransactionValue)
                    End If
                    Return True
                End If

            End With
        End Function
    End Class
End Namespace
