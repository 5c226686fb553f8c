Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Namespace Data.SL
    ''' <summary>
    ''' Customer data-access contract built on the generic account master contract, with CustomerDTO
    ''' as the record type.
    ''' </summary>
    Public Interface ICustomerDAO
        Inherits Account.IAccountMasterDAO(Of CustomerDTO)

        ''' <summary>
        ''' Returns the customer's currency as a String code.
        ''' </summary>
        Function GetCurrencyForCustomer(ByVal customer As String) As String
        ''' <summary>
        ''' Batch lookup that maps a list of key strings to a sequence of CustomerDTO; Overloads
        ''' keeps any base GetData signatures callable.
        ''' </summary>
        Overloads Function GetData(ByVal keyList As List(Of String)) As IEnumerable(Of CustomerDTO)
        ''' <summary>
        ''' Looks up a single customer by its code.
        ''' </summary>
        Overloads Function GetData(ByVal code As String) As CustomerDTO

    End Interface
End Namespace
