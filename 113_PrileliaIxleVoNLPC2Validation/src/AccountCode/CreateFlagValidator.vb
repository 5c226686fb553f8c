' Rejects an account code that asks for auto-create when the NLAUTO setting read from SageConfig
' is "NO".
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.GL


Namespace AccountCode
Public Class CreateFlagValidator
    Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

    Private _PropertiesValidated As New List(Of String)({"AllowCreate"})

    Protected Overrides Function InternalValidate(ByVal objectToValidate As AccountCodeDTO) As Boolean

        With objectToValidate
            ' False always passes. This branch handles True and unset, and of these only True can
            ' fail.
            If (Not .AllowCreate.HasValue) OrElse (.AllowCreate.GetValueOrDefault) Then


                ' Any NLAUTO value other than exactly "NO" skips the check, so auto-create is then
                ' allowed.
                If SageConfig.GetString("NLAUTO") = "NO" Then
                    'Nominal auto create not allowed
                    If .AllowCreate.HasValue Then

                        AddMessage("CreateFlagValidator.InvalidCreateFlag")
                        Return False
                    End If
                Else
                    'Nominal auto create allowed
                    'NO validation
                End If
            End If

        End With

        Return True

    End Function

    Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return Me._PropertiesValidated
        End Get
    End Property

End Class
End Namespace
