' Applies the same decimal-place rules as ValueDecimalPlaces on the DetailValidatorNew base.
' Forced mode rounds in place and never fails; otherwise a value fails if rounding would change
' it. Before any check it records both values and their place counts as message parameters. Its
' failure messages pass the raw value and place count instead of a field name, and it does not
' override HasWarnings.
Imports System.Linq
Imports Prilelia.API.Framework
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Detail
    Public Class ValueDecimalPlacesNew
        Inherits DetailValidatorNew

        'instead of having warningresults, simply save already rounded as previously

        Protected Overrides Function InternalValidate(ByVal transDetail As BusinessDTO) As Boolean

            ' The cast throws InvalidCastException if the DTO does not implement
            ' IFinancialTransDetail.
            Dim financialTransDetail = CType(transDetail, IFinancialTransDetail)

            ' The parameter order is transaction value, CurrDecPlaces, local value, then the
            ' converter's places. A missing value or missing converter becomes an empty string.
            ' These are the pre-rounding values, even in forced mode.
            MessageParameters = {If(financialTransDetail.TransactionValue Is Nothing, "", financialTransDetail.TransactionValue.ToString()),
                               financialTransDetail.CurrDecPlaces().ToString,
                       If(financialTransDetail.LocalValue Is Nothing, "", financialTransDetail.LocalValue.ToString()),
  If(financialTransDetail.ItemDTO.AccountBaseCurrConv Is Nothing, "",
                       financialTransDetail.ItemDTO.AccountBaseCurrConv.DecimalPlaces.ToString)}.ToList()

            ' In forced mode both values are rounded in place, so the method always returns True.
            If financialTransDetail.ForceRoundDecimalPlaces Then
                If financialTransDetail.TransactionValue IsNot Nothing Then
                    financialTransDetail.TransactionValue = APIUtils.NewRound(financialTransDetail.TransactionValue.Value, financialTransDetail.CurrDecPlaces())
                End If

                If financialTransDetail.LocalValue IsNot Nothing AndAlso financialTransDetail.ItemDTO.AccountBaseCurrConv IsNot Nothing Then
                    ' With no AccountBaseCurrConv, LocalValue is left unrounded.
                    financialTransDetail.LocalValue = APIUtils.NewRound(financialTransDetail.LocalValue.Value, financialTransDetail.ItemDTO.AccountBaseCurrConv.DecimalPlaces)
                End If
            Else

                ''not forced, so validate details
                ''Prev version sage line decimal places wrongly checked, format is assumed to be x.yy
                '20170606
                '20151120 #Create extra method
                If Not ValidateTransactionDecimalPlaces(financialTransDetail) Then


                    ' The check stops at the first failure, so the local value is not checked
                    ' after a transaction failure.
                    Return False
                End If

                If Not ValidateLocalDecimalPlaces(financialTransDetail) Then

                    Return False
                End If

            End If
            Return True
        End Function

        ''' <summary>
        ''' This is overridable so a subclass can change the transaction rule while InternalValidate
        ''' keeps the order of checks.
        ''' </summary>
        Protected Overridable Function ValidateTransactionDecimalPlaces(ByVal transDetail As IFinancialTransDetail)
            With transDetail
                If .TransactionValue IsNot Nothing Then
                    Dim testTransVal = APIUtils.NewRound(.TransactionValue.Value, .CurrDecPlaces())
                    ' A value passes only when rounding leaves it unchanged. With 2 places, 3.10
                    ' passes and 3.105 fails.
                    If testTransVal <> .TransactionValue Then
                        ' Unlike ValueDecimalPlaces, the value itself is passed here instead of
                        ' the field name.
                        AddMessage("InvalidDecimalPlacesTransCurrency", .TransactionValue.Value, .CurrDecPlaces())
                        Return False
                    End If
                End If

            End With
            Return True
        End Function
        Protected Overridable Function ValidateLocalDecimalPlaces(ByVal transDetail As IFinancialTransDetail)

            'Prev version sage line decimal places wrongly checked, format is assumed to be x.yy
            '20170606
            With transDetail
                ' A missing converter means no place count is known, so the local value passes
                ' unchecked.
                If .LocalValue IsNot Nothing AndAlso Not .ItemDTO.AccountBaseCurrConv Is Nothing Then
                    Dim testLocalVal = APIUtils.NewRound(.LocalValue.Value, .ItemDTO.AccountBaseCurrConv.DecimalPlaces)
                    If testLocalVal <> .LocalValue.Value Then
                        ' The actual local value and the allowed places are passed as message
                        ' arguments.
                        AddMessage("InvalidDecimalPlacesLocalCurrency", .LocalValue.Value, .ItemDTO.AccountBaseCurrConv.DecimalPlaces)
                        Return False
                    End If
                End If

            End With
            Return True
        End Function

    End Class
End Namespace
