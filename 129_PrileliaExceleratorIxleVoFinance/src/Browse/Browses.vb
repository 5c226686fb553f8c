' Browse classes that load lookup lists of codes and accounts through an IFinanceBrowseAPI, filter
' them against the typed text, and write the chosen record back into the spreadsheet. Each class
' supplies three overrides. GetData fetches the candidate items. FilterRecord keeps the items
' whose code contains the trimmed input. CopyResult or CopyResults puts fields of the chosen
' record into the TDetail row at the given index. GetData calls its API unguarded, so
' FinanceBrowseAPI must be assigned before then or a NullReferenceException follows.
Imports Prilelia.API.Types
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.Wpf
Imports System.Windows.Forms
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.My.Resources
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.JobCosting


Imports Prilelia.Excelerator.IxleVo.Browse.Finance
Imports Prilelia.Excelerator.IxleVo.Browse.JC
Imports Prilelia.Excelerator.IxleVo.Browse.PL
Imports Prilelia.Excelerator.IxleVo.Browse.PR
Imports Prilelia.Excelerator.IxleVo.Browse.GL
Imports Prilelia.IxleVo.Finance.Types.PR


Namespace Browse

    ''' <summary>
    ''' Expenses and revenues browse
    ''' </summary>
    Public Class ExpensesRevenues(Of TDetail As FinancialTransDetailDTO)
        Inherits ExpensesRevenuesBase


        ''' <summary>
        ''' Assigned by the caller after construction; GetData relies on it being set.
        ''' </summary>
        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As PRExpRevDTO)

            ' The lambda only selects the ExpRevCode column of TDetail; the code from the chosen
            ' record becomes its value on row useIndex.
            SpreadsheetIOAPI.PutValue(Of TDetail)(useIndex, Function(x) x.ExpRevCode, resultSet.Code)

        End Sub

        Protected Overrides Function GetData() As List(Of IItemSource)

            ' Both lists come from the same API call, told apart only by the "E" or "R" argument.
            ExpensesItemSource.Items = FinanceBrowseAPI.GetExpRevCodes("E")
            RevenuesItemSource.Items = FinanceBrowseAPI.GetExpRevCodes("R")

            ' The returned order puts the expenses source first and the revenues source second.
            Return New List(Of IItemSource) From {ExpensesItemSource, RevenuesItemSource}

        End Function

        Protected Overrides Function FilterRecord(value As String,
                                                  checkValueInItems As System.Collections.Generic.IList(Of PRExpRevDTO)) As IList

            ' Contains is case-sensitive and only the input is trimmed, so " 12 " matches code
            ' "A123". Input that is empty after trimming matches every item. A record with a null
            ' Code throws.
            Return checkValueInItems.Where(Function(x) x.Code.Contains(value.Trim())).ToList()


        End Function

    End Class

    ''' <summary>
    ''' Job expense browse
    ''' </summary>
    Public Class JCExpenseCode(Of TDetail As InvoiceDetailBaseDTO)
        Inherits JobExpenseCode

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of JobCostingDTO)
            ' The API call's result is returned unchanged; no filtering or sorting happens here.
            Return FinanceBrowseAPI.GetJobExpenseCodes()
        End Function

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As JobCostingDTO)
            SpreadsheetIOAPI.PutValue(Of TDetail)(lineIndex, Function(x) x.ExpenseCode, resultSet.ExpenseCode)
        End Sub

        Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As IList(Of JobCostingDTO)) As IList
            ' This uses the same trimmed, case-sensitive substring test as the other browses,
            ' applied to ExpenseCode.
            Return checkValueInItems.Where(Function(x) x.ExpenseCode.Contains(value.Trim())).ToList()
        End Function

    End Class

    ''' <summary>
    ''' Job codes browse
    ''' </summary>
    Public Class JobCodes(Of TDetail As InvoiceDetailBaseDTO)
        Inherits JobCodeBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of JobCostingDTO)
            Return FinanceBrowseAPI.GetJobCodes()
        End Function

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As JobCostingDTO)

            ' Only the JobCode column is written; other fields of the chosen record are ignored.
            SpreadsheetIOAPI.PutValue(Of TDetail)(lineIndex, Function(x) x.JobCode, resultSet.JobCode)

        End Sub

        Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As IList(Of JobCostingDTO)) As IList

            Return checkValueInItems.Where(Function(x) x.JobCode.Contains(value.Trim())).ToList()

        End Function
    End Class


    ''' <summary>
    ''' Nominal codes browse
    ''' </summary>
    Public Class NominalCodes(Of TDetail As FinancialTransDetailDTO)
        Inherits NominalCodesBase

        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As PostingCodeDownloadDTO)
            ' A posting-code record fills two columns, the code and its description.
            SpreadsheetIOAPI.PutValue(Of TDetail)(useIndex, Function(x) x.NominalCode, resultSet.Code)
            ' Mid cuts the description to the column's DataLength from the Excel metadata. With
            ' DataLength 30, a 45-character description keeps its first 30 characters; a shorter
            ' one is kept whole.
            SpreadsheetIOAPI.PutValue(Of TDetail)(useIndex, Function(x) x.Description, Mid([resultSet].Description, 1, ExcelMetaData().Item(Of TDetail)(Function(x) x.Description).DataLength))
        End Sub

        ''' <summary>
        ''' A short-code record writes only the NominalCode column, leaving Description as it was.
        ''' </summary>
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As NLShortCodeDTO)

            SpreadsheetIOAPI.PutValue(Of TDetail)(useIndex, Function(x) x.NominalCode, resultSet.ShortCode)

        End Sub

        Protected Overrides Function GetData() As List(Of IItemSource)

            NlitemSource.Items = FinanceBrowseAPI.GetNominalCodes()
            ' Short codes form a second item source, listed after the nominal codes.
            ShortcodeItemSource.Items = FinanceBrowseAPI.GetShortCodes()
            Return New List(Of IItemSource) From {NlitemSource, ShortcodeItemSource}

        End Function

        Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As IList(Of NLShortCodeDTO)) As IList

            ' Short codes are matched as-is, with no hyphen stripping, unlike the posting-code
            ' overload below.
            Return checkValueInItems.Where(Function(x) x.ShortCode.Contains(value.Trim())).ToList()

        End Function

        Protected Overrides Function FilterRecord(
            value As String, checkValueInItems As IList(Of PostingCodeDownloadDTO)) As IList

            ' Hyphens are removed from both the code and the input before matching, so code
            ' "4000-10" matches input "400010" or "00-1".
            Return checkValueInItems.Where(Function(x) x.Code.Replace("-", String.Empty).Contains(value.Replace("-", String.Empty).Trim())).ToList()

        End Function

    End Class

    Public Class PLAnalysisCodes
        Inherits AnalysisCodes

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Function GetData() As IList(Of CECenacodeDTO)
            ' SetAnalysisCode runs before AnalysisCodeType is read and passed to the API.
            ' FinanceBrowseAPI is not declared in this class, so it comes from the base.
            SetAnalysisCode()

            Return FinanceBrowseAPI.GetSupplierAnalysisCodes(AnalysisCodeType)
        End Function
    End Class

    ''' <summary>
    ''' Projects browse
    ''' </summary>
    Public Class Projects(Of TDetail As FinancialTransDetailDTO)
        Inherits ProjectsBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        Protected Overrides Function GetData() As IList(Of PRProjectDTO)

            ' Returns the API's project list directly.
            Return FinanceBrowseAPI.GetProjectCodes()

        End Function

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As PRProjectDTO)
            SpreadsheetIOAPI.PutValue(Of TDetail)(lineIndex, Function(x) x.ProjectCode, resultSet.ProjectCode)
        End Sub

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of PRProjectDTO)) As IList
            ' The same trimmed, case-sensitive substring match is applied to ProjectCode.
            Return checkValueInItems.Where(Function(x) x.ProjectCode.Contains(value.Trim())).ToList()
        End Function

    End Class

    Public Class SupplierBrowseCurrentCellOnly
        Inherits SuppliersBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As IFinanceBrowseAPI

        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As AccountDownloadDTO)
            ' This uses the untyped PutValue overload with CurrentRange instead of a TDetail
            ' column selector, so the target cell comes from CurrentRange, not from a fixed
            ' column.
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.AccountCode)
        End Sub

        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of AccountDownloadDTO)
            Return FinanceBrowseAPI.GetSuppliers()
        End Function

        Protected Overrides Function FilterRecord(ByVal value As String,
                                                  ByVal checkValueInItems As IList(Of AccountDownloadDTO)) As IList

            ' Matching is on AccountCode only; a record with a null AccountCode throws here.
            Return checkValueInItems.Where(Function(x) x.AccountCode.Contains(value.Trim())).ToList()

        End Function


    End Class


End Namespace
