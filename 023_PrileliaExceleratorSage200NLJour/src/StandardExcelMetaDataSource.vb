' Builds the Excel field layout for nominal ledger journals, with header fields from NLJournalDTO,
' line fields from NLJournalDetailDTO and the company from NLJournalBaseDTO. Callers assign the
' browse properties first, because GetMetaData reads them while adding fields. The build switches
' collection-wide defaults between Add calls, then links fields to the names in RangeNames, and
' finally settles the download-only flags and the key range. Each call returns a new metadata
' object.
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Interfaces
Imports System.Runtime.InteropServices
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.NominalLedger
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Finance.Types.BrowseMetadata

Namespace Prilelia.Excelerator.Sage200.NLJournals
Partial Public Class StandardExcelMetaDataSource : Implements IExcelMetaDataSource
#Region "Properties"

#Region "Browses"
   ''' <summary>
   ''' GetMetaData reads these lookups when it builds fields, so replacing one afterwards does not
   ''' change metadata already returned.
   ''' </summary>
   Public Property TaxCodesBrowse As IBrowse Implements IExcelMetaDataSource.TaxCodesBrowse
   Public Property DepartmentsBrowse As IBrowse Implements IExcelMetaDataSource.DepartmentsBrowse
   Public Property CostCentresBrowse As IBrowse Implements IExcelMetaDataSource.CostCentresBrowse
   Public Property DateBrowse As IBrowse Implements IExcelMetaDataSource.DateBrowse
   Public Property TransactionAnalysisesBrowse As IBrowse Implements IExcelMetaDataSource.TransactionAnalysisesBrowse
   Public Property TaxTypesBrowse As IBrowse Implements IExcelMetaDataSource.TaxTypesBrowse
   Public Property JournalTypesBrowse As IBrowse Implements IExcelMetaDataSource.JournalTypesBrowse
   Public Property PostingOptionsBrowse As IBrowse Implements IExcelMetaDataSource.PostingOptionsBrowse
#End Region

