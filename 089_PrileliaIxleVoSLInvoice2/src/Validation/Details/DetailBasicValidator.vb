Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.SL.DTO

Namespace Validation.Details
''' <summary>
''' SLI017 Basic Validation for entering a detail
''' </summary>
Public Class DetailBasicValidator
    Inherits SEDTOValidatorNew(Of SLInvoiceDetailDTO)


    Private _vatCodeDAO As IVATCodeDAO

    ''' <summary>
    ''' The VATCodeDAO.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VATCodeDAO() As IVATCodeDAO
        Get
            Return _vatCodeDAO
        End Get
        Set(ByVal value As IVATCodeDAO)
            _vatCodeDAO = value
        End Set
    End Property


    ''' <summary>
    ''' Basic Validation for entering a detail.
    ''' </summary>
    ''' <param name="objectToValidate">the detail to be validated</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function InternalValidate(objectToValidate As SLInvoiceDetailDTO) As Boolean

        ' Set before any check so that a message added below is given the LocalValue and
        ' NominalCode parameters.
        MessageParameters = New List(Of String)(New String() {"LocalValue", "NominalCode"})
        With objectToValidate


            ' Under the Goods VAT method, a line whose goods VAT indicator is null, empty or
            ' whitespace fails here and no further checks run.
            If .SLInvoiceDTO.VATMethod = FinancialTransVATMethodEnum.Goods And (.GoodsVATIndicator Is Nothing OrElse String.IsNullOrWhiteSpace(.GoodsVATIndicator)) Then
                AddMessage("DetailLineValidatorException.MissingGoodsVatInd")
                Return False
            End If


            ' Non-recoverable VAT must be zero on purchase ledger batches; any other value fails
            ' the line.
            If .LocalNonRecoverableVAT <> 0 _
                AndAlso objectToValidate.SLInvoiceDTO.SLInvoiceBatchDTO.ModuleLedger = ModuleLedgerEnum.PL Then
                AddMessage("DetailLineValidatorException.NonRecoverableNotAllowed")
                Return False
            End If

            'The VAT value was not computed properly when calling a validator several times.
            'Note: This is a permanent fix for the VatAmount and LocalValue when moving from exclusive to inclusive mode and viseversa.
            If .LocalValue Is Nothing And .GrossValue IsNot Nothing Then

                ' Only runs when LocalValue is missing and GrossValue is set, so a LocalValue that
                ' is already present is never recalculated.
                If objectToValidate.SLInvoiceDTO.VATMethod = FinancialTransVATMethodEnum.Values Then
                    'if it is calculated from the value(Exclusive VAT) or no vat line 
                    .LocalValue = .GrossValue - .VATAmount
                Else
                    'else we calculate it from the Vat Amount and Percentage(Inclusive VAT)
                    Dim vatCodeAndPercentage As VATCodeDTO = VATCodeDAO.GetData(.VATCode)
                    ' An unknown VAT code leaves LocalValue and VATAmount as they were.
                    If vatCodeAndPercentage IsNot Nothing Then
                        ' The VAT is taken out of the gross, e.g. gross 120 at 20% gives
                        ' LocalValue 100 and VATAmount 20.
                        .LocalValue = (.GrossValue * 100) / (100 + vatCodeAndPercentage.Percentage)
                        .VATAmount = .GrossValue - .LocalValue
                    End If

                End If
                
            End If

            ' Unless PR_INSTAL is exactly "YES", any project and expense/revenue codes are
            ' cleared.
            If SageConfig.GetString("PR_INSTAL") <> "YES" Then

                .ProjectCode = Nothing
                .ExpRevCode = Nothing

            End If

        End With

        Return True
    End Function
End Class
End Namespace
