' Warns when the injected CERegsdDAO cannot find a supplier's VATRegister, and passes the register
' code as the message parameter.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types
Imports System.ServiceModel

Public Class VATRegistersValidator
    Inherits MasterDTOWarningValidatorBase(Of SupplierDTO)

    Private _PropertiesValidated As New List(Of String) From {"VATRegister"}

    Public Property CERegsdDAO() As ICERegsdDAO

    Protected Overrides Function InternalValidate(objectToValidate As SupplierDTO) As Boolean

        MessageParameters = New List(Of String) From {objectToValidate.VATRegister}

        ' A blank register skips the lookup and passes; otherwise, GetData returning Nothing is
        ' the failure, so CERegsdDAO must be set before validation.
        If Not String.IsNullOrWhiteSpace(objectToValidate.VATRegister) AndAlso CERegsdDAO.GetData(objectToValidate.VATRegister) Is Nothing Then
            AddMessage("VATRegistersValidatorException:InvalidVATRegister")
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
