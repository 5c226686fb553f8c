Namespace Validation.Detail

    Public Class DirectPostingValidator
        Inherits JournalDetailValidator
        ' 06/06/06 renamed to Direct Posting Validator
        ' Direct Posting code - 
        ' June 2006 - see System Spec 30.4.4. for full details
        ' General update -
        ' 16/11/99 Added code to return correct error when account code used for
        '              detail level posting is flagged as credit ctrl or
        '              debit ctrl when posting into a header level account.

        Public Property NominalCodeDAO As Finance.Common.Data.GL.INominalCodeDAO

        Protected Overrides Function InternalValidate(nlDetail As Finance.Types.GL.NLJournalDetailDTO) As Boolean
            With nlDetail
                ' PostingCodeData is stored on the line and stays there after this check, pass or
                ' fail.
                .PostingCodeData = NominalCodeDAO.GetData(.NominalCode)
                ' "N" blocks every posting. Any value other than "N" or "G" passes all three
                ' checks.
                If .PostingCodeData.DirectPosting = "N" Then ' No Direct Posting Allowed
                    AddMessage("NoDirectPosting", .NominalCode)
                    Return False
                End If
                ' And evaluates both sides, so ItemDTO must be set even when DirectPosting is not
                ' "G". With "G", GroupIndicator "N" and "Y" both fail.
                If .NLJournalDTO.GroupIndicator = "N" And .PostingCodeData.DirectPosting = "G" Then
                    'Detail posting is not allowed to Account
                    AddMessage("GroupError", .NominalCode)
                    Return False
                End If

                If .NLJournalDTO.GroupIndicator = "Y" And .PostingCodeData.DirectPosting = "G" Then
                    'header posting is not allowed to Account
                    AddMessage("NotGroupError", .NominalCode)
                    Return False
                End If
            End With
            Return True

        End Function
    End Class

End Namespace
