' Assembles the validators that check a stock master record, exposing each as a settable property
' and handing them to the MasterDTOValidatorGroup base through three overridden properties.
' StockExistValidator is returned alone as the master-record-exists check, TechPageNumberValidator
' alone as the pre-validator list, and the other fifty-five properties make up the main Validators
' list. The class runs no validation itself; when and how the three are consulted is up to the
' base class. Each property should be assigned before those overrides are read, because the
' getters copy whatever the properties hold at that moment.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Validation

Public Class StockMasterValidationGroup
    Inherits MasterDTOValidatorGroup

    ''' <summary>
    ''' Left out of the Validators list; the base reaches it only through
    ''' MasterRecordExistsValidator.
    ''' </summary>
    Public Property StockExistValidator As IDTOValidator
    Public Property DefaultValuesValidator As IDTOValidator
    Public Property ReplenishCategoryValidator As IDTOValidator
    Public Property StockBinValidator As IDTOValidator
    Public Property SupplierValidator As IDTOValidator
    Public Property LastSupplierValidator As IDTOValidator
    Public Property CallOffQtyToleranceValidator As IDTOValidator
    Public Property DelQtyToleranceValidator As IDTOValidator
    Public Property WarehouseValidator As IDTOValidator
    ''' <summary>
    ''' The ten alternatives validators are separate properties, so each slot can hold its own
    ''' instance; all ten enter the Validators list in numeric order.
    ''' </summary>
    Public Property AlternativesValidator1 As IDTOValidator
    Public Property AlternativesValidator2 As IDTOValidator
    Public Property AlternativesValidator3 As IDTOValidator
    Public Property AlternativesValidator4 As IDTOValidator
    Public Property AlternativesValidator5 As IDTOValidator
    Public Property AlternativesValidator6 As IDTOValidator
    Public Property AlternativesValidator7 As IDTOValidator
    Public Property AlternativesValidator8 As IDTOValidator
    Public Property AlternativesValidator9 As IDTOValidator
    Public Property AlternativesValidator10 As IDTOValidator
    Public Property BulkIssueValidator As IDTOValidator
    Public Property StandardBuyingUnitValidator As IDTOValidator
    Public Property StandardSellingUnitsValidator As IDTOValidator
    Public Property DespatchUnitsValidator As IDTOValidator
    Public Property LevelOfDetailValidator As IDTOValidator
    Public Property DespatchUnitUseValidator As IDTOValidator
    Public Property StatisticsIndicatorValidator As IDTOValidator
    Public Property ProcessIndicatorValidator As IDTOValidator
    Public Property MakeOrBuyValidator As IDTOValidator
    Public Property PackageValidator As IDTOValidator
    ''' <summary>
    ''' The six product group validators, A to F, are likewise separate slots and sit together, in
    ''' letter order, in the Validators list.
    ''' </summary>
    Public Property ProductGroupValidatorA As IDTOValidator
    Public Property ProductGroupValidatorB As IDTOValidator
    Public Property ProductGroupValidatorC As IDTOValidator
    Public Property ProductGroupValidatorD As IDTOValidator
    Public Property ProductGroupValidatorE As IDTOValidator
    Public Property ProductGroupValidatorF As IDTOValidator
    Public Property StandardCostFreezeValidator As IDTOValidator
    Public Property StockUnitValidator As IDTOValidator
    Public Property SupersessionValidator As IDTOValidator
    Public Property TracebilityValidator As IDTOValidator
    Public Property VATInclusiveValidator As IDTOValidator
    Public Property VatTypeValidator As IDTOValidator
    Public Property SalesGLCategoryValidator As IDTOValidator
    Public Property StockGLCategoryValidator As IDTOValidator
    Public Property ExpenseCodeValidator As IDTOValidator
    Public Property StandardSellingFactorValidator As IDTOValidator
    Public Property StandardBuyingFactorValidator As IDTOValidator
    Public Property InspectionYieldValidator As IDTOValidator
    Public Property ExpectedPRYieldValidator As IDTOValidator
    Public Property DescriptionValidator As IDTOValidator
    Public Property InvalidInventoryTypeValidator As IDTOValidator
    Public Property HeldValidator As IDTOValidator
    Public Property ObsoleteValidator As IDTOValidator
    Public Property ReorderFreezeValidator As IDTOValidator
    Public Property ReorderBatchingModeValidator As IDTOValidator
    Public Property MRPSafetyLevelValidator As IDTOValidator
    ''' <summary>
    ''' Left out of the main list; it is returned only by PreValidators.
    ''' </summary>
    Public Property TechPageNumberValidator As IDTOValidator
    Public Property StandardAndCurrentCostValidator As IDTOValidator


    ''' <summary>
    ''' Builds a new list on every read from the properties' current values, so reassigning a
    ''' property afterwards does not change a list already returned. A property that is still
    ''' Nothing goes into the list as a Nothing entry rather than being skipped.
    ''' </summary>
    Protected Overrides ReadOnly Property Validators() As System.Collections.Generic.List(Of IDTOValidator)
        Get
            ' Entries follow this array literal, not declaration order; for example
            ' DescriptionValidator comes directly after DespatchUnitsValidator. A newly added
            ' validator property must also be added here, or the base never receives it.
            Return New IDTOValidator() {DefaultValuesValidator, ReplenishCategoryValidator, StockBinValidator, SupplierValidator,
                                       LastSupplierValidator, CallOffQtyToleranceValidator, DelQtyToleranceValidator, WarehouseValidator,
                                       AlternativesValidator1, AlternativesValidator2, AlternativesValidator3, AlternativesValidator4, AlternativesValidator5,
                                       AlternativesValidator6, AlternativesValidator7, AlternativesValidator8, AlternativesValidator9, AlternativesValidator10,
                                       BulkIssueValidator, StandardBuyingUnitValidator, StandardSellingUnitsValidator, DespatchUnitsValidator,
                                       DescriptionValidator, HeldValidator, ObsoleteValidator, ReorderFreezeValidator,
                                       ReorderBatchingModeValidator, InvalidInventoryTypeValidator, MRPSafetyLevelValidator, LevelOfDetailValidator,
                                       DespatchUnitUseValidator, StatisticsIndicatorValidator, ProcessIndicatorValidator, MakeOrBuyValidator,
                                       PackageValidator, ProductGroupValidatorA, ProductGroupValidatorB, ProductGroupValidatorC, ProductGroupValidatorD,
                                       ProductGroupValidatorE, ProductGroupValidatorF, StandardCostFreezeValidator,
                                       StockUnitValidator, SupersessionValidator, TracebilityValidator, VATInclusiveValidator, VatTypeValidator,
                                       SalesGLCategoryValidator, StockGLCategoryValidator, ExpenseCodeValidator,
                                       StandardSellingFactorValidator, StandardBuyingFactorValidator, InspectionYieldValidator, ExpectedPRYieldValidator, StandardAndCurrentCostValidator}.ToList
        End Get
    End Property

    ''' <summary>
    ''' Hands back the StockExistValidator property as is, so the base gets Nothing until that
    ''' property is set.
    ''' </summary>
    Protected Overrides ReadOnly Property MasterRecordExistsValidator() As IDTOValidator
        Get
            Return StockExistValidator
        End Get
    End Property

    Protected Overrides ReadOnly Property PreValidators() As System.Collections.Generic.List(Of IDTOValidator)
        Get
            ' A one-element list created afresh on each read, holding just
            ' TechPageNumberValidator.
            Return New IDTOValidator() {TechPageNumberValidator}.ToList
        End Get
    End Property
End Class
