' Specialises the shared Excel metadata source for aged debtors. It relabels the account and
' amount captions for customers, names two display groups, and adds customer-specific detail
' fields. GetMetaData first takes the metadata the base builds, then adds to its field list.
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors
Imports Prilelia.IxleVo.Finance.Types.PL.Creditors

Public Class DebtorsExcelMetaDataSource
    Inherits BaseCreditorsDebtorsExcelMetaDataSource(Of AgedDebtorsDTO, AgedDebtorsBaseDTO)

    Public Overrides Property AccountCode As String = "Customer Code"
    Public Overrides Property AccountName As String = "Customer Name"
    Public Overrides Property PastAmount As String = "Future"
    Public Overrides Property LaterAmount As String = "Older"

    Public Sub New()
    End Sub

    Protected Overrides ReadOnly Property ReportShortDesc As String = "Aged Debtors"

    ''' <summary>
    ''' Both groups reuse the shared key constants. The SupplierDetails key is kept but shown as
    ''' Customer Details, so debtor fields filed under it appear there.
    ''' </summary>
    Protected Overrides Sub AddGroupHeadings(groupList As ExcelDisplayGroupList)
        groupList.Add(New ExcelDisplayGroup(GroupNames.ItemDetails, "Item Details"))
        groupList.Add(New ExcelDisplayGroup(GroupNames.SupplierDetails, "Customer Details"))
    End Sub

    Public Overrides Function GetMetaData() As ExcelBasicMetaData
        Dim metaData As ExcelBasicMetaData = MyBase.GetMetaData()
        Dim metaDataFields As ExcelBasicMetaDataList = metaData.MetaDataFields

        ' Each field is read from AgedDebtorsDTO through a lambda and marked as detail-level, with
        ' a group key and a caption. Only the order number goes under item details.
        metaDataFields.Add(Of AgedDebtorsDTO)(Function(x) x.CustomerRegion, HeadDetailInd.Detail, GroupNames.SupplierDetails, "Customer's region")
        metaDataFields.Add(Of AgedDebtorsDTO)(Function(x) x.CustomerTerritory, HeadDetailInd.Detail, GroupNames.SupplierDetails, "Customer's territory")
        metaDataFields.Add(Of AgedDebtorsDTO)(Function(x) x.AccountClass, HeadDetailInd.Detail, GroupNames.SupplierDetails, "Customer's class")
        metaDataFields.Add(Of AgedDebtorsDTO)(Function(x) x.CreditController, HeadDetailInd.Detail, GroupNames.SupplierDetails, "Customer's credit controller")
        metaDataFields.Add(Of AgedDebtorsDTO)(Function(x) x.CustomerOrderNo, HeadDetailInd.Detail, GroupNames.ItemDetails, "Customer Order No.")

        Return metaData
    End Function
End Class
