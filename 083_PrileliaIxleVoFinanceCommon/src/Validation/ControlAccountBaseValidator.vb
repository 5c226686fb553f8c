' Resolves the control account for an invoice and writes it back onto the DTO. Validate needs a
' non-blank Account and turns a missing ShortName into an empty string. Only when an AccountDTO is
' attached does it ask ControlAccountDAO for a match, keyed by the subclass's Type, the account
' type, the short name and the account currency. ControlAccountDAO must be set before Validate
' runs.
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation
''' <summary>
'''    <para>The Control Account Base Validator is a class to validate control accounts on invoices</para>
''' </summary>
Public MustInherit Class ControlAccountBaseValidator
    Inherits DTOValidator(Of InvoiceBaseDTO)

    '- Dependent Data
    Private _CustomerDAO As ICustomerDAO
    Private _ControlAccountDAO As IControlAccountDAO

    Public Property CustomerDAO() As ICustomerDAO
        Get
            Return _CustomerDAO
        End Get
        Set(ByVal Value As ICustomerDAO)
            _CustomerDAO = Value
        End Set
    End Property

    Public Property ControlAccountDAO() As IControlAccountDAO
        Get
            Return _ControlAccountDAO
        End Get
        Set(ByVal Value As IControlAccountDAO)
            _ControlAccountDAO = Value
        End Set
    End Property

    ''' <summary>
    ''' Each subclass supplies this as the first key of the lookup, so two subclasses with different
    ''' values resolve different control accounts for the same invoice.
    ''' </summary>
    Protected MustOverride ReadOnly Property Type() As String

    Protected Overrides Function Validate(ByVal objectToValidate As InvoiceBaseDTO) As Boolean
        Dim succeeded As Boolean = True
        ' A blank account fails at once without adding a message, and ShortName is left as it was.
        If String.IsNullOrWhiteSpace(objectToValidate.Account) Then
            Return False
        End If
        ' ShortName is a lookup key, so Nothing becomes an empty string before it is passed on.
        If objectToValidate.ShortName Is Nothing Then objectToValidate.ShortName = String.Empty

        ' With no AccountDTO the lookup is skipped and the invoice passes with Control unchanged.
        If Not objectToValidate.AccountDTO Is Nothing Then

            Dim ControlAccountDTO As ControlAccountDTO = _
                ControlAccountDAO.GetControlAccount(Type, objectToValidate.AccountDTO.AccountType, _
                        objectToValidate.ShortName, objectToValidate.AccountCurrency)

            If Not ControlAccountDTO Is Nothing Then
                ' A found control account overwrites whatever Control already held.
                objectToValidate.Control = ControlAccountDTO.ControlAccount
                succeeded = True
            Else
                AddMessage("ControlAccountValidator:InvalidControlAccount")
                succeeded = False
            End If
        End If
        Return succeeded
    End Function

    Protected Overrides ReadOnly Property BaseProperties() As String()
        Get
            Return New String() {"ShortName"}
        End Get
    End Property

End Class
End Namespace
