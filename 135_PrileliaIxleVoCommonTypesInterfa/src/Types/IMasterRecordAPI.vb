Imports System.ServiceModel
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base.Attributes

Namespace Global.Prilelia.IxleVo.Common.Types
    ''' <summary>
    ''' Saves and validates master records (through IBusinessAPI) and fetches them by key.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
    Public Interface IMasterRecordAPI(Of TDTO)
        Inherits IBusinessAPI

        <OperationContract()>
        <CompanyPermissionRequired()>
        Function GetData(itemKeys As List(Of String)) As IEnumerable(Of TDTO)
    End Interface
End Namespace
