' Rejects a detail line whose retention code cannot be found through CERacodeDAO, but only while
' ProjectConfig.DA0370 is on. With the flag off or a blank code, the line always passes.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types.PL

Namespace Validation.Detail
    Public Class DetailRetentionCodeValidator
        Inherits SEDTOValidatorNew(Of PLInvoiceDetailDTO)


        Public Property CERacodeDAO As ICERaCodeDAO

        Protected Overrides Function InternalValidate(objectToValidate As PLInvoiceDetailDTO) As Boolean
            Dim res As Boolean = True
            ' Set before any check so the entered code can appear in the failure message.
            MessageParameters = {objectToValidate.RetentionCode}.ToList()
            Try

                If ProjectConfig.DA0370 Then

                    If Not String.IsNullOrWhiteSpace(objectToValidate.RetentionCode) Then
                        If Not String.IsNullOrWhiteSpace(objectToValidate.RetentionCode) Then

                            ' Only a Nothing result marks the code invalid; any exception from the
                            ' lookup is rethrown unchanged below.
                            Dim banding As Finance.Types.CE.CeracodeDTO = CERacodeDAO.GetData(objectToValidate.RetentionCode)
                            If banding Is Nothing Then
                                AddMessage("DetailRetentionCodeValidatorException.InvalidRetentionCode")
                                res = False
                            End If
                        End If
                    End If
                End If
                Return res
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
