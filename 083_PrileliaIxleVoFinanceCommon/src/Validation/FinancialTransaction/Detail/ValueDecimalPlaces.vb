' Makes the transaction and local values fit their currencies' decimal places. When
' ForceRoundDecimalPlaces is set it rounds them in place and never fails. Otherwise it leaves them
' unchanged and fails if rounding would change either one. Transaction values use CurrDecPlaces();
' local values use AccountBaseCurrConv.DecimalPlaces and are skipped when there is no converter.
Imports Prilelia.API.Framework
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Detail
    Public Class ValueDecimalPlaces
        Inherits DetailValidator

        'instead of having warningresults, simply save already rounded as previously

        Protected Overrides ReadOnly Property HasWarnings As Boolean
            Get
                ' This tells the DetailValidator base that this validator reports warnings.
                Return True
            End Get
        End Property

        Protected Overrides Function Validate(ByVal transDetail As IFinancialTransDetail) As Boolean

            ' In forced mode both values are rounded in place and True is always returned.
            If transDetail.ForceRoundDecimalPlaces Then
                If transDetail.TransactionValue IsNot Nothing Then
                    transDetail.TransactionValue = APIUtils.NewRound(transDetail.TransactionValue.Value, transDetail.CurrDecPlaces())
                End If

                If transDetail.LocalValue IsNot Nothing AndAlso transDetail.ItemDTO.AccountBaseCurrConv IsNot Nothing Then
                    ' With no AccountBaseCurrConv, LocalValue is left unrounded.
                    transDetail.LocalValue = APIUtils.NewRound(transDetail.LocalValue.Value, transDetail.ItemDTO.AccountBaseCurrConv.DecimalPlaces)
                End If
            Else

                ''not forced, so validate details
                ''Prev version sage line decimal places wrongly checked, format is assumed to be x.yy
                '20170606
                '20151120 #Create extra method
                If Not ValidateTransactionDecimalPlaces(transDetail) Then


                    ' The check stops at the first failure, so a bad transaction value means the
                    ' local value is not checked.
                    Return False
                End If

                If Not ValidateLocalDecimalPlaces(transDetail) Then

                    Return False
                End If

            End If
            Return True
        End Function

        ''' <summary>
        ''' This is overridable so a subclass can replace the transaction-value rule while Validate
        ''' keeps the order of checks.
        ''' </summary>
        Protected Overridable Function ValidateTransactionDecimalPlaces(ByVal transDetail As IFinancialTransDetail)
            With transDetail
                If .TransactionValue IsNot Nothing Then
                    Dim testTransVal = APIUtils.NewRound(.TransactionValue.Value, .CurrDecPlaces())
                    ' A value is valid only if rounding leaves it unchanged. With 2 places, 10.45
                    ' passes and 10.456 fails.
                    If testTransVal <> .TransactionValue Then
                        ' The message gets the field name and the allowed places as a literal.
                        AddMessage("InvalidDecimalPlacesTransCurrency", "TransactionValue", APIUtils.Literal(.CurrDecPlaces))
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
                ' With no converter there is no place count to check against, so the local value
                ' passes.
                If .LocalValue IsNot Nothing AndAlso Not .ItemDTO.AccountBaseCurrConv Is Nothing Then
                    Dim testLocalVal = APIUtils.NewRound(.LocalValue.Value, .ItemDTO.AccountBaseCurrConv.DecimalPlaces)
                    If testLocalVal <> .LocalValue.Value Then
                        ' The message gets the field name and the converter's place count as a
                        ' literal.
                        AddMessage("InvalidDecimalPlacesLocalCurrency", "LocalValue", APIUtils.Literal(.ItemDTO.AccountBaseCurrConv.DecimalPlaces))
                        Return False
                    End If
                End If

            End With
            Return True
        End Function
    End Class
End Namespace
