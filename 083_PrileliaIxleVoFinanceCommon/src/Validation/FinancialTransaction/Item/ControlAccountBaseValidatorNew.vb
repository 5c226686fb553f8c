' Looks up an invoice's control account by the subclass's Type, the account type, the short name
' and the account currency, and writes it to Control. A blank Account fails with no message. A
' missing AccountDTO skips the lookup and passes.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace Validation.FinancialTransaction.Item
    Public MustInherit Class ControlAccountBaseValidatorNew
        Inherits SEDTOValidatorNew(Of InvoiceBaseDTO)


#Region " Constructors "

        Protected Sub New()
        End Sub

#End Region

#Region " Properties "

        Public Property CustomerDAO As ICustomerDAO

        Public Property ControlAccountDAO As IControlAccountDAO

        ''' <summary>
        ''' Subclasses supply this value as the first key of the control-account lookup.
        ''' </summary>
        Protected MustOverride ReadOnly Property Type As String

#End Region

#Region " Methods "

        Protected Overrides Function InternalValidate(objectToValidate As InvoiceBaseDTO) As Boolean
            Dim valid = True

            If String.IsNullOrWhiteSpace(objectToValidate.Account) Then
                Return False
            End If

            If objectToValidate.ShortName Is Nothing Then
                ' Turning a null short name into an empty string keeps both the lookup key and the
                ' later message argument non-null.
                objectToValidate.ShortName = String.Empty
            End If

            If objectToValidate.AccountDTO IsNot Nothing Then
                Dim controlAccount = ControlAccountDAO.GetControlAccount(Type,
                                              objectToValidate.AccountDTO.AccountType,
                                              objectToValidate.ShortName,
                                              objectToValidate.AccountCurrency)
                If controlAccount IsNot Nothing Then
                    objectToValidate.Control = controlAccount.ControlAccount
                    valid = True
                Else
                    ' When no control account matches, the message carries the short name and the
                    ' invoice fails, with Control left unchanged.
                    AddMessage("ControlAccountValidator:InvalidControlAccount", objectToValidate.ShortName)
                    valid = False
                End If
            End If

            Return valid
        End Function

#End Region

    End Class
End Namespace
