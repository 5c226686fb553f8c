' Warns when a supplier's PriceList or SpecialPrice code does not exist for the supplier's
' AccountCode, as reported by POPriceListDAO.Exist.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types
Imports System.ServiceModel

Public Class PriceListValidator
    Inherits MasterDTOWarningValidatorBase(Of SupplierDTO)

    Private _PropertiesValidated As New List(Of String) From {"PriceList"}

    Public Property POPriceListDAO() As IPOPriceListDAO

    Protected Overrides Function InternalValidate(objectToValidate As SupplierDTO) As Boolean

        ' Both codes are put into the message parameters before either check runs, so whichever
        ' message is added can show both values.
        MessageParameters = New List(Of String) From {objectToValidate.PriceList, objectToValidate.SpecialPrice}

        ' Only the first failure is reported. If PriceList "A" and SpecialPrice "B" both fail to
        ' exist, only InvalidPriceList is added, because the ElseIf branch is then skipped. Blank
        ' codes are never looked up.
        If Not String.IsNullOrWhiteSpace(objectToValidate.PriceList) AndAlso Not POPriceListDAO.Exist(objectToValidate.AccountCode, objectToValidate.PriceList) Then
            AddMessage("PriceListValidatorException.InvalidPriceList")
            Return False
        ElseIf Not String.IsNullOrWhiteSpace(objectToValidate.SpecialPrice) AndAlso Not POPriceListDAO.Exist(objectToValidate.AccountCode, objectToValidate.SpecialPrice) Then
            AddMessage("PriceListValidatorException.InvalidSpecialPrice")
            Return False
        End If

        Return True

    End Function

    Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