#End Region

   Public Function GetMetaData() As ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData

      Dim ExcelBasicMetaData = New ExcelBasicMetaData
      With ExcelBasicMetaData.GroupHeadingsList
         ' Clear drops any headings the new object starts with, so only the two groups below
         ' exist, and the fields refer to them by GroupNames.
         .Clear()
         .Add(New ExcelDisplayGroup(GroupNames.JournalHeader, "Journal"))
         .Add(New ExcelDisplayGroup(GroupNames.JournalDetails, "Journal details"))
      End With

      With ExcelBasicMetaData.MetaDataFields
         ' Reference is added before the defaults below are set, so it does not receive the
         ' Required and CanBeHeader values given to the fields after it.
         .Add(Of NLJournalDTO)(Function(x) x.Reference, HeadDetailInd.Header, GroupNames.JournalHeader)
         .DefaultAddDownloadOnly = False
         .DefaultCanBeHeader = True
         ' Narrative through NoOfRecurrences are added while these defaults hold, so each of them
         ' is Required and may be a header.
         .DefaultSpecialProperties = ExcelSpecialProperties.Required
         ' The header Narrative is labelled Title and given Title as its description.
         .Add(Of NLJournalDTO)(Function(x) x.Narrative, HeadDetailInd.Header, GroupNames.JournalHeader, "Title").Description = "Title"

         .Add(Of NLJournalDTO)(Function(x) x.JournalType, HeadDetailInd.Header, GroupNames.JournalHeader).BrowseObject = JournalTypesBrowse
         ' JournalDate, ReversingDate, PostedDate and later RecurringDates all share the one
         ' DateBrowse instance.
         .Add(Of NLJournalDTO)(Function(x) x.JournalDate, HeadDetailInd.Header, GroupNames.JournalHeader).BrowseObject = DateBrowse
         .Add(Of NLJournalDTO)(Function(x) x.ReversingDate, HeadDetailInd.Header, GroupNames.JournalHeader).BrowseObject = DateBrowse
         .Add(Of NLJournalDTO)(Function(x) x.PostedDate, HeadDetailInd.Header, GroupNames.JournalHeader).BrowseObject = DateBrowse
         .Add(Of NLJournalDTO)(Function(x) x.PostingOptions, HeadDetailInd.Header, GroupNames.JournalHeader).BrowseObject = PostingOptionsBrowse
         .Add(Of NLJournalDTO)(Function(x) x.NoOfRecurrences, HeadDetailInd.Header, GroupNames.JournalHeader)
         ' Resetting the defaults before RecurringDates leaves it not Required and with
         ' CanBeHeader off, though it still sits in the header group.
         .DefaultCanBeHeader = False
         .DefaultSpecialProperties = ExcelSpecialProperties.None


         .Add(Of NLJournalDTO)(Function(x) x.RecurringDates, HeadDetailInd.Header, GroupNames.JournalHeader).BrowseObject = DateBrowse

         ' The account reference sets Required itself because the defaults were just reset to
         ' None, and it becomes the key range at the end of this method.
         With .Add(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.AccountReference, HeadDetailInd.Detail, GroupNames.JournalDetails)
            .SpecialProperties = ExcelSpecialProperties.Required
            ' The nominal account browse is created on each GetMetaData call rather than taken
            ' from a property like the other lookups.
            .BrowseObject = CreateNominalAccountsBrowse()
            .BlankRangeExists = True
         End With
         .Add(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.CostCentre, HeadDetailInd.Detail, GroupNames.JournalDetails).BrowseObject = CostCentresBrowse
         .Add(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.Department, HeadDetailInd.Detail, GroupNames.JournalDetails).BrowseObject = DepartmentsBrowse
         ' Account type and account name are marked ReadOnly, unlike the account, cost centre and
         ' department fields before them.
         .Add(Of NLJournalDetailDTO)(Function(x) x.AccountType, HeadDetailInd.Detail, GroupNames.JournalDetails).SpecialProperties = ExcelSpecialProperties.ReadOnly
         .Add(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.Name, HeadDetailInd.Detail, GroupNames.JournalDetails).SpecialProperties = ExcelSpecialProperties.ReadOnly
         .Add(Of NLJournalDetailDTO)(Function(x) x.Narrative, HeadDetailInd.Detail, GroupNames.JournalDetails)
         .Add(Of NLJournalDetailDTO)(Function(x) x.TaxTypeDescription, HeadDetailInd.Detail, GroupNames.JournalDetails).BrowseObject = TaxTypesBrowse
         .Add(Of NLJournalDetailDTO)(Function(x) x.TaxCodeDescription, HeadDetailInd.Detail, GroupNames.JournalDetails).BrowseObject = TaxCodesBrowse
         .Add(Of NLJournalDetailDTO)(Function(x) x.TaxRate, HeadDetailInd.Detail, GroupNames.JournalDetails)
         ' TaxCodeShort and TaxCodeDescription both use TaxCodesBrowse, so either column offers
         ' the same tax code list.
         .Add(Of NLJournalDetailDTO)(Function(x) x.TaxCodeShort, HeadDetailInd.Detail, GroupNames.JournalDetails).BrowseObject = TaxCodesBrowse
         .Add(Of NLJournalDetailDTO)(Function(x) x.TransactionAnalysisCode, HeadDetailInd.Detail, GroupNames.JournalDetails).BrowseObject = TransactionAnalysisesBrowse
         .Add(Of NLJournalDetailDTO)(Function(x) x.DebitAmount, HeadDetailInd.Detail, GroupNames.JournalDetails).DecimalPlaces = 2
         .Add(Of NLJournalDetailDTO)(Function(x) x.CreditAmount, HeadDetailInd.Detail, GroupNames.JournalDetails).DecimalPlaces = 2

         ' Item finds a field added above, so these lines must stay after the Add calls;
         ' RecurringDates, TaxRate, TaxCodeShort and Company get no previous range name.
         .Item(Of NLJournalDTO)(Function(x) x.Narrative).PreviousVersionRangeName = RangeNames.BatchTitle
         .Item(Of NLJournalDTO)(Function(x) x.Reference).PreviousVersionRangeName = RangeNames.JournalNumber
         .Item(Of NLJournalDTO)(Function(x) x.JournalType).PreviousVersionRangeName = RangeNames.Journalholdpost
         .Item(Of NLJournalDTO)(Function(x) x.JournalDate).PreviousVersionRangeName = RangeNames.BatchDate
         .Item(Of NLJournalDTO)(Function(x) x.ReversingDate).PreviousVersionRangeName = RangeNames.ReversingDate
         .Item(Of NLJournalDTO)(Function(x) x.PostedDate).PreviousVersionRangeName = RangeNames.PostedDate
         .Item(Of NLJournalDTO)(Function(x) x.PostingOptions).PreviousVersionRangeName = RangeNames.Postingoptions
         .Item(Of NLJournalDTO)(Function(x) x.NoOfRecurrences).PreviousVersionRangeName = RangeNames.NumberOfRecurrences

         .Item(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.AccountReference).PreviousVersionRangeName = RangeNames.AccountNumber
         .Item(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.CostCentre).PreviousVersionRangeName = RangeNames.CostCentre
         .Item(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.Department).PreviousVersionRangeName = RangeNames.Department
         .Item(Of NLJournalDetailDTO)(Function(x) x.AccountType).PreviousVersionRangeName = RangeNames.AccountType
         .Item(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.Name).PreviousVersionRangeName = RangeNames.AccountName
         .Item(Of NLJournalDetailDTO)(Function(x) x.Narrative).PreviousVersionRangeName = RangeNames.Narrative
         .Item(Of NLJournalDetailDTO)(Function(x) x.TaxTypeDescription).PreviousVersionRangeName = RangeNames.TaxTypeDesc
         .Item(Of NLJournalDetailDTO)(Function(x) x.TaxCodeDescription).PreviousVersionRangeName = RangeNames.TaxCodeDesc
         .Item(Of NLJournalDetailDTO)(Function(x) x.TransactionAnalysisCode).PreviousVersionRangeName = RangeNames.TransAnalysis
         .Item(Of NLJournalDetailDTO)(Function(x) x.DebitAmount).PreviousVersionRangeName = RangeNames.Debit
         .Item(Of NLJournalDetailDTO)(Function(x) x.CreditAmount).PreviousVersionRangeName = RangeNames.Credit
         ' Debit and credit are flagged BlankRangeExists, like the account reference.
         .Item(Of NLJournalDetailDTO)(Function(x) x.DebitAmount).BlankRangeExists = True
         .Item(Of NLJournalDetailDTO)(Function(x) x.CreditAmount).BlankRangeExists = True

         .Item(Of NLJournalDetailDTO)(Function(x) x.DebitAmount)
         .Item(Of NLJournalDetailDTO)(Function(x) x.CreditAmount)

         ' Company gets no head or detail indicator and no group, is labelled Sage Company and is
         ' tied to the sage_company browse column.
         With .Add(Of NLJournalBaseDTO)(Function(x) x.Company, HeadDetailInd.None, , "Sage Company")
            .BrowseColumn = "sage_company"
            .AddDownloadOnly = False
         End With
      End With

      ' This loop overrides every AddDownloadOnly value set above, so it must run before debit and
      ' credit are switched back to download-only.
      For Each metaDataField As ExcelBasicMetaDataField In ExcelBasicMetaData.MetaDataFields
         metaDataField.AddDownloadOnly = False
      Next

      'First "disconnect" the Debit / Credit fields so not uploaded directly
      ExcelBasicMetaData.MetaDataFields.Item(Of NLJournalDetailDTO)(Function(x) x.DebitAmount).AddDownloadOnly = True
      ExcelBasicMetaData.MetaDataFields.Item(Of NLJournalDetailDTO)(Function(x) x.CreditAmount).AddDownloadOnly = True
      ' Set because the two amount fields are download-only.
      ExcelBasicMetaData.HasDownloadOnlyRanges = True

      ' KeyRange is the full property path of the line account reference, the field marked
      ' Required and BlankRangeExists above.
      ExcelBasicMetaData.KeyRange = GetFullPropertyName(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.AccountReference)
      Return ExcelBasicMetaData
   End Function

   Public Property BrowseServicesServer As IBrowseServicesServer Implements IExcelMetaDataSource.BrowseServicesServer
   Public Property BrowseMetadataProvider As IBrowseMetadataProvider Implements IExcelMetaDataSource.BrowseMetadataProvider
   Public Property BrowseSettingsService As ISettingsService Implements IExcelMetaDataSource.BrowseSettingsService
End Class

End Namespace
