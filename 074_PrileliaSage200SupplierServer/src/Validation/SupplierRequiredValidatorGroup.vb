' Defines the required-field validation stage for suppliers, made up of one supplier required
' validator resolved through InstancesManager on first use and kept as the group's only validator.
Imports Sage.Common.Syscon
Imports System.Collections.Generic
Imports Prilelia.Sage200.Finance.Server.Validation
Imports Prilelia.Sage200.Server
Imports Prilelia.API.Common.Validation

Namespace Prilelia.Sage200.Supplier.Server.Validation


    ''' <summary>
    ''' Summary description for SupplierRequiredValidatorGroup
    ''' </summary>
    Public Class SupplierRequiredValidatorGroup
        Inherits Trader.RequiredValidatorGroup

        ''' <summary>
        ''' Purpose:        Required validator
        ''' Parameters:     None
        ''' Returns:        IDTOValidator
        ''' </summary>
        Public Overrides Property RequiredValidator() As IDTOValidator
            Get
                ' Resolved by the key SupplierRequiredValidator on first read and reused
                ' afterwards. The setter discards its value, so this cached instance cannot be
                ' replaced.
                If _supplierRequiredValidator Is Nothing Then
                    _supplierRequiredValidator = InstancesManager.Resolve(Of SupplierRequiredValidator)("SupplierRequiredValidator")
                End If
                Return _supplierRequiredValidator
            End Get
            Set(value As IDTOValidator)

            End Set
        End Property

        Private _supplierRequiredValidator As SupplierRequiredValidator

        Private _validators As List(Of IDTOValidator)

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                If _validators Is Nothing Then
                    ' Created once and then returned unchanged. It holds RequiredValidator alone
                    ' instead of extending the base group's list, so a caller that edits the
                    ' returned list changes it for every later read.
                    _validators = New List(Of IDTOValidator) From {RequiredValidator}
                End If

                Return _validators
            End Get
        End Property


    End Class
End Namespace
