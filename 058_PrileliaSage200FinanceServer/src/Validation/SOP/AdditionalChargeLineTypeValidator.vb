' Validates a sales order additional-charge line and fills its Sage line from the DTO. The charge
' is looked up by code and stored on the line first, because the description fallback and the
' default nominal codes read from that stored charge. Description, tax code, prices and nominal
' specification follow, and each of these runs even if an earlier one fails.
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrderProcessing.Header
Imports Prilelia.Sage200.Server.Types
Imports Sage.Accounting.Common
Imports Sage.Accounting.SOP
Imports Sage.ObjectStore

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    Public Class AdditionalChargeLineTypeValidator
        Inherits ItemLineTypeBaseValidator(Of OrderAdditionalChargeDTO)
        Protected Overrides ReadOnly Property ValidatorFor As Types.OrderProcessing.Detail.LineType
            Get
                Return LineType.AdditionalCharge
            End Get
        End Property

        ''' <summary>
        ''' With UseSameCCDeptAsCustomer set, the customer's codes are used; otherwise the
        ''' reference, cost centre and department come from the stored charge's nominal
        ''' specification, which requires StoredCharge to be set already.
        ''' </summary>
        Protected Overrides Sub PopulateDefaultNominalCodes(salesOrderLine As OrderAdditionalChargeDTO, sopLine As SOPOrderReturnLine, sopSetting As SOPSetting)
            If sopSetting.UseSameCCDeptAsCustomer Then
                PopulateCustomerDefaultNominalCodes(salesOrderLine, sopLine)
            Else
                salesOrderLine.NominalAccountDTO.AccountReference = CType(sopLine, SOPAdditionalChargeLine).StoredCharge.NominalCode.NominalSpecification.Reference
                salesOrderLine.NominalAccountDTO.CostCentre = CType(sopLine, SOPAdditionalChargeLine).StoredCharge.NominalCode.NominalSpecification.CostCentre
                salesOrderLine.NominalAccountDTO.Department = CType(sopLine, SOPAdditionalChargeLine).StoredCharge.NominalCode.NominalSpecification.Department
            End If
        End Sub

        ''' <summary>
        ''' Returns False if any step failed, while still attempting every step after a successful
        ''' lookup.
        ''' </summary>
        Protected Overrides Function ValidateLine(objectToValidate As OrderAdditionalChargeDTO) As Boolean
            Dim valid As Boolean = True
            Dim additionalChargeLine As SOPAdditionalChargeLine = CType(objectToValidate.SageObject, SOPAdditionalChargeLine)
            valid = PopulateAdditionalCharge(additionalChargeLine, objectToValidate)

            ' Without a matched charge the remaining steps are skipped, since they need
            ' StoredCharge.
            If Not valid Then Return valid

            If Not PopulateItemDescription(additionalChargeLine, objectToValidate) Then valid = False
            If Not PopulateTaxCode(additionalChargeLine, objectToValidate) Then valid = False
            If Not PopulatePrices(additionalChargeLine, objectToValidate) Then valid = False

            If Not SetNominalSpecification(objectToValidate, additionalChargeLine) Then valid = False

            Return valid
        End Function

        Private Function PopulateItemDescription(additionalChargeLine As SOPAdditionalChargeLine, objectToValidate As OrderAdditionalChargeDTO) As Boolean


            ' A missing, empty or whitespace description falls back to the stored charge's Name.
            If objectToValidate.ItemDescription IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.ItemDescription) Then
                additionalChargeLine.ItemDescription = objectToValidate.ItemDescription
            Else
                additionalChargeLine.ItemDescription = CType(additionalChargeLine.StoredCharge, Sage.Accounting.SOP.SOPAdditionalCharge).Name
            End If

            Return True
        End Function

        Private Function PopulateAdditionalCharge(additionalChargeLine As SOPAdditionalChargeLine, objectToValidate As OrderAdditionalChargeDTO) As Boolean
            Dim valid As Boolean = True
            Dim additionalCharges As New Sage.Accounting.SOP.SOPAdditionalCharges
            ' Filters on Code alone; if no charge matches, the code is passed as the message
            ' parameter and the line is left unchanged.
            additionalCharges.Query.Filters.Add(New Filter("Code", objectToValidate.Code))
            Dim additionalCharge As SOPAdditionalCharge = additionalCharges.First

            If additionalCharge Is Nothing Then
                MessageParameters = {objectToValidate.Code}.ToList()
                AddMessage("InvalidCode")
                valid = False
            End If

            If Not valid Then Return valid

            additionalChargeLine.StoredCharge = additionalCharge
            Return valid
        End Function

        Private Function PopulatePrices(additionalCharge As SOPAdditionalChargeLine, objectToValidate As OrderAdditionalChargeDTO) As Boolean
            ' Any supplied unit price, zero included, replaces the charge value.
            If objectToValidate.UnitPrice.HasValue Then
                additionalCharge.ChargeValue = objectToValidate.UnitPrice.Value
            End If

            ' Cost price is set only for a positive unit cost; a zero, negative or missing cost
            ' leaves it untouched.
            If objectToValidate.UnitCost.HasValue AndAlso objectToValidate.UnitCost > 0 Then

                additionalCharge.CostPrice = objectToValidate.UnitCost.Value
            End If

            ' Price population never fails the line.
            Return True
        End Function

    End Class
End Namespace
