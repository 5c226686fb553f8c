' Defines the final validation stage for suppliers, made up of a single supplier change validator
' resolved through InstancesManager.
Imports Sage.Common.Validation
Imports System.Collections.Generic
Imports Prilelia.Sage200.Finance.Server.Validation
Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.Supplier.Server.Validation


''' <summary>
''' Summary description for SupplierFinalValidatorGroup
''' </summary>
Public Class SupplierFinalValidatorGroup
	Inherits Trader.FinalValidatorGroup


''' <summary>
''' PURPOSE		:	Validate the supplier id
''' COMMENT		:	Validate the supplier id
''' PARAMETERS	:	none
''' RETURNS		:	IValidator
''' </summary>
	Protected Overrides Property TraderChangeValidator As API.Common.Validation.IDTOValidator
		Get
			' Resolved by the key SupplierChangeValidator on first read and cached. The setter is
			' empty, so assigned values are ignored and this getter always decides the validator.
			If _supplierFinalValidator Is Nothing Then
				_supplierFinalValidator = InstancesManager.Resolve(Of SupplierChangeValidator)("SupplierChangeValidator")
			End If
			Return _supplierFinalValidator
		End Get
		Set
		End Set
	End Property

	Private _supplierFinalValidator As SupplierChangeValidator

	Private _validators As List(Of Prilelia.API.Common.Validation.IDTOValidator)

	Protected Overrides ReadOnly Property Validators As List(Of API.Common.Validation.IDTOValidator)
		Get
			If _validators Is Nothing Then
				' Built once on first read and holding only the change validator; the base group's
				' Validators list is not used.
				_validators = New List(Of Prilelia.API.Common.Validation.IDTOValidator) From {TraderChangeValidator}
			End If

			Return _validators
		End Get
	End Property
End Class
End Namespace
