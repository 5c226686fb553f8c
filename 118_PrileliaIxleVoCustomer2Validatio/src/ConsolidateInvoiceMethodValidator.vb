' Accepts a customer's consolidated invoice method only when it is blank, or equals "O" once
' trailing spaces are removed. Any other value adds an invalid-method message and fails.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Methods.Types
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Common.Validation

Public Class ConsolidateInvoiceMethodValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"ConsolidatedInvoiceMethod"}
#Region "Implementation"

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        ' TrimEnd lets a padded value such as "O  " pass, but leading spaces are kept, so " O"
        ' fails.
        If Not String.IsNullOrWhiteSpace(objectToValidate.ConsolidatedInvoiceMethod) AndAlso objectToValidate.ConsolidatedInvoiceMethod.TrimEnd() <> "O" Then
            AddMessage("ConsolidateInvoiceMethodValidatorException.InvalidConsolidateInvoiceMethod")
            Return False
        End If

        Return True
    End Function

#Region "Properties"
    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
#End Region
#End Region
End Class
