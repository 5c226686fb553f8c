' Requires a supplier code, runs the inherited account existence check, and fills in a default
' PaymentType when that check passes.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types

Public Class SupplierCodeValidator
    Inherits AccountBaseExistsValidator(Of SupplierDTO)

    Protected Overrides Function InternalValidate(objectToValidate As SupplierDTO) As Boolean

        ' A missing or whitespace Key stops here with its own message, so the base check never
        ' receives an empty key.
        If String.IsNullOrWhiteSpace(objectToValidate.Key) Then
            AddMessage("SupplierCodeValidatorException.SupplierCodeMissing")
            Return False
        Else
            ' The base result becomes this function's return value. Only when it is True is a
            ' blank PaymentType filled from the configured PLPAYTYPE value, so records that fail
            ' are left unchanged.
            InternalValidate = MyBase.InternalValidate(objectToValidate)

            If InternalValidate Then

                With objectToValidate
                    If String.IsNullOrWhiteSpace(.PaymentType) Then
                        .PaymentType = SageConfig.GetString("PLPAYTYPE")
                    End If
                End With

            End If

        End If
    End Function

    ''' <summary>
    ''' The message ID this class gives the base class for the already-exists case.
    ''' </summary>
    Protected Overrides ReadOnly Property RecordExistsID As String
        Get
            Return "SupplierCodeValidatorException.SupplierAlreadyExist"
        End Get
    End Property
End Class
