Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common.Validation.Account

Namespace AccountCode
''' <summary>
''' Rejects a blank code and any change of currency or type on an existing account. For sub-accounts
''' it also checks that the header exists and that the type agrees with the header.
''' </summary>
Public Class AccountCodeValidator
    Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

    Public Property AccountCodeNotDetailOnlyDAO As IAccountCodeDAO 'This one it should be the latest version (Not detail only) because it goes up the tree to validate against
    Public Property AccountCodeDAO As IAccountCodeDAO 'This can be either. This one is to get the existing value (If any.)
    Public Property CodeStructureProvider As CodeStructureProvider

    Protected Overrides Function InternalValidate(ByVal objectToValidate As AccountCodeDTO) As Boolean

        With objectToValidate
            ' A blank code stops here, before any lookup, so the DAO is never asked for an empty
            ' code.
            If String.IsNullOrWhiteSpace(.Code) Then
                AddMessage("AccountCodeValidator.BlankAccountCode")
                Return False
            End If

            'Check if the currency matches, and the type of the account.
            Dim existingAccount As AccountCodeDTO = AccountCodeDAO.GetData(.Code)

            ' When no record exists yet, the currency and type comparisons are skipped; only an
            ' existing account must keep both unchanged.
            If existingAccount IsNot Nothing Then

                'New currency and type should be invalid!
                If existingAccount.CurrencyCode <> .CurrencyCode Then
                    AddMessage("AccountCodeValidator.InvalidCurrencyCode")
                    Return False
                End If

                If existingAccount.AccountType <> .AccountType Then
                    AddMessage("AccountCodeValidator.CannotChangeType")
                    Return False
                End If
            End If

            ' existingAccount may be Nothing here, and CheckSubLevelKind allows for that.
            Return CheckSubLevelKind(existingAccount, objectToValidate)

        End With

    End Function

    ''' <summary>
    ''' valid is never set to False, so reaching the end always means the checks passed.
    ''' </summary>
    Protected Function CheckSubLevelKind(ByVal existingAccountCode As AccountCodeDTO, ByVal currentAccountCode As AccountCodeDTO)
        Dim valid As Boolean = True

        'Get the code structure of the account.
        Dim structureValue As StructuredCode = CodeStructureProvider.GetAccountCode
        'Break down the account ("Is there a header?")
        structureValue.ExtractSegments(currentAccountCode.Code)
        ' A code counts as a sub-account only if it splits into more than one segment and is
        ' longer than ElementLengths(1). The header is the code cut to LeadSectionLengths of the
        ' next-to-last segment, so with three segments it is the first LeadSectionLengths(1)
        ' characters.
        If structureValue.Segments.Count > 1 AndAlso currentAccountCode.Code.Length > structureValue.ElementLengths(1) Then
            'There is a sub-account
            'Get the header account.
            Dim headerAccount As String = Left(currentAccountCode.Code, structureValue.LeadSectionLengths(structureValue.Segments.Count - 2))
            'Does the account code exist?
            If Not AccountCodeNotDetailOnlyDAO.Exists(headerAccount) Then
                ' Existence is checked with AccountCodeNotDetailOnlyDAO, the same DAO that reads
                ' the header's type below, so the two lookups agree.
                AddMessage(currentAccountCode, "AccountCodeValidator.HeaderAccountNotFound", headerAccount)
                Return False
            End If

            ' Header type rules apply only to new accounts. A blank type may be filled in from the
            ' header, which changes the DTO being validated.
            If currentAccountCode.IsNew Then
                'Check the account type is same as the header account type
                '(Note: Normally you cannot change account type but sometimes we can be there.)
                Dim structureHeaderAccount As AccountCodeDTO = AccountCodeNotDetailOnlyDAO.GetData(headerAccount)
                If String.IsNullOrWhiteSpace(currentAccountCode.AccountType) Then
                    ' If the header record still comes back as Nothing, a blank type has nothing
                    ' to inherit.
                    If structureHeaderAccount Is Nothing Then
                        AddMessage("AccountCodeValidator.BlankHeaderAccountType")
                        Return False
                    Else
                        ' A "C" header gives no type to copy, so a blank type fails.
                        If structureHeaderAccount.AccountType = "C" Then
                            AddMessage("AccountCodeValidator.BlankAccountType")
                            Return False
                        Else
                            'Capture the default for creation so the validation runs smoothly.
                            currentAccountCode.AccountType = structureHeaderAccount.AccountType
                        End If
                    End If
                ElseIf Not structureHeaderAccount Is Nothing Then
                    ' A sub-account may not be "C" itself. Under a non-"C" header it must match
                    ' the header's type, while under a "C" header any other type is accepted.
                    If currentAccountCode.AccountType = "C" Then
                        AddMessage("AccountCodeValidator.NotAllowedAccountType")
                        Return False
                    ElseIf structureHeaderAccount.AccountType <> "C" AndAlso structureHeaderAccount.AccountType <> currentAccountCode.AccountType Then
                        AddMessage("AccountCodeValidator.MisMatchAccountType")
                        Return False
                    End If
                End If
            End If
            '**************************************************************************************************
            'Multi-Level Account
            If structureValue.Segments.Count > 1 AndAlso currentAccountCode.AccountType <> "C" AndAlso existingAccountCode IsNot Nothing Then
                ' Reached only when an existing record was found, and only for non-"C" types.
                If currentAccountCode.AccountType <> existingAccountCode.AccountType Then
                    AddMessage("AccountCodeValidator.MisMatchAccountType")
                    Return False
                End If

            End If
            '**************************************************************************************************
        End If

        Return valid
    End Function

    Protected Overrides Sub SetMessageParameters(ByVal objectToValidate As AccountCodeDTO)
        ' The order code, currency, type sets which value each message placeholder receives.
        Me.MessageParameters = New List(Of String)(New String() {objectToValidate.Code, objectToValidate.CurrencyCode, objectToValidate.AccountType})
    End Sub
End Class
End Namespace
