Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types
Imports WCFExtrasPlus.Wsdl.Documentation
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core

''' <summary>
''' Purchase order payments service.
''' </summary>
<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
<XmlComments()>
Public Interface ILedgerAllocationAPIBase
    Inherits Prilelia.Sage200.Types.Interfaces.IS200BusinessAPI

    ''' <summary>Auto allocate invoices.</summary>
    <CompanyPermissionRequired()>
    Function AutoAllocate(itemToAllocate As IMainBusinessObject) As IMainBusinessObject

End Interface

''' <summary>
''' Adds bank lookup and cash book printing to AutoAllocate from ILedgerAllocationAPIBase. None
''' of these members carries OperationContract, so WCF exposes none of them through this
''' contract.
''' </summary>
<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
<XmlComments()>
Public Interface ILedgerAllocationAPI
    Inherits ILedgerAllocationAPIBase

    ''' <summary>
    ''' Get banks.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetBanks() As List(Of BankDTO)

    ''' <summary>Prints cash book.</summary>
    <CompanyPermissionRequired()>
    Function Print(bankCodes As List(Of String), useLayout As String) As Boolean

    ''' <summary>Raised while the API works, with the text of the step it has reached.</summary>
    Event Progress As EventHandler(Of Prilelia.API.Types.Interfaces.ProgressEventArgs)

End Interface
