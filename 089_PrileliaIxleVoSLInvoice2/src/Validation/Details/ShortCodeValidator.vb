Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types.GL.DTO
Imports Prilelia.IxleVo.Common


Namespace Validation.Details

    ''' <summary>
    ''' Rejects an invoice detail whose short code is entered but not found through the injected
    ''' DAO.
    ''' </summary>
    Public Class ShortCodeValidator
        Inherits SEDTOValidatorNew(Of SLInvoiceDetailDTO)

        ''' <summary>
        ''' This must be set before validation, because a Nothing DAO makes the GetCode call throw
        ''' NullReferenceException once a non-blank code is checked.
        ''' </summary>
        Property NLShortCodeDAO As INLShortCodeDAO
        Protected Overrides Function InternalValidate(ByVal objectToValidate As SLInvoiceDetailDTO) As Boolean
            Dim result As Boolean = True

            ' This is set on every call before any check, so the not-found message always carries
            ' "ShortCode" as its parameter.
            MessageParameters = New List(Of String)() From {"ShortCode"}

            Try
                ' A missing ShortCodeData or a blank short code passes. Only a non-blank code for
                ' which GetCode returns Nothing is rejected.
                If objectToValidate.ShortCodeData IsNot Nothing Then
                    With objectToValidate
                        ' Check if object is in DB
                        If Not String.IsNullOrWhiteSpace(.ShortCodeData.ShortCode) Then
                            ' A code counts as existing whenever GetCode returns any object, and
                            ' the code is passed exactly as entered, without trimming.
                            If NLShortCodeDAO.GetCode(.ShortCodeData.ShortCode) Is Nothing Then
                                AddMessage("ShortCodeValidator.ShortCodeNotFound")
                                result = False
                            End If
                        End If
                    End With
                End If

                Return result
            Catch
                ' The bare rethrow keeps the original exception and stack trace, so DAO failures
                ' reach the caller unchanged.
                Throw
            End Try
        End Function

    End Class

End Namespace
