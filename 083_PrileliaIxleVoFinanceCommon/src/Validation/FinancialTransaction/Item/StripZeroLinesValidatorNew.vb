' Performs the same zero-line stripping as StripZeroLinesValidator, but under the validator base
' that takes a BusinessDTO, which must implement IFinancialTransItem. Lines are removed through
' Details viewed as an IList, so that collection must support removal.
Imports Prilelia.IxleVo.Common
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
    Public Class StripZeroLinesValidatorNew
        Inherits SEDTOValidatorNew(Of BusinessDTO)

        Protected Overrides Function InternalValidate(ByVal dto As BusinessDTO) As Boolean
            Dim financialTransItem As IFinancialTransItem = DirectCast(dto, IFinancialTransItem)

            If financialTransItem.IgnoreZeroValueLines Then
                Dim list As IList = DirectCast(financialTransItem.Details, IList)
                Dim i As Integer = 0
                ' Example: lines valued 0, 5 and 0 take three passes. The first removes the line
                ' at slot 0, the second keeps 5 and moves i to 1, and the third removes the line
                ' at slot 1, leaving a single line.
                For line As Integer = 0 To financialTransItem.Details.Count - 1
                    Dim financialTransDetail As Types.Financial.IFinancialTransDetail = financialTransItem.Details(i)
                    If IsZeroValue(financialTransDetail) Then
                        list.Remove(financialTransDetail)
                    Else
                        i += 1
                    End If
                Next
            End If

            Return True
        End Function

        'gets if both the value fields are zero
        Protected Overridable Function IsZeroValue(ByVal detailDTO As Types.Financial.IFinancialTransDetail) As Boolean

            ' A line is kept once either value is set and non-zero; an empty value counts as zero.
            If detailDTO.TransactionValue IsNot Nothing AndAlso detailDTO.TransactionValue <> 0 Then
                Return False
            End If

            If detailDTO.LocalValue IsNot Nothing AndAlso detailDTO.LocalValue <> 0 Then
                Return False
            End If

            Return True

        End Function

    End Class

End Namespace
