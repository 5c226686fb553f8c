' Warns when the injected CERacodeDAO cannot find a supplier's RetentionCode, and passes the code
' along as the message parameter.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types
Imports System.ServiceModel

Public Class RetentionCodeValidator
    Inherits MasterDTOWarningValidatorBase(Of SupplierDTO)

    Private _PropertiesValidated As New List(Of String) From {"RetentionCode"}

    Public Property CERacodeDAO() As ICERaCodeDAO

    Protected Overrides Function InternalValidate(objectToValidate As SupplierDTO) As Boolean

        MessageParameters = New List(Of String) From {objectToValidate.RetentionCode}

        ' A blank code passes without a lookup; a non-blank code fails when GetData returns
        ' Nothing, so CERacodeDAO must be set before validation.
        If Not String.IsNullOrWhiteSpace(objectToValidate.RetentionCode) AndAlso CERacodeDAO.GetData(objectToValidate.RetentionCode) Is Nothing Then
            AddMessage("RetentionCodeValidatorException.InvalidRetentionCode")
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
