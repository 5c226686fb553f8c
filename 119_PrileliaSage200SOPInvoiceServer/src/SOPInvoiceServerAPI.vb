' Exposes SOP invoice retrieval as a business API. The container injects the service aggregate and
' an ISopReport. The class reports SOPINVOICE as its module, and each GetSOPInvoice call resets
' registered instances before passing the document number to the report generator.
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Prilelia.API.Common
Imports Prilelia.Sage200.Finance.Types.SOPInvoice
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.Finance.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesInvoice
Imports Prilelia.Sage200.Finance.Server.LedgerInvoice

Public Class SOPInvoiceServerAPI
    Inherits S200BusinessAPI
    Implements ISOPInvoiceAPI

    ''' <summary>
    ''' The injected report generator, set once in the constructor and used for every invoice
    ''' request.
    ''' </summary>
    Private _sopReport As ISopReport

    Public Sub New(apiServiceAggregate As IAPIServiceAggregate, sopReport As ISopReport)
        MyBase.New(apiServiceAggregate)
        _sopReport = sopReport
    End Sub

    Protected Overrides ReadOnly Property CurrentModule() As ModuleTypeEnum
        Get
            Return ModuleTypeEnum.SOPINVOICE
        End Get
    End Property


    Function GetSOPInvoice(documentNumber As String) As SOPInvoiceDTO Implements ISOPInvoiceAPI.GetSOPInvoice
        RegisterInstancesAndReset()
        ' Returns the generator's DTO as it is. An unknown document number raises an exception
        ' there, and an order that is not ready to print comes back with CanPrintInvoice False and
        ' no PDF.
        Return _sopReport.GetSopInvoice(documentNumber)
    End Function

    Protected Overrides Function InternalValidate(batchDTO As MainBusinessDTO, validationMode As Enums.ValidationMode) As MainBusinessDTO
        Throw New NotImplementedException()
    End Function

    Protected Overrides Function LicenceServiceFactory() As Licence.LicenceService
        Throw New NotImplementedException()
    End Function

    Public Overrides Function InternalSave(businessDto As MainBusinessDTO) As MainBusinessDTO
        Throw New NotImplementedException()
    End Function
End Class
