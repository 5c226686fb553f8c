' Warns when a supplier's PaymentReference names a supplier that the injected PLSupplierDAO cannot
' find; a blank or whitespace reference passes.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.IxleVo.Finance.Types
Imports System.ServiceModel

Public Class PaymentReferenceValidator
    Inherits MasterDTOWarningValidatorBase(Of SupplierDTO)

    Private _PropertiesValidated As New List(Of String) From {"PaymentReference"}

    ''' <summary>
    ''' Must be set before validation runs; it is cast to IMasterRecordDAO(Of SupplierDTO) so that
    ''' GetData can be called on it.
    ''' </summary>
    Public Property PLSupplierDAO() As ISupplierDAO

    Protected Overrides Function InternalValidate(objectToValidate As SupplierDTO) As Boolean

        If Not String.IsNullOrWhiteSpace(objectToValidate.PaymentReference) Then

            ' GetData takes a list of keys, so the single reference is wrapped in a one-item list;
            ' if no records come back, the referenced supplier is unknown and the warning is
            ' added.
            Dim ListOfSuppliers As New List(Of String)
            ListOfSuppliers.Add(objectToValidate.PaymentReference)

            If CType(PLSupplierDAO, Prilelia.IxleVo.Common.Data.IMasterRecordDAO(Of SupplierDTO)).GetData(ListOfSuppliers).Count = 0 Then
                AddMessage("PaymentReferenceValidatorException.InvalidSupplier")
                Return False
            End If

        End If

        Return True
    End Function

    Protected Overrides ReadOnly Property PropertiesValidated As System.Collections.Generic.List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
