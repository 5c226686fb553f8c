' Rejects a cost centre that requests automatic creation while the NLAUTO setting is NO.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Validation

Namespace CostCentre
    Public Class CreateFlagValidator
        Inherits MasterDTOWarningValidatorBase(Of CostCentreDTO)

        Dim _PropertiesValidated As List(Of String) = New List(Of String) From {
            "AllowCreate"
        }


        Protected Overrides Function InternalValidate(objectToValidate As CostCentreDTO) As Boolean
            With objectToValidate
                ' AllowCreate is nullable. False passes at once, and Nothing falls through this
                ' test but is then excluded by the IsNot Nothing check. So only True, combined
                ' with NLAUTO equal to NO, fails.
                If .AllowCreate = False Then Return True
                If SageConfig.GetString("NLAUTO") = "NO" AndAlso .AllowCreate IsNot Nothing Then
                    AddMessage("CreateFlagValidator.InvalidCreateFlag")
                    Return False
                End If
            End With

            Return True
        End Function

        Protected Overrides ReadOnly Property PropertiesValidated As System.Collections.Generic.List(Of String)
            Get
                Return Me._PropertiesValidated
            End Get
        End Property
    End Class
End Namespace
