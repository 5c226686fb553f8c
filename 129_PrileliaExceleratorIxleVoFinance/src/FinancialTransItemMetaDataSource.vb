Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.IxleVo.Finance.Types.Financial

''' <summary>
''' The layout of a finance transaction sheet: an item (document) a row group under "ItemGroup"
''' with its analysis under "AnalysisGroup", and its detail lines under "DetailGroup" with theirs
''' under "DetailAnalysisGroup". A module's source changes the headings, columns and groups that
''' differ through the overridable parts; the key range is the detail's transaction value. A new
''' item number or account on a row starts a new item, as any other item range does.
''' </summary>
Public MustInherit Class FinancialTransItemMetaDataSource(Of TItem As FinancialTransItemDTO, TDetail As FinancialTransDetailDTO)
    Implements Types.Interfaces.IExcelMetaDataSource

    ''' <summary>
    ''' DateBrowse is read when GetMetaData runs and attached to both the Date and Effective Date
    ''' columns, so set it first.
    ''' </summary>
    Public Property DateBrowse As IBrowse

    ''' <summary>
    ''' This changes only the heading text of the item group. Fields still name the group by its
    ''' key, "ItemGroup".
    ''' </summary>
    Protected Overridable ReadOnly Property ItemGroupName As String
        Get
            Return "Item"
        End Get
    End Property

    ''' <summary>
    ''' The ExcelBasicMetaDataField constructor takes the heading before the group ("Item No.",
    ''' "ItemGroup"). The list's Add(Of T) takes the group before the heading. Keep that order in
    ''' mind when overriding these factories.
    ''' </summary>
    Protected Overridable Function CreateItemNoRange() As ExcelBasicMetaDataField
        Return New ExcelBasicMetaDataField(ExUtils.GetFullPropertyName(Of TItem)(Function(x) x.ItemNo), HeadDetailInd.Header, "Item No.", "ItemGroup", ExcelSpecialProperties.IsControlRange)
    End Function

    ''' <summary>
    ''' An override that renames this field does not move the key range. GetMetaData still sets
    ''' KeyRange to TDetail.TransactionValue on its own.
    ''' </summary>
    Protected Overridable Function CreateTransactionValue() As ExcelBasicMetaDataField
        Return New ExcelBasicMetaDataField(ExUtils.GetFullPropertyName(Of TDetail)(Function(x) x.TransactionValue), HeadDetailInd.Detail, "Transaction Value", "DetailGroup") With {.BlankRangeExists = True}
    End Function

    Protected Overridable Function CreateAccountRange() As ExcelBasicMetaDataField
        Return New ExcelBasicMetaDataField(ExUtils.GetFullPropertyName(Of TItem)(Function(x) x.Account), HeadDetailInd.Header, "Account", "ItemGroup", ExcelSpecialProperties.IsControlRange)
    End Function

    ''' <summary>
    ''' An override may replace the account column or add nothing at all. Whatever it adds lands
    ''' between the item number and the date.
    ''' </summary>
    Protected Overridable Sub AddAccountNumber(metaDataList As ExcelBasicMetaDataList)
        metaDataList.Add(CreateAccountRange())
    End Sub

    ''' <summary>
    ''' All three line analysis codes sit in DetailAnalysisGroup, whose parent is DetailGroup. The
    ''' group must exist in AddGroupHeadings.
    ''' </summary>
    Protected Overridable Sub AddDetailAnalysis(metaDataList As ExcelBasicMetaDataList)
        metaDataList.Add(Of TDetail)(Function(x) x.AnalysisCodes.Code1, HeadDetailInd.Detail, "DetailAnalysisGroup", "Line Analysis 1")
        metaDataList.Add(Of TDetail)(Function(x) x.AnalysisCodes.Code2, HeadDetailInd.Detail, "DetailAnalysisGroup", "Line Analysis 2")
        metaDataList.Add(Of TDetail)(Function(x) x.AnalysisCodes.Code3, HeadDetailInd.Detail, "DetailAnalysisGroup", "Line Analysis 3")
    End Sub

    ''' <summary>
    ''' The user's item total lands after VAT Register and before the item analysis columns.
    ''' </summary>
    Protected Overridable Sub AddUserTotal(metaDataList As ExcelBasicMetaDataList)
        metaDataList.Add(Of TItem)(Function(x) x.UserItemTotal, HeadDetailInd.Header, "ItemGroup", "Total")
    End Sub

    Protected Overridable Sub AddCurrNonRecoverableVAT(metaDataList As ExcelBasicMetaDataList)
        metaDataList.Add(Of TDetail)(Function(x) x.CurrNonRecoverableVat, HeadDetailInd.Detail, "DetailGroup", "Non-recoverable VAT")
    End Sub

    ''' <summary>
    ''' The analysis groups point at "ItemGroup" and "DetailGroup" as parents. An override must keep
    ''' those four keys, because the fields refer to them by name.
    ''' </summary>
    Protected Overridable Sub AddGroupHeadings(groupList As ExcelDisplayGroupList)
        groupList.Add(New ExcelDisplayGroup("ItemGroup", ItemGroupName))
        groupList.Add(New ExcelDisplayGroup("AnalysisGroup", "Analysis", "ItemGroup"))
        groupList.Add(New ExcelDisplayGroup("DetailGroup", "Detail"))
        groupList.Add(New ExcelDisplayGroup("DetailAnalysisGroup", "Detail Analysis", "DetailGroup"))
    End Sub

    ''' <summary>
    ''' Headings are set up first. Each overridable hook is then called at a fixed point among the
    ''' fields, so an override only changes what appears at that point.
    ''' </summary>
    Public Overridable Function GetMetaData() As ExcelBasicMetaData Implements Types.Interfaces.IExcelMetaDataSource.GetMetaData
        Dim metaData As New ExcelBasicMetaData()
        AddGroupHeadings(metaData.GroupHeadingsList)
        Dim list = metaData.MetaDataFields
        list.Add(CreateItemNoRange())
        AddAccountNumber(list)
        list.Add(Of TItem)(Function(x) x.Dated, HeadDetailInd.Header, "ItemGroup", "Date").BrowseObject = DateBrowse
        list.Add(Of TItem)(Function(x) x.EffectiveDate, HeadDetailInd.Header, "ItemGroup", "Effective Date").BrowseObject = DateBrowse
        list.Add(Of TItem)(Function(x) x.TransPeriod, HeadDetailInd.Header, "ItemGroup", "Period")
        list.Add(Of TItem)(Function(x) x.TransYear, HeadDetailInd.Header, "ItemGroup", "Year")
        list.Add(Of TItem)(Function(x) x.VatRegister, HeadDetailInd.Header, "ItemGroup", "VAT Register")
        AddUserTotal(list)
        list.Add(Of TItem)(Function(x) x.AnalysisCodes.Code1, HeadDetailInd.Header, "AnalysisGroup", "Analysis 1")
        list.Add(Of TItem)(Function(x) x.AnalysisCodes.Code2, HeadDetailInd.Header, "AnalysisGroup", "Analysis 2")
        list.Add(Of TItem)(Function(x) x.AnalysisCodes.Code3, HeadDetailInd.Header, "AnalysisGroup", "Analysis 3")
        list.Add(Of TDetail)(Function(x) x.NominalCode, HeadDetailInd.Detail, "DetailGroup", "Nominal Code")
        list.Add(CreateTransactionValue())
        list.Add(Of TDetail)(Function(x) x.Description, HeadDetailInd.Detail, "DetailGroup", "Description")
        list.Add(Of TDetail)(Function(x) x.VATCode, HeadDetailInd.Detail, "DetailGroup", "VAT Code")
        list.Add(Of TDetail)(Function(x) x.VatAmount, HeadDetailInd.Detail, "DetailGroup", "VAT Amount")
        list.Add(Of TDetail)(Function(x) x.GoodsVATIndicator, HeadDetailInd.Detail, "DetailGroup", "G/V Ind.")
        AddCurrNonRecoverableVAT(list)
        list.Add(Of TDetail)(Function(x) x.ProjectCode, HeadDetailInd.Detail, "DetailGroup", "Project Code")
        list.Add(Of TDetail)(Function(x) x.ExpRevCode, HeadDetailInd.Detail, "DetailGroup", "Exp/Rev Code")
        AddDetailAnalysis(list)
        ' The key range is set after every field is added and is independent of
        ' CreateTransactionValue.
        metaData.KeyRange = ExUtils.GetFullPropertyName(Of TDetail)(Function(x) x.TransactionValue)
        Return metaData
    End Function

End Class

''' <summary>
''' The layout of a finance batch sheet (cash book, ledger invoices): the batch's number above
''' the items' layout; the module's source adds the batch group's heading and each item's name and address.
''' </summary>
Public MustInherit Class FinancialTransMetaDataSource(Of TBatch As FinancialBatchDTO, TItem As FinancialTransItemDTO, TDetail As FinancialTransDetailDTO)
    Inherits FinancialTransItemMetaDataSource(Of TItem, TDetail)

    ''' <summary>
    ''' The base layout is built first. The batch number is then appended after the last detail
    ''' analysis field.
    ''' </summary>
    Public Overrides Function GetMetaData() As ExcelBasicMetaData
        Dim metaData = MyBase.GetMetaData()
        With metaData.MetaDataFields
            ' The field names "BatchGroup" as its group. That group is not among the four that
            ' AddGroupHeadings adds.
            .Add(Of TBatch)(Function(x) x.BatchNo, HeadDetailInd.Header, "BatchGroup", "Batch No.")
        End With
        Return metaData
    End Function

End Class
