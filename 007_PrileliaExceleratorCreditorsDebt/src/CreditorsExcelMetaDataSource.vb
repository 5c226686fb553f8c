' Specialises the shared creditors/debtors Excel metadata source for aged creditors by supplying
' supplier-oriented column captions and the report description to the inherited base.
Imports Prilelia.IxleVo.Finance.Types.PL.Creditors
Imports Prilelia.Excelerator.MetaData

Public Class CreditorsExcelMetaDataSource
    Inherits BaseCreditorsDebtorsExcelMetaDataSource(Of AgedCreditorsDTO, AgedCreditorsBaseDTO)

    Public Overrides Property AccountCode As String = "Supplier Code"
    Public Overrides Property AccountName As String = "Supplier Name"
    ''' <summary>
    ''' The debtors source fills these same two properties with Future and Older instead.
    ''' </summary>
    Public Overrides Property PastAmount As String = "Past"
    Public Overrides Property LaterAmount As String = "Later"

    Protected Overrides ReadOnly Property ReportShortDesc As String = "Aged Creditors"

End Class
