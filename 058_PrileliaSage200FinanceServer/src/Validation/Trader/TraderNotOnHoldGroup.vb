' Runs a list of trader validators only when the trader is not on hold; for an on-hold trader it
' reports success without running them. The list mixes validators that subclasses supply through
' the abstract properties with address and country validators resolved by name. It is built on
' first access and reused after that. The DTO's SageObject must already hold a Trader, as
' RequiredValidator leaves it.
Imports Prilelia.Sage200.Common.ErrorHandling
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Validation.Trader
Imports Prilelia.Sage200.Server.InstancesManager
Imports Prilelia.DTO.Base
Imports Prilelia.API.Common.Validation
Imports Sage.Accounting.TradeLedger

Namespace Prilelia.Sage200.Finance.Server.Validation.Trader
Public MustInherit Class TraderNotOnHoldGroup
    Inherits DTOValidatorGroup
#Region "Public Properties"
    Public MustOverride ReadOnly Property CompanyValidator As IDTOValidator
    Public MustOverride ReadOnly Property TradingValidator As IDTOValidator
    Public MustOverride ReadOnly Property PaymentValidator As IDTOValidator
    Public MustOverride ReadOnly Property CreditTermsValidator As IDTOValidator
    Public MustOverride ReadOnly Property ContactValidator As IDTOValidator
    Public MustOverride ReadOnly Property AttachmentAndMemoValidator As IDTOValidator
    Public MustOverride ReadOnly Property SpareDataValidator As IDTOValidator
#End Region

#Region "Methods"
    Protected Overrides Function InternalValidate(objectToValidate As BusinessDTO) As Boolean

        ' The double cast needs SageObject to be a Trader.
        If (Not CType(CType(objectToValidate, TraderDTO).SageObject, Sage.Accounting.TradeLedger.Trader).OnHold) Then
            Return MyBase.InternalValidate(objectToValidate)
        End If

        Return True
    End Function
#End Region

#Region "Protected Properties"
    Private _validators As List(Of IDTOValidator)
    ''' <summary>
    ''' The list runs Company, Trading, segmented address, country, company country, Payment and
    ''' CreditTerms in that order. The abstract properties are read only when the list is first
    ''' built, so later changes to them are not picked up.
    ''' </summary>
    Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
        Get
            If (_validators Is Nothing) Then
                _validators = New List(Of IDTOValidator) From
                {
                    CompanyValidator,
                    TradingValidator,
                    Resolve(Of SegmentedAddressValidator)("SegmentedAddressValidator"),
                    Resolve(Of CountryValidator)("CountryValidator"),
                    Resolve(Of CompanyCountryValidator)("CompanyCountryValidator"),
                    PaymentValidator,
                    CreditTermsValidator
                }
            End If
            Return _validators
        End Get
    End Property
#End Region
End Class
End Namespace
