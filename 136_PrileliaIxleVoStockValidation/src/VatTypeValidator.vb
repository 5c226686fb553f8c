' Checks that a stock record's VAT type, when given, is found by the IVatTypeDAO held in
' VatTypeDAO. The lookup uses the fixed first argument "005". A blank VAT type passes. The DAO is
' used directly, so it must be set before validation.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types

Public Class VatTypeValidator : Inherits MasterDTOValidatorBase(Of StockDTO)

    Private _VatTypeDAO As IVatTypeDAO
    Private _PropertiesValidated As List(Of String) = {"StockVatType"}.ToList()

#Region "Properties"

    Public Property VatTypeDAO() As IVatTypeDAO
        Get
            Return _VatTypeDAO
        End Get
        Set(ByVal value As IVatTypeDAO)
            _VatTypeDAO = value
        End Set
    End Property

#End Region

#Region "Private Methods"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDTO) As Boolean
        Try
            Dim result As Boolean = True

            If Not String.IsNullOrWhiteSpace(objectToValidate.StockVatType) Then
                Dim objSTVatType As Prilelia.IxleVo.Finance.Types.CE.CECenacodeDTO
                ' The VAT type is passed exactly as entered, with no trimming, unlike the unit and
                ' supplier checks.
                objSTVatType = VatTypeDAO.GetData("005", objectToValidate.StockVatType)
                ' A lookup that returns Nothing means no entry matched, so the record fails.
                If objSTVatType Is Nothing Then
                    ' The entered value goes straight into AddMessage rather than through
                    ' MessageParameters.
                    AddMessage("VatTypeValidatorException.InvalidVatType", objectToValidate.StockVatType)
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
