Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors

''' <summary>
''' The ranges of an aged report sheet: the report's date and period dates once at the top, then
''' a row per outstanding item of the accounts, aged into the four periods. The captions of the
''' account and of the amounts before and after the periods are the ledger's own.
''' </summary>
Public MustInherit Class BaseCreditorsDebtorsExcelMetaDataSource(Of TDTO As BaseCreditorsDebtorsDTO, TBaseDTO As IAgedHeaderBase)
    Implements IExcelMetaDataSource

    ''' <summary>
    ''' This is the group key of the five header fields. GetMetaData adds its heading first, with
    ''' ReportShortDesc as the text, so it comes before the groups that AddGroupHeadings adds.
    ''' </summary>
    Public Const ReportDetails As String = "ReportDetails"

    ''' <summary>
    ''' These are passed as the caption argument of the AccountCode and Name detail fields. A
    ''' ledger's subclass sets them to its own wording.
    ''' </summary>
    Public Overridable Property AccountCode As String
    Public Overridable Property AccountName As String
    ''' <summary>
    ''' These caption the PastOrFutureAmount and LaterOrOlderAmount columns, which sit either side
    ''' of the four aged period amounts.
    ''' </summary>
    Public Overridable Property PastAmount As String
    Public Overridable Property LaterAmount As String

    ''' <summary>
    ''' This becomes the heading text of the ReportDetails group.
    ''' </summary>
    Protected MustOverride ReadOnly Property ReportShortDesc As String

    ''' <summary>
    ''' By default this adds the item and supplier groups, which the detail fields below are filed
    ''' under. An override that drops one of them still has fields pointing at that group name.
    ''' </summary>
    Protected Overridable Sub AddGroupHeadings(groupList As ExcelDisplayGroupList)
        groupList.Add(New ExcelDisplayGroup(GroupNames.ItemDetails, "Item Details"))
        groupList.Add(New ExcelDisplayGroup(GroupNames.SupplierDetails, "Supplier Details"))
    End Sub

    ''' <summary>
    ''' Builds the layout in three steps. First the ReportDetails heading and then the subclass's
    ''' groups. Next the five header fields, taken from TBaseDTO. Last the detail fields, taken from
    ''' TDTO: the supplier fields, then the item fields, in the order of the Add calls.
    ''' </summary>
    Public Overridable Function GetMetaData() As ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData
        Dim metaData As New ExcelBasicMetaData()
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup(ReportDetails, ReportShortDesc))
        AddGroupHeadings(metaData.GroupHeadingsList)

        With metaData.MetaDataFields
            ' These are Header fields, so they are read once from the report object rather than
            ' from each item. The period dates are the ones whose captions line up with the
            ' "Period 1" to "Period 4" amount columns.
            .Add(Of TBaseDTO)(Function(x) x.RetrospectiveDate, HeadDetailInd.Header, ReportDetails, "As of date")
            .Add(Of TBaseDTO)(Function(x) x.PeriodDate1, HeadDetailInd.Header, ReportDetails, "Period 1 date")
            .Add(Of TBaseDTO)(Function(x) x.PeriodDate2, HeadDetailInd.Header, ReportDetails, "Period 2 date")
            .Add(Of TBaseDTO)(Function(x) x.PeriodDate3, HeadDetailInd.Header, ReportDetails, "Period 3 date")
            .Add(Of TBaseDTO)(Function(x) x.PeriodDate4, HeadDetailInd.Header, ReportDetails, "Period 4 date")

            ' Only the account code and name take the ledger's overridable captions. The other
            ' supplier fields are added without a caption argument.
            .Add(Of TDTO)(Function(x) x.AccountCode, HeadDetailInd.Detail, GroupNames.SupplierDetails, AccountCode)
            .Add(Of TDTO)(Function(x) x.Name, HeadDetailInd.Detail, GroupNames.SupplierDetails, AccountName)
            .Add(Of TDTO)(Function(x) x.PaymentTerms, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.Category, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.AlphaCode, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.AddressLine1, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.AddressLine2, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.AddressLine3, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.AddressLine4, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.Telephone, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.DisputeCode, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.DisputeNotes, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.Analysis1, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.Analysis2, HeadDetailInd.Detail, GroupNames.SupplierDetails)
            .Add(Of TDTO)(Function(x) x.Analysis3, HeadDetailInd.Detail, GroupNames.SupplierDetails)

            ' The item fields describe each outstanding item. Its amounts are then split into a
            ' before amount, four aged periods and an after amount.
            .Add(Of TDTO)(Function(x) x.ItemNumber, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.ItemType, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.Reference, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.EffectiveDate, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.DueDate, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.AgedDate, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.Period, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.Year, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.PeriodNumber, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.Amount, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.VATAmount, HeadDetailInd.Detail, GroupNames.ItemDetails)
            .Add(Of TDTO)(Function(x) x.UnallocatedAmount, HeadDetailInd.Detail, GroupNames.ItemDetails)
            ' The before amount's caption is PastAmount. If a subclass leaves the property unset,
            ' the caption passed here is Nothing.
            .Add(Of TDTO)(Function(x) x.PastOrFutureAmount, HeadDetailInd.Detail, GroupNames.ItemDetails, PastAmount)
            .Add(Of TDTO)(Function(x) x.AgedPeriodedAmount1, HeadDetailInd.Detail, GroupNames.ItemDetails, "Period 1")
            .Add(Of TDTO)(Function(x) x.AgedPeriodedAmount2, HeadDetailInd.Detail, GroupNames.ItemDetails, "Period 2")
            .Add(Of TDTO)(Function(x) x.AgedPeriodedAmount3, HeadDetailInd.Detail, GroupNames.ItemDetails, "Period 3")
            .Add(Of TDTO)(Function(x) x.AgedPeriodedAmount4, HeadDetailInd.Detail, GroupNames.ItemDetails, "Period 4")
            ' The after amount's caption is LaterAmount, the counterpart of PastAmount at the
            ' other end of the periods.
            .Add(Of TDTO)(Function(x) x.LaterOrOlderAmount, HeadDetailInd.Detail, GroupNames.ItemDetails, LaterAmount)
        End With
        ' The key range is the full property name of TDTO.AccountCode. The account code column is
        ' therefore the sheet's key, on every row.
        metaData.KeyRange = ExUtils.GetFullPropertyName(Of TDTO)(Function(x) x.AccountCode)
        Return metaData
    End Function
End Class
