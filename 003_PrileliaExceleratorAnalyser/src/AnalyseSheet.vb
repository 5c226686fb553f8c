' Manages one Excel analysis worksheet, whose name starts with "Analyse_", and the per-row
' adjustment columns on it. It works through three injected APIs that read and write named ranges
' and create sheets. Fixed range names from the read-only properties tie rows on the sheet to
' transaction DTO fields. The multicode sheet helpers scan the workbook's sheets to find the
' highest "Analyse_MultiCode_<n>" index, so WorkBook must be set before they run.
' SetAdjustmentDetailsForLine reads the adjustment post code at CurrentRow and fills
' LineAdjustDetails. AddAdjustmentColumns adds NumOfRows-long ranges driven by AdjustmentOptions.
Imports Prilelia.Excelerator.Shared
Imports System.Runtime.InteropServices
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports Excel = Microsoft.Office.Interop.Excel
Imports Prilelia.Excelerator.Designer
Imports System.Linq.Expressions

Friend Class AnalyseSheet

    ''' <summary>
    ''' Suffix after AnalyseSheetRoot that marks a multicode sheet, so a full name looks like
    ''' "Analyse_MultiCode_3".
    ''' </summary>
    Private Const MultiCodeRoot As String = "MultiCode_"
    ''' <summary>
    ''' Eight-character root of every analysis sheet name; IsAnalysisSheet and PostCodeName both
    ''' depend on that length of 8.
    ''' </summary>
    Private Const AnalyseSheetRoot As String = "Analyse_"

    Public Property SpreadSheetIOAPI As SpreadSheetIOAPI = Nothing
    Public Property BudgetAcutalsAPI As IBudgetActualsAPI = Nothing
    Public Property SpreadsheetAPI As ISpreadsheetAPI = Nothing

    ''' <summary>
    ''' Row count each adjustment range is created with in AddAdjustmentColumns.
    ''' </summary>
    Private _lNumOfRows As Integer
    Private _sheetName As String
    Private _analysisSheet As Excel.Worksheet

    Private m_bRangesDefined As Boolean
    Private m_oLineAdjustDetails As Adjustments

    Private m_objAdjustmentOptions As AdjustmentOptions
    Public Property AdjustmentOptions As AdjustmentOptions
        Get
            Return m_objAdjustmentOptions
        End Get
        Set(value As AdjustmentOptions)
            m_objAdjustmentOptions = value
        End Set
    End Property

    Private m_lBrowseIndex As Integer

    Private m_bShowSourcePostingCodes As Boolean

    Public Property ShowSourcePostingCodes As Boolean
        Get
            Return m_bShowSourcePostingCodes
        End Get
        Set(value As Boolean)
            m_bShowSourcePostingCodes = value
        End Set
    End Property
    ''' <summary>
    ''' AdjustmentOptions is created here so AddAdjustmentColumns can read its Show flags without a
    ''' null check.
    ''' </summary>
    Public Sub New()
        m_objAdjustmentOptions = New AdjustmentOptions
        Me.TransactionMetadataList = New List(Of MetaData.ExcelMetaData)
    End Sub

    ''' <summary>
    ''' Fixed range and column names; they must match the names the spreadsheet ranges were created
    ''' with, or lookups such as GetRangeValues(AdjustPostCodeName) find nothing.
    ''' </summary>
    Public ReadOnly Property SourcePostcodeName As String
        Get
            Dim strName As String = "source_post_code"
            Return strName
        End Get
    End Property

    Public ReadOnly Property NLYearName As String
        Get
            Dim strName As String = "nlyear"
            Return strName
        End Get
    End Property

    Public ReadOnly Property PeriodName As String
        Get
            Dim strName As String = "trans_period"
            Return strName
        End Get
    End Property

    Public ReadOnly Property JournalNoName As String
        Get
            Return "journal_number"
        End Get
    End Property

    Public ReadOnly Property JournalDateName As String
        Get
            Return "journal_date"
        End Get
    End Property

    Public ReadOnly Property TransactionDateName As String
        Get
            Return "transaction_date"
        End Get
    End Property

    Public ReadOnly Property DescriptionName As String
        Get
            Return "journal_desc"
        End Get
    End Property

    Public ReadOnly Property TransactionValueName As String
        Get
            Return "journal_amount"
        End Get
    End Property

    Public ReadOnly Property PostDateName As String
        Get
            Return "post_date"
        End Get
    End Property

    Public ReadOnly Property VatCodeName As String
        Get
            Return "vat_code"
        End Get
    End Property

    Public ReadOnly Property OriginName As String
        Get
            Return "origin"
        End Get
    End Property

    Public ReadOnly Property TransactionGroupName As String
        Get
            Return "transaction_group"
        End Get
    End Property

    Public ReadOnly Property AnalysisCode1Name As String
        Get
            Return "analysis_code1"
        End Get
    End Property

    Public ReadOnly Property AnalysisCode2Name As String
        Get
            Return "analysis_code2"
        End Get
    End Property

    Public ReadOnly Property AnalysisCode3Name As String
        Get
            Return "analysis_code3"
        End Get
    End Property

    Public ReadOnly Property BatchReferenceName As String
        Get
            Return "batch_reference"
        End Get
    End Property

    ''' <summary>
    ''' Details for the row at CurrentRow, cleared and refilled by each call to
    ''' SetAdjustmentDetailsForLine.
    ''' </summary>
    Public ReadOnly Property LineAdjustDetails As Adjustments
        Get
            Return m_oLineAdjustDetails
        End Get
    End Property

    ''' <summary>
    ''' Zero-based index into the list that GetRangeValues returns, used by
    ''' SetAdjustmentDetailsForLine.
    ''' </summary>
    Private _CurrentRow As Integer

    Public Property CurrentRow As Integer
        Get
            Return _CurrentRow
        End Get
        Set(value As Integer)
            _CurrentRow = value
        End Set
    End Property

    Private _StartRange As Excel.Range

    Public Property StartRange As Excel.Range
        Get
            Return _StartRange
        End Get
        Set(value As Excel.Range)
            _StartRange = value
        End Set
    End Property

    Private _WorkBook As Excel.Workbook

    Public Property WorkBook As Excel.Workbook
        Get
            Return _WorkBook
        End Get
        Set(value As Excel.Workbook)
            _WorkBook = value
        End Set
    End Property

    Public Property SheetName() As String
        Get
            Return _sheetName
        End Get
        Set(ByVal strName As String)
            _sheetName = strName
        End Set
    End Property

    Public Property NumOfRows() As Integer
        Get
            Return _lNumOfRows
        End Get
        Set(ByVal Rows As Integer)
            _lNumOfRows = Rows
        End Set
    End Property

    Public ReadOnly Property AdjustPostCodeName As String
        Get
            Dim strName As String = "adjust_post_code"
            Return strName
        End Get
    End Property

    Public ReadOnly Property AdjustAmountName As String
        Get
            Dim strName As String = "adjust_amount"
            Return strName
        End Get
    End Property

    Public ReadOnly Property AdjustDescriptionName As String
        Get
            Dim strName As String = "adjust_description"
            Return strName
        End Get
    End Property

    Public ReadOnly Property AdjustAnalysis1Name As String
        Get
            Dim strName As String = "adjust_analysis1"
            Return strName
        End Get
    End Property

    Public ReadOnly Property AdjustAnalysis2Name As String
        Get
            Dim strName As String = "adjust_analysis2"
            Return strName
        End Get
    End Property

    Public ReadOnly Property AdjustAnalysis3Name As String
        Get
            Dim strName As String = "adjust_analysis3"
            Return strName
        End Get
    End Property

    Public Property AnalysisSheet() As Excel.Worksheet
        Get
            Return _analysisSheet
        End Get
        Set(ByVal sheet As Excel.Worksheet)
            _analysisSheet = sheet
        End Set
    End Property

    ''' <summary>
    ''' Counts rows through the BudgetActualsDTO Code column, so it reflects how many rows that
    ''' column holds on the sheet.
    ''' </summary>
    Public ReadOnly Property AdjustmentRowsCount As Integer
        Get
            Dim TotalRows As Integer
            TotalRows = SpreadSheetIOAPI.GetRowCount(Of BudgetActualsDTO)(Function(d) d.Code)
            Return TotalRows
        End Get
    End Property
    ''' <summary>
    ''' Drops the first eight characters (the "Analyse_" root) and trims; for a sheet named
    ''' "Analyse_ 4010 " this gives "4010".
    ''' </summary>
    Public Function PostCodeName() As String
        Dim sName As String

        sName = Trim(Mid(_analysisSheet.Name, 9))
        Return sName

    End Function
    ''' <summary>
    ''' Builds the worksheet name from SheetName; "Sales" becomes "Analyse_Sales".
    ''' </summary>
    Public Function FullSheetName() As String
        Dim StrReturn As String
        StrReturn = AnalyseSheetRoot & _sheetName
        Return StrReturn
    End Function

    ''' <summary>
    ''' Full multicode name prefix, "Analyse_MultiCode_", which is 18 characters long.
    ''' </summary>
    Private Function MultiCodePrefix() As String
        Dim strPrefix As String

        strPrefix = AnalyseSheetRoot & MultiCodeRoot
        Return strPrefix

    End Function

    ''' <summary>
    ''' Returns a name one above the highest existing multicode index, without the "Analyse_" root;
    ''' with sheets ..._1 and ..._4 present it gives "MultiCode_5", and with none "MultiCode_1".
    ''' </summary>
    Public Function NextMulticodeSheetName() As String
        Dim lIndex As Integer

        lIndex = NextMulticodeIndex() + 1
        NextMulticodeSheetName = MultiCodeRoot & CStr(lIndex)

    End Function

    ''' <summary>
    ''' Uses a separate scratch AnalyseSheet for each worksheet so this instance's AnalysisSheet is
    ''' left unchanged; returns 0 when the workbook has no multicode sheets.
    ''' </summary>
    Private Function NextMulticodeIndex() As Short
        Dim sheet As Excel.Worksheet
        Dim index As Short
        Dim HighestMultiCodeIndex As Short
        Dim MultiCodeIndex As Short
        Dim AnalyseSheet As AnalyseSheet

        AnalyseSheet = New AnalyseSheet()

        HighestMultiCodeIndex = 0
        MultiCodeIndex = 0
        For Each sheet In WorkBook.Worksheets
            AnalyseSheet.AnalysisSheet = sheet
            If AnalyseSheet.IsMulticodeSheet() = True Then
                MultiCodeIndex = AnalyseSheet.MultiCodeIndex()
                If MultiCodeIndex > HighestMultiCodeIndex Then
                    HighestMultiCodeIndex = MultiCodeIndex
                End If
            End If
        Next
        NextMulticodeIndex = HighestMultiCodeIndex

    End Function

    ''' <summary>
    ''' Reads the number after the multicode prefix; "Analyse_MultiCode_12" gives 12.
    ''' </summary>
    Friend Function MultiCodeIndex() As Short
        Dim Index As String

        Try
            MultiCodeIndex = 0
            ' A name that is exactly the prefix has no number part and counts as index 0.
            If Len(AnalysisSheet.Name) = Len(MultiCodePrefix()) Then
                MultiCodeIndex = 0
                Exit Function
            End If
            Index = Replace(AnalysisSheet.Name, MultiCodePrefix(), Nothing)
            ' Non-numeric or out-of-range suffixes such as "x" or "99999" fail conversion, and the
            ' result is left at 0.
            Try
                MultiCodeIndex = CType(Index, Short)
            Catch e As Exception
            End Try
        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' True only for analysis sheets whose name begins with the full 18-character multicode prefix;
    ''' "Analyse_MultiCode" (17 characters) is false.
    ''' </summary>
    Public Function IsMulticodeSheet() As Boolean
        Dim lPrefixLen As Integer
        Try
            IsMulticodeSheet = False
            If IsAnalysisSheet() = False Then Exit Function
            lPrefixLen = Len(MultiCodePrefix())
            If Len(AnalysisSheet.Name) < lPrefixLen Then Exit Function
            If Left(AnalysisSheet.Name, lPrefixLen) = MultiCodePrefix() Then IsMulticodeSheet = True
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Compares the first eight characters with the root; "Analyse_Sales" is true, while "Analysis"
    ''' and short names such as "Sheet1" are false.
    ''' </summary>
    Public Function IsAnalysisSheet() As Boolean
        Try
            IsAnalysisSheet = False
            If Len(AnalysisSheet.Name) < Len(AnalyseSheetRoot) Then Exit Function
            If Left(_analysisSheet.Name, 8) = AnalyseSheetRoot Then IsAnalysisSheet = True
        Catch e As Exception
            Throw e
        End Try
    End Function

    Public Property TransactionMetadataList As List(Of ExcelMetaData)

    ''' <summary>
    ''' Returns True only when the adjustment post code cell for CurrentRow is non-empty. A
    ''' CurrentRow past the end of the post code list makes List.Item throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Function SetAdjustmentDetailsForLine() As Boolean
        Dim lAdjustIndex As Integer
        Dim dblAdjust As Double
        Dim PostCodes As List(Of String)
        Dim lPostCodesColumn As Integer
        Dim HaveAdjustment As Boolean = False

        Try
            With m_oLineAdjustDetails
                ' Clearing first keeps values from the previously processed row out of this row's
                ' details.
                .ClearDetails()

                PostCodes = SpreadSheetIOAPI.GetRangeValues(AdjustPostCodeName)
                .OriginalTransaction = SpreadSheetIOAPI.LoadSheet(Of TransactionDTO)()
                Adjustments.Copy(.OriginalTransaction, .NewTransaction)


                .NewTransaction = SpreadSheetIOAPI.LoadSheet(Of PostingTransactionDTO)().ActualTransactionDTO

                ' An empty or null post code means no adjustment for this row, so NewTransaction
                ' keeps the loaded posting code.
                If String.IsNullOrEmpty(PostCodes.Item(CurrentRow)) = False Then
                    .NewTransaction.PostingCode = PostCodes.Item(CurrentRow)
                    HaveAdjustment = True
                End If
                ' When a new post code is present, the amount adjustment is reset to zero.
                If HaveAdjustment = True Then
                    dblAdjust = 0.0
                    .Adjustment = dblAdjust
                End If
            End With
            Return HaveAdjustment

        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' When SpreadsheetAPI reports success, the workbook's active sheet becomes the analysis sheet,
    ''' so this relies on the new sheet being active after creation.
    ''' </summary>
    Public Function CreateSheet(ByRef sAfterSheetName As String, sheetName As String) As Boolean
        If SpreadsheetAPI.CreateWorksheet(sAfterSheetName, sheetName) = True Then
            _analysisSheet = WorkBook.ActiveSheet
            CreateSheet = True
        Else
            CreateSheet = False
        End If
    End Function

    Private Function SheetExists(ByRef xlSheets As Excel.Worksheets, ByRef sSheetName As String) As Boolean
        If TypeOf (xlSheets(_sheetName)) Is Excel.Worksheet Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Protects the analysis sheet with a fixed password; the other Protect options are passed as
    ''' Type.Missing so Excel defaults apply.
    ''' </summary>
    Public Sub ProtectSheet()
        For Each xColumn As RangeStatus In SpreadSheetIOAPI.RangeGroupStatus.StatusList
        Next

        _analysisSheet.Protect("analysis", Type.Missing, Type.Missing, Type.Missing, Type.Missing)
    End Sub

    ''' <summary>
    ''' Returns 0 and adds nothing when every Show flag is off. If any flag is on, all ranges below
    ''' are added, not only the flagged ones.
    ''' </summary>
    Public Function AddAdjustmentColumns() As Integer
        Try
            If AdjustmentOptions.ShowAnalysis1 = False And AdjustmentOptions.ShowAnalysis2 = False And AdjustmentOptions.ShowAnalysis3 = False _
                And AdjustmentOptions.ShowDescription = False And AdjustmentOptions.ShowPostingCode = False Then

                Return 0
            End If

            ' AutoShiftOnRangeCreation is set on each added range so it does not overwrite the
            ' existing columns.
            Dim extended As New ExtendedRangeAttributes With {.AutoShiftOnRangeCreation = True}

            ' Adjust post code.
            SpreadSheetIOAPI.SpreadsheetAPI.AddSelectedRangeToSpreadsheet(SpreadSheetIOAPI.ExcelMetaData.Item(Of PostingTransactionDTO)(Function(t) t.PostingCode), NumOfRows, extended)

            ' Adjust analysis 1 and 2 and 3.
            SpreadSheetIOAPI.SpreadsheetAPI.AddSelectedRangeToSpreadsheet(SpreadSheetIOAPI.ExcelMetaData.Item(Of PostingTransactionDTO)(Function(t) t.Analysis1), NumOfRows, extended)
            SpreadSheetIOAPI.SpreadsheetAPI.AddSelectedRangeToSpreadsheet(SpreadSheetIOAPI.ExcelMetaData.Item(Of PostingTransactionDTO)(Function(t) t.Analysis2), NumOfRows, extended)
            SpreadSheetIOAPI.SpreadsheetAPI.AddSelectedRangeToSpreadsheet(SpreadSheetIOAPI.ExcelMetaData.Item(Of PostingTransactionDTO)(Function(t) t.Analysis3), NumOfRows, extended)

            ' Adjust amount.
            SpreadSheetIOAPI.SpreadsheetAPI.AddSelectedRangeToSpreadsheet(SpreadSheetIOAPI.ExcelMetaData.Item(Of PostingTransactionDTO)(Function(t) t.TransactionValue), NumOfRows, extended)

            ' Adjust description.
            SpreadSheetIOAPI.SpreadsheetAPI.AddSelectedRangeToSpreadsheet(SpreadSheetIOAPI.ExcelMetaData.Item(Of PostingTransactionDTO)(Function(t) t.Description), NumOfRows, extended)

            Return 5

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Strips the browsable and read-only markers from a range description; "Cost Centre
    ''' (Readonly)" becomes "Cost Centre".
    ''' </summary>
    Private Function GetRangeDescription(Description As String) As String
        Dim DescriptionString As String
        DescriptionString = Description

        If Description.Contains("(Browsable)") Then
            DescriptionString = DescriptionString.Replace(" (Browsable)", String.Empty)
        End If

        If Description.Contains(" (Not Browsable)") Then
            DescriptionString = DescriptionString.Replace(" (Not Browsable)", String.Empty)
        End If

        If Description.Contains(" (Readonly)") Then
            DescriptionString = DescriptionString.Replace(" (Readonly)", String.Empty)
        End If

        Return DescriptionString

    End Function
End Class
