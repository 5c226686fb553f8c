' Rejects a cost-centre code whose length, once its dashes are removed, differs from the detail
' length given by the cost-centre code structure.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Validation

Namespace CostCentre
    Public Class CostCentreValidator
        Inherits MasterDTOWarningValidatorBase(Of CostCentreDTO)

        Public Property CodeStructureProvider As Finance.Common.CodeStructureProvider

        Protected Overrides Function InternalValidate(objectToValidate As CostCentreDTO) As Boolean
            Dim CheckCode As String
            Dim CodeStruct As Finance.Common.StructuredCode

            CheckCode = Replace(objectToValidate.Code, "-", "")
            CodeStruct = CodeStructureProvider.GetCostCentre

            MessageParameters = New List(Of String) From {objectToValidate.Code}

            ' For example, with CodeLengthWithoutDashes of 4, the code 01-02 becomes 0102 and
            ' passes, while 01 fails with NotDetailError.
            If Len(CheckCode) <> CodeStruct.CodeLengthWithoutDashes Then
                AddMessage("CostCentreValidator.NotDetailError")
                Return False
            End If

            Return True
        End Function

    End Class
End Namespace
