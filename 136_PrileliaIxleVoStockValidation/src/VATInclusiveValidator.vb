' Checks that a stock record's VAT-inclusive flag is "Y" or "N" once trailing spaces are removed.
' A blank flag passes and, unlike the traceability flag, gets no default.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST

Public Class VATInclusiveValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

    Private _PropertiesValidated As List(Of String) = {"VatInclusive"}.ToList()
#Region "Public Methods"

#End Region

#Region "Private Methods"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDTO) As Boolean
        Try
            Dim result As Boolean = True

            If Not String.IsNullOrWhiteSpace(objectToValidate.VatInclusive) Then
                ' For example, "Y " passes after trimming, while " Y" fails because leading spaces
                ' are kept. The stored value is not rewritten.
                If objectToValidate.VatInclusive.TrimEnd <> "Y" _
                    AndAlso objectToValidate.VatInclusive.TrimEnd <> "N" Then
                    AddMessage("VATInclusiveValidatorException.InvalidVATInclusive")
                    result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
#End Region
End Class
