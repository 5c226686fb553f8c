Imports System.ServiceModel
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace PriceList
    ''' <summary>
    ''' Save and validate of one kind of main business DTO, in process; over the wire they are the
    ''' IBusinessAPI operations that the module's client calls.
    ''' </summary>
    Public Interface IAPI(Of T)
        Inherits IBusinessAPI

        <CompanyPermissionRequired()>
        Shadows Function Save(batchDTO As T) As T

        <CompanyPermissionRequired()>
        Shadows Function Validate(batchDTO As T) As IList(Of ErrorMessageDTO)
    End Interface

    ''' <summary>
    ''' Saves and validates sales and purchase price lists; Mode is the kind of list worked on.
    ''' </summary>
    <ServiceContract(Namespace:="http://www.vendor.example/IxleVo")>
    <ServiceKnownType(GetType(PriceListArrayMainDTO))>
    Public Interface IPriceListAPI
        Inherits IAPI(Of MainBusinessDTO)

        Property Mode As EnumPriceListMode
    End Interface
End Namespace
