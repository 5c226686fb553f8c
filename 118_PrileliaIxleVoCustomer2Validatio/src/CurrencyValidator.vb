' Validates a customer's currency code in two steps. First, the code must resolve through
' CECurrencyDAO.GetClosest. Second, an existing customer may change currency only while SLItemDAO
' finds no posted transactions for its account. Blank codes skip both checks and pass. The
' currency code is set as the message parameter before either check, so either failure message can
' show it.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Methods.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Customer2.DAO
Imports Prilelia.IxleVo.Customer2.DAO.Instantiation
Imports Prilelia.IxleVo.Common.Validation

Public Class CurrencyValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"CurrencyCode"}

#Region "Implementation"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        MessageParameters = New List(Of String) From {objectToValidate.CurrencyCode}

        If Not String.IsNullOrWhiteSpace(objectToValidate.CurrencyCode) Then
            ' A Nothing result fails validation before the change check runs, so an unknown code
            ' never reaches the transaction query.
            If CECurrencyDAO.GetClosest(objectToValidate.CurrencyCode) Is Nothing Then
                AddMessage("CurrencyValidatorException.InvalidCurrency")
                Return False
            Else
                ' A new customer has no stored record to compare with. AndAlso means the
                ' transaction query runs only when the currency actually differs from the stored
                ' value. A changed currency fails once the account has posted transactions.
                If objectToValidate.Original IsNot Nothing AndAlso CType(objectToValidate.Original, CustomerDTO).CurrencyCode <> objectToValidate.CurrencyCode _
                AndAlso SLItemDAO.Exists(objectToValidate.AccountCode) Then
                    AddMessage("CurrencyValidatorException.TransactionsPosted")
                    Return False
                End If
            End If
        End If

        Return True
    End Function

#Region "Properties"
    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property

    Public Property CECurrencyDAO() As ICECurrencyDAO

    ''' <summary>
    ''' Called only when an existing customer's currency changes; new customers and unchanged codes
    ''' never reach it.
    ''' </summary>
    Public Property SLItemDAO() As ISLItemDAO

    Public Property CustomerDAO() As Finance.Common.Data.SL.ICustomerDAO
#End Region
#End Region
End Class
