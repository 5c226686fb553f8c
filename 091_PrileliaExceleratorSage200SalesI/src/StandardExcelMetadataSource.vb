' Builds the Excel field metadata for sales invoices by taking the shared ledger metadata and
' adjusting it. GetMetaData links the customer-related fields to a customer browse, relabels the
' revenue rate, adds a Sage Company field, then appends custom fields. The custom fields are read
' from the combined metadata after a connection is opened, so ConnectionProvider, MetaDataSource
' and CustomFieldsLoader must be set before GetMetaData runs.
Option Strict On
Option Explicit On

Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.SalesInvoice
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Excelerator.Sage200.Shared.Core
Imports Prilelia.API.WPF
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.Sage200.Types.MetaData.Interfaces
Imports Prilelia.Sage200.Types
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Excelerator.Sage200.SalesInvoice.Browses

Namespace Prilelia.Excelerator.Sage200.SalesInvoice
    Public Class StandardExcelMetadataSource
        Inherits LedgerExcelMetadataSource(Of SalesInvoiceDTO, SalesInvoiceDetailDTO)
        Implements IExcelMetaDataSource

        Public Property MetaDataSource As IMetaDataSource

        Public Property ConnectionProvider As IConnectionProvider

        Public Property CustomFieldsLoader As ICustomFieldsLoader

        Public Function GetMetaData() As MetaData.ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData

            Dim basicMetaData = MyBase.LedgerGetMetaData()

            Dim metaDataFields = basicMetaData.MetaDataFields

            'overriding type to allow for this for other extraction apps
            metaDataFields.Item(Of SalesInvoiceDTO)(Function(x) x.AccountReference).BrowseObject = CreateCustomerBrowse()
            metaDataFields.Item(Of SalesInvoiceDTO)(Function(x) x.Name).BrowseObject = CreateCustomerBrowse()
            metaDataFields.Item(Of SalesInvoiceDTO)(Function(x) x.ShortName).BrowseObject = CreateCustomerBrowse()
            ' PostCode is not in the ledger list, so it is added here as a detail field under
            ' TradingHeader before its browse is set.
            metaDataFields.Add(Of SalesInvoiceDTO)(Function(x) x.PostCode, HeadDetailInd.Detail, TradingHeader).BrowseObject = CreateCustomerBrowse()

            metaDataFields.Item(Of SalesInvoiceDetailDTO)(Function(x) x.ProjectAccountingDTO.UnitCost).RangeHeading = "Revenue Rate"

            ' This is a header field on SalesInvoiceBaseDTO with no group, and it looks up the
            ' sage_company browse column.
            Dim sageCoLink = basicMetaData.MetaDataFields.Add(Of SalesInvoiceBaseDTO)(Function(x) x.Company, HeadDetailInd.Header, Nothing, "Sage Company")
            sageCoLink.BrowseColumn = "sage_company"
            sageCoLink.AddDownloadOnly = False

            CombinedMetaData(basicMetaData)

            Return basicMetaData

        End Function

        Private Sub CombinedMetaData(excelBasicMetaData As ExcelBasicMetaData)
            ConnectionProvider.OpenConnection()
            ' Only a CombinedMetaDataDefinition carries custom fields. Any other result makes
            ' TryCast yield Nothing, and then no custom fields are added.
            Dim combinedMeta = TryCast(MetaDataSource.GetMetaData, CombinedMetaDataDefinition)

            If combinedMeta IsNot Nothing Then
                CustomFieldsLoader.CustomFields = combinedMeta.CustomFields
                If CustomFieldsLoader.CustomFields IsNot Nothing Then

                    If CustomFieldsLoader.CustomFields.Count > 0 Then

                        ' The group is added only when at least one custom field exists, so an
                        ' empty list leaves no empty Custom Fields group.
                        excelBasicMetaData.GroupHeadingsList.Add(New ExcelDisplayGroup("CustomFields", "Custom Fields"))

                        For Each customfd In CustomFieldsLoader.CustomFields

                            ' The key joins the DTO type and the field name with a dot, so type T
                            ' and name N give "T.N".
                            Dim customfield As New ExcelBasicMetaDataField(customfd.DTOType & "." & customfd.Name,
                                            GetHeaderDetail(customfd.PartOf), customfd.Description, "CustomFields")
                            ' The heading falls back to the name when the description is Nothing
                            ' or empty.
                            customfield.RangeHeading = If(String.IsNullOrEmpty(customfd.Description), customfd.Name, customfd.Description)

                            excelBasicMetaData.MetaDataFields.Add(customfield)

                        Next

                    End If

                End If

            End If
        End Sub

        ''' <summary>
        ''' Any PartOf value other than the three listed maps to NoHeaderDetail.
        ''' </summary>
        Private Function GetHeaderDetail(value As PartOf) As HeadDetailInd

            Select Case value
                Case PartOf.ePartDetailOnly
                    Return HeadDetailInd.Detail
                Case PartOf.ePartHeaderOnly
                    Return HeadDetailInd.Header
                Case PartOf.ePartOfBoth
                    Return HeadDetailInd.HeaderDetail
                Case Else
                    Return HeadDetailInd.NoHeaderDetail
            End Select

        End Function

    End Class
End Namespace
