' Fetches the transactions for one TransactionRange through BudgetActualsAPI, lists them in a
' C1TrueDBGrid and totals their values in the grid footer, then can write them to Excel
' worksheets. ShowTransactions sets the order of work: SetColumnsToDisplay sets the display flags
' from the range, SetUpColumnHeadings builds the columns from those flags, and AddRow writes one
' semicolon-joined row per transaction in that same column order. The same transactions are also
' kept as PostingTransactionDTO wrappers in _transactionsDto, in row order. The Analyse menu can
' then pick grid rows from the grid's DataTable by index and pass the matching wrappers to
' AnalyseSheet and the spreadsheet APIs, one sheet in all or one per posting code. Other menu
' items give a print preview and open a child form limited to the current row's transaction group.
Option Explicit On

Imports Prilelia.Wpf.Enums
Imports Prilelia.Win.Library
Imports Excel = Microsoft.Office.Interop.Excel 'To avoid ambiguity with System.Drawing.Color
Imports System.Linq
Imports C1.Win.C1TrueDBGrid
Imports System.ComponentModel
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.Excelerator.Designer
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Interfaces


Friend Class frmTransactions

    ''' <summary>
    ''' Sole data source for ShowTransactions, so it must be set before that call;
    ''' mnuTransactionGroup_Click passes it on to the child form.
    ''' </summary>
    Public Property BudgetActualsAPI As BudgetActuals.IBudgetActualsAPI
    ''' <summary>
    ''' Read in CreateSheet for the designer settings used when adding each range to the sheet.
    ''' </summary>
    Public Property ExConfiguration As IExConfiguration
    Public Property ExcelMetaData As Types.MetaData.ExcelMetaDataDTO
    ''' <summary>
    ''' Handed to each AnalyseSheet that CreateSheet builds, so it must be set before the Analyse
    ''' menu is used.
    ''' </summary>
    Public Property SpreadsheetAPI As ISpreadsheetAPI
    Public Property SpreadsheetIOAPI As SpreadsheetInterface.SpreadsheetIOAPI

    ''' <summary>
    ''' Returned by InternalShowMe. Only the OK button sets it to True and Cancel sets it to False,
    ''' so any other way of closing leaves the last value, which starts as False.
    ''' </summary>
    Private result As Boolean = False
    Private isDone As Boolean = False
    Private _newSheet As Excel.Worksheet
    Private m_Workbook As Excel.Workbook
    Private m_dOpeningBalance As Double
    Private m_bShowOpeningBalance As Boolean
    Private m_dTotalBalance As Double
    Private m_bShowTotalBalance As Boolean

    ''' <summary>
    ''' Index of the Value column, found by SetUpColumnHeadings. ShowTotalAmount writes its footer
    ''' there, so the headings must be built before the total is shown.
    ''' </summary>
    Private m_iJrnAmountCol As Short

    ''' <summary>
    ''' Given to frmSheetName as its starting AdjustmentOptions and to every AnalyseSheet as its
    ''' AdjustmentOptions. The options returned by the dialog are passed separately into CreateSheet
    ''' and decide which ranges are added.
    ''' </summary>
    Private m_objAdjustmentOptions As New AdjustmentOptions

    ''' <summary>
    ''' Column type per grid column position, filled by SetUpColumnHeadings. The slots 0 to 100 are
    ''' far more than the 16 columns at most that the headings can create.
    ''' </summary>
    Private m_eColTypes(100) As BrowseColumnType
    Private m_dTransTotal As Double

    Private m_objTransactionRange As Prilelia.IxleVo.Finance.Types.BudgetActuals.TransactionRange

    ''' <summary>
    ''' These flags are set by SetColumnsToDisplay and read by both SetUpColumnHeadings and AddRow,
    ''' so the columns and the row strings include the same optional fields.
    ''' </summary>
    Private m_bDisplayPostingCode As Boolean
    Private m_bDisplayPeriod As Boolean
    Private m_bDisplayYear As Boolean
    Private m_bDisplayTransactionGroup As Boolean
    ''' <summary>
    ''' Used as the NumberFormat of the Post Date column only.
    ''' </summary>
    Private m_sDateFormat As String

    Private m_iTotCols As Short

    Private Class TBColItem

        Public Sub New(ByVal tag As String, ByVal dataField As String)
            TagProperty = tag
            Me.DataField = dataField
        End Sub

        Public Property TagProperty As String

        Public Property DataField As String

    End Class


    Private Sub frmTransactions_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Default format whenever the form loads.
        m_sDateFormat = "dd/mm/yyyy"

    End Sub

    ' Close the form
    Private Sub grpClose_Click(sender As Object, e As EventArgs)

        ' Routes closing through the Cancel handler, so result ends up False.
        CmdCancel.PerformClick()

    End Sub

    Public Function InternalShowMe() As Boolean

        ' Modal: ShowDialog returns once OK or Cancel hides the form, and result holds the choice
        ' at that point.
        Me.ShowDialog()
        Return result

    End Function
    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click

        ' Hiding ends the modal ShowDialog loop without disposing the form, so InternalShowMe can
        ' still read result.
        Me.Hide()
        result = True

    End Sub
    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click

        Me.Hide()
        result = False
    End Sub

    Public Property DateFormat() As String
        Get
            DateFormat = m_sDateFormat
        End Get
        Set(Value As String)
            m_sDateFormat = Value
        End Set
    End Property


    ''' <summary>
    ''' The range queried by ShowTransactions. It also decides which columns are shown and seeds the
    ''' sheet name in mnuAnalyse_Click.
    ''' </summary>
    Public Property TransactionRange() As TransactionRange

    ''' <summary>
    ''' Separate from TransactionRange.CodeList and read only by CreateAnalyseSheet, so the caller
    ''' sets both. The single-sheet path reads item 0, so the list must hold at least one code.
    ''' </summary>
    Public Property CodeList As List(Of CodeListItem)

    Public Property ShowTotalBalance() As Boolean

    Public Property TotalBalance() As Double

    Public Property ShowOpeningBalance() As Boolean

    Public Property OpeningBalance() As Double

    Public Property WorkBook() As Excel.Workbook

    Public Property CustomSpreadSheetObjProvider As CustomSpreadSheetObjProvider

    ''' <summary>
    ''' Sums TransactionValue over every fetched item. For example, values 100.5 and -20.25 give
    ''' 80.25, which FormatNumber shows with two decimals as "80.25" in the Value column footer. An
    ''' empty list gives "0.00".
    ''' </summary>
    Private Sub ShowTotalAmount(ByVal TransactionItmes As List(Of Prilelia.IxleVo.Finance.Types.BudgetActuals.TransactionDTO))
        Dim nTotalValue As Double = 0
        For Each item In TransactionItmes
            nTotalValue += item.TransactionValue
        Next


        TDBGridTrans.Columns(m_iJrnAmountCol).FooterText = FormatNumber(nTotalValue, 2)
    End Sub

    ''' <summary>
    ''' Wrappers kept in the same order as the grid rows. CreateTempPostingCodeDto maps a DataTable
    ''' row index straight to an index in this list.
    ''' </summary>
    Private _transactionsDto As PostingTransactionBaseDTO

    ''' <summary>
    ''' Fills the grid for TransactionRange and shows this form modally, so the call returns only
    ''' after the form closes. If the API returns Nothing, only a message is shown.
    ''' </summary>
    Public Sub ShowTransactions(Parent As Form, ShowAnalyser As Boolean)

        Dim trxRangeList As New List(Of BudgetActuals.TransactionRange)
        trxRangeList.Add(TransactionRange)

        ' The API takes a list of ranges; here it always holds the single TransactionRange. Only
        ' Nothing stops the flow, so an empty result still shows an empty grid.
        Dim TransactionItmes = BudgetActualsAPI.GetTransactions(trxRangeList)
        If TransactionItmes Is Nothing Then
            CustomMessage.ShowMessage("No transaction found.", MessageBoxWindowButtons.Ok)
            Return
        End If

        ' Built from the same enumeration as the rows added below. That keeps wrapper index i and
        ' grid row i on the same transaction.
        _transactionsDto = New PostingTransactionBaseDTO()
        _transactionsDto.NewTransactionList.AddRange(TransactionItmes.Select(Function(f) New PostingTransactionDTO() With {
                                                         .ActualTransactionDTO = f
                                                     }))

        ' The flags must be set before the headings and rows that read them.
        SetColumnsToDisplay()


        ' Projecting the provide data on gridview
        Dim gridData = TDBGridTrans
        ' Columns are rebuilt before the binding is set, so each row string added below splits
        ' into cells in this column layout.
        SetUpColumnHeadings()
        gridData.SetDataBinding()
        ' Binding stays suspended while rows are added one by one, and the Finally block resumes
        ' it and the layout even if AddRow throws.
        gridData.SuspendBinding()

        Try
            TDBGridTrans.SuspendLayout()

            ' Add the data
            For Each Item In TransactionItmes
                AddRow(Item)

            Next Item
        Catch ex As Exception
            Throw ex
        Finally
            gridData.ResumeBinding()
            TDBGridTrans.ResumeLayout()
        End Try

        ' Runs after SetUpColumnHeadings, which has set m_iJrnAmountCol by this point.
        ShowTotalAmount(TransactionItmes)

        ' A false ShowAnalyser, as in the transaction-group drill-down, disables the Analyse menu.
        ' Both branches below then show the form modally, and only this one sets a manual start
        ' position.
        If Not ShowAnalyser Then
            mnuAnalyse.Enabled = False
        End If

        If ShowAnalyser Then
            ShowDialog()
        Else
            Me.StartPosition = FormStartPosition.Manual
            ShowDialog()

        End If

    End Sub

    ''' <summary>
    ''' Joins one transaction into a semicolon-separated string whose fields follow the column order
    ''' of SetUpColumnHeadings. A field that is optional or Nothing still adds its separator where
    ''' needed, so later values stay in the right columns.
    ''' </summary>
    Private Sub AddRow(ByVal Item As TransactionDTO)

        'Adds the string to the grid
        Dim sTempStr As String = String.Empty

        ' PostingCode, TransactionYear, TransactionPeriod, JournalNumber, Origin and
        ' TransactionGroup are trimmed without a Nothing check, so each must be non-null whenever
        ' its field is included.
        If m_bDisplayPostingCode Then
            sTempStr = Item.PostingCode.Trim + ";"
        End If

        If m_bDisplayYear Then
            sTempStr += Item.TransactionYear.Trim + ";"
        End If
        If m_bDisplayPeriod Then
            sTempStr += Item.TransactionPeriod.Trim + ";"
        End If

        sTempStr += Item.JournalNumber.Trim + ";"
        sTempStr += Item.JournalDate & ";"
        sTempStr += Item.TransactionDate & ";"

        If Item.Description IsNot Nothing Then
            sTempStr += Item.Description.Trim + ";"
        Else
            sTempStr += ";"
        End If

        sTempStr += Item.TransactionValue & ";"
        sTempStr += Item.PostedDate & ";"

        If (Item.VATCode IsNot Nothing) Then
            sTempStr += Item.VATCode.Trim + ";"
        Else
            sTempStr += ";"
        End If


        sTempStr += Item.Origin.Trim + ";"
        If m_bDisplayTransactionGroup Then
            sTempStr += Item.TransactionGroup.Trim + ";"
        End If

        ' The analysis and batch fields keep their place when empty. For example, Analysis1 "A",
        ' Analysis2 Nothing, Analysis3 "C" and BatchReference Nothing end the string with "A;;C;",
        ' which gives four cells with two blanks.
        If Item.Analysis1 IsNot Nothing Then sTempStr += Item.Analysis1.Trim
        sTempStr += ";"
        If Item.Analysis2 IsNot Nothing Then sTempStr += Item.Analysis2.Trim
        sTempStr += ";"
        If Item.Analysis3 IsNot Nothing Then sTempStr += Item.Analysis3.Trim
        sTempStr += ";"
        ' Batch is the last column, so no separator follows it.
        If Item.BatchReference IsNot Nothing Then sTempStr += Item.BatchReference.Trim


        TDBGridTrans.AddRow(sTempStr)
    End Sub

    Private Function FormCaption() As String

        Dim sPostCode As String = Nothing
        Dim sPeriod, sBalance As String

        With TransactionRange
            If Not .CodeList Is Nothing Then
                If .CodeList.Count > 1 Then
                    For Each itm In .CodeList
                        If sPostCode = Nothing Then
                            sPostCode = "Posting codes:"
                        Else
                            sPostCode += ","
                        End If
                        sPostCode += itm.Code
                    Next
                Else
                    sPostCode = "Posting code: " & .CodeList(0).Code
                End If
            End If

            If Not String.IsNullOrEmpty(.TransactionGroup) Then
                If Not String.IsNullOrEmpty(sPostCode) Then
                    sPostCode = sPostCode & ", "
                End If
                sPostCode += "Transaction Group: " & .TransactionGroup
            End If


            sPeriod = Nothing

            If Not String.IsNullOrEmpty(.StartTransPeriod) Or Not String.IsNullOrEmpty(.EndTransPeriod) Then
                If .StartTransPeriod = .EndTransPeriod Then
                    sPeriod += " Period: " & .StartTransPeriod
                Else
                    sPeriod += " Period: " & .StartTransPeriod & " to " & .EndTransPeriod
                End If
            End If

            If Not String.IsNullOrEmpty(.NLYear) Then
                If Not String.IsNullOrEmpty(sPeriod) Then
                    sPeriod += " "
                End If
                sPeriod += "Year: " & .NLYear
            End If

            sBalance = Nothing
            If ShowTotalBalance Then
                sBalance += "Total Balance: " & FormatNumber(TotalBalance, 2) & " "
            End If
            If ShowOpeningBalance Then
                sBalance += "Opening Balance: " & FormatNumber(OpeningBalance, 2)
            End If
        End With
        Return sPostCode & vbNewLine & sPeriod & vbNewLine & sBalance
    End Function

    'sets up column headings on the grid
    Private Sub SetUpColumnHeadings()

        ' Used here only for the column tag names, which tie each grid column to a sheet field
        ' name.
        Dim analyseSheet As New AnalyseSheet()

        With TDBGridTrans
            ' Columns.Count is read once when the loop starts, so removing index 0 that many times
            ' empties the collection before the rebuild.
            For i = 0 To .Columns.Count - 1
                .Columns.RemoveAt(0)
            Next

            Dim j As Short = 0

            ' Each column goes in at position j, and j then moves on, so a hidden optional column
            ' shifts every later index. With only Posting Code shown of the optional columns,
            ' Value lands at index 5. With all three shown, it lands at index 7.
            If m_bDisplayPostingCode Then
                Dim c As New C1.Win.C1TrueDBGrid.C1DataColumn()
                c.Caption = "Posting Code"
                c.Tag = analyseSheet.SourcePostcodeName
                .Columns.Insert(j, c)
                m_eColTypes(j) = BrowseColumnType.BrowseColumnString
                j = j + 1
            End If

            If m_bDisplayYear Then
                Dim c As New C1.Win.C1TrueDBGrid.C1DataColumn()
                .Columns.Insert(j, c)
                c.Caption = "Year"
                c.Tag = analyseSheet.NLYearName
                m_eColTypes(j) = BrowseColumnType.BrowseColumnString
                j = j + 1
            End If

            If m_bDisplayPeriod Then
                Dim c As New C1.Win.C1TrueDBGrid.C1DataColumn()
                .Columns.Insert(j, c)
                c.Caption = "Period"
                c.Tag = analyseSheet.PeriodName
                m_eColTypes(j) = BrowseColumnType.BrowseColumnString
                j = j + 1
            End If

            Dim cJNum As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, cJNum)
            cJNum.Caption = "Journal No"
            cJNum.Tag = analyseSheet.JournalNoName()
            m_eColTypes(j) = BrowseColumnType.BrowseColumnString
            j = j + 1

            Dim cJrnDate As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, cJrnDate)
            cJrnDate.Caption = "Jrn Date"
            cJrnDate.Tag = analyseSheet.JournalDateName
            m_eColTypes(j) = BrowseColumnType.BroseColumnDate
            j = j + 1

            Dim c1TransDate As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c1TransDate)
            c1TransDate.Caption = "Trans Date"
            c1TransDate.Tag = analyseSheet.TransactionDateName
            m_eColTypes(j) = BrowseColumnType.BroseColumnDate
            j = j + 1

            Dim c2 As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c2)
            c2.Caption = "Jrn Desc"
            c2.Tag = analyseSheet.DescriptionName()
            m_eColTypes(j) = BrowseColumnType.BrowseColumnString
            j = j + 1

            Dim c1 As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c1)
            c1.Caption = "Value"
            c1.Tag = analyseSheet.TransactionValueName
            ' Recorded for ShowTotalAmount, which puts the footer total on this column.
            m_iJrnAmountCol = j
            m_eColTypes(j) = BrowseColumnType.BrowseColumnDouble
            j = j + 1

            Dim c14 As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c14)
            c14.Caption = "Post Date"
            ' Only this date column gets the date format, and it is applied at the moment the
            ' columns are built.
            c14.NumberFormat = DateFormat
            c14.Tag = analyseSheet.PostDateName
            m_eColTypes(j) = BrowseColumnType.BroseColumnDate
            j = j + 1

            Dim c5 As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c5)
            c5.Caption = "VAT Code"
            c5.Tag = analyseSheet.VatCodeName
            m_eColTypes(j) = BrowseColumnType.BrowseColumnString
            j = j + 1

            Dim c11 As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c11)
            c11.Caption = "Origin"
            c11.Tag = analyseSheet.OriginName
            m_eColTypes(j) = BrowseColumnType.BrowseColumnString
            j = j + 1

            If m_bDisplayTransactionGroup Then
                Dim c11a As New C1.Win.C1TrueDBGrid.C1DataColumn()
                .Columns.Insert(j, c11a)
                c11a.Caption = "Trans Group"
                c11a.Tag = analyseSheet.TransactionGroupName
                m_eColTypes(j) = BrowseColumnType.BrowseColumnString
                j = j + 1
            End If

            Dim c7 As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c7)
            c7.Caption = "Analysis 1"
            c7.Tag = analyseSheet.AnalysisCode1Name
            m_eColTypes(j) = BrowseColumnType.BrowseColumnString
            j = j + 1

            Dim c8 As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c8)
            c8.Caption = "Analysis 2"
            c8.Tag = analyseSheet.AnalysisCode2Name
            m_eColTypes(j) = BrowseColumnType.BrowseColumnString
            j = j + 1

            Dim c1Analysis3 As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c1Analysis3)
            c1Analysis3.Caption = "Analysis 3"
            c1Analysis3.Tag = analyseSheet.AnalysisCode3Name
            m_eColTypes(j) = BrowseColumnType.BrowseColumnString
            j = j + 1

            Dim c10Batch As New C1.Win.C1TrueDBGrid.C1DataColumn()
            .Columns.Insert(j, c10Batch)
            c10Batch.Caption = "Batch"
            c10Batch.Tag = analyseSheet.BatchReferenceName
            m_eColTypes(j) = BrowseColumnType.BrowseColumnString
            j = j + 1
        End With
    End Sub

    ''' <summary>
    ''' Returns False only when the start is non-empty and equal to the end, meaning a single
    ''' period. For example, "3" and "3" give False, while "3" and "5", or both empty, give True.
    ''' </summary>
    Private Function DispColRange(ByRef sStart As String, ByRef sEnd As String) As Boolean

        If Not String.IsNullOrEmpty(sStart) And sStart = sEnd Then Return False
        If Not String.IsNullOrEmpty(sStart) And String.IsNullOrEmpty(sEnd) Then Return True
        Return True
    End Function
    ''' <summary>
    ''' Sets the display flags from the range. A column is hidden when the range fixes its value for
    ''' every row, and shown otherwise.
    ''' </summary>
    Private Sub SetColumnsToDisplay()
        Dim objCurTransRange = TransactionRange

        'POSTING CODE
        m_bDisplayPostingCode = True
        m_bDisplayTransactionGroup = False

        'YEAR
        m_bDisplayYear = False
        'PERIOD
        m_bDisplayPeriod = False

        With objCurTransRange

            If Not .CodeList Is Nothing Then
                ' The Posting Code column is hidden only for exactly one code with CodeListType
                ' AllPostingCodes. Because of this rule, a hidden column always comes with a
                ' one-item CodeList, which mnuAnalyse_Click relies on.
                If .CodeList.Count = 1 And .CodeListType = BudgetActuals.CodeListType.AllPostingCodes Then
                    m_bDisplayPostingCode = False
                End If

            End If

            ' With no year in the range, rows can come from more than one year, so the Year column
            ' is shown.
            If String.IsNullOrEmpty(.NLYear) Then
                m_bDisplayYear = True
            End If


            If DispColRange(.StartTransPeriod, .EndTransPeriod) Then
                m_bDisplayPeriod = True
            End If


            ' A range fixed to one group hides the column and disables the drill-down menu, which
            ' searches for that column's caption.
            If String.IsNullOrEmpty(.TransactionGroup) Then
                m_bDisplayTransactionGroup = True
            Else
                mnuTransactionGroup.Enabled = False
            End If

        End With
    End Sub
    ''' <summary>
    ''' Builds one sheet per posting code when separate sheets are asked for and the Posting Code
    ''' column, which is grid column 0, is shown. Otherwise it builds a single sheet named
    ''' sSheetName that holds every row.
    ''' </summary>
    Private Sub CreateAnalyseSheet(ByRef sSheetName As String, CreateSeprateSheet As Boolean, adjustmentOptions As AdjustmentOptions)

        If CreateSeprateSheet AndAlso m_bDisplayPostingCode AndAlso
            CodeList IsNot Nothing AndAlso CodeList.Count > 0 Then 'This means that the user wants to group the transactions by their posting code
            ' Create a transaction range list for each posting code.

            Dim sParentSheetName As String
            ' Chains the sheets. For example, codes "A" and "B" make "Analyse_A" after the
            ' workbook's first worksheet, then "Analyse_B" after "Analyse_A". In this branch the
            ' name from the dialog is not used.
            For c = 0 To CodeList.Count - 1
                If c = 0 Then
                    sParentSheetName = WorkBook.Worksheets(1).Name
                Else
                    sParentSheetName = "Analyse_" & CodeList(c - 1).Code.Trim
                End If
                CreateSheet(CodeList(c).Code.Trim, "Analyse_" & CodeList(c).Code.Trim, sParentSheetName, CreateTempPostingCodeDto(TDBGridTrans.DataSource, CodeList(c).Code.Trim, True), adjustmentOptions)
            Next
        Else
            'Just make one sheet
            Dim sParentSheetName As String = WorkBook.Worksheets(1).Name
            ' All rows go unfiltered into one sheet, and the first code is passed as that sheet's
            ' code.
            CreateSheet(CodeList(0).Code.Trim, sSheetName, sParentSheetName, CreateTempPostingCodeDto(TDBGridTrans.DataSource, CodeList(0).Code.Trim, False), adjustmentOptions)
        End If

    End Sub

    ''' <summary>
    ''' Collects the wrappers for the selected grid rows. Each DataTable row is mapped to
    ''' _transactionsDto by its index in dt.Rows, which depends on the rows being added in the same
    ''' order as the list.
    ''' </summary>
    Private Function CreateTempPostingCodeDto(dt As DataTable, code As String, filter As Boolean) As PostingTransactionBaseDTO
        Dim temptransBaseDto = New PostingTransactionBaseDTO

        ' Column0 holds the trimmed posting code only when that column is shown, which the calling
        ' branch checks. Doubling the quote keeps a code such as O'B valid inside the filter
        ' expression as 'O''B'.
        Dim rows = If(filter, _
            dt.Select("[Column0]='" & code.Trim.Replace("'", "''") & "'"), _
            dt.Select())

        For Each row In rows
            temptransBaseDto.NewTransactionList.Add(_transactionsDto.NewTransactionList(dt.Rows.IndexOf(row)))

        Next
        Return temptransBaseDto
    End Function


    ''' <summary>
    ''' Creates one analysis worksheet after afterSheetName, adds one range per allowed transaction
    ''' field sized to the row count, writes the wrappers through the spreadsheet IO API, then
    ''' auto-fits the columns. It leaves quietly if the sheet cannot be created.
    ''' </summary>
    Private Sub CreateSheet(code As String, sheetName As String, afterSheetName As String, transBaseDto As PostingTransactionBaseDTO, adjuestmentOptions As AdjustmentOptions)
        Dim n As Integer

        Dim oObjRng As Excel.Range

        Dim analyseSheet As New AnalyseSheet()  'In this procedure we work with the analyse sheet.

        analyseSheet.WorkBook = WorkBook

        ' The sheet gets the form's shared options, while the adjuestmentOptions parameter decides
        ' below which field ranges are added.
        analyseSheet.AdjustmentOptions = m_objAdjustmentOptions
        analyseSheet.SheetName = sheetName
        analyseSheet.SpreadsheetAPI = SpreadsheetAPI
        If Not analyseSheet.CreateSheet(afterSheetName, analyseSheet.FullSheetName()) Then
            'Something has gone wrong the get out.
            Exit Sub
        End If

        Try
            analyseSheet.StartRange = analyseSheet.AnalysisSheet.Range("A1")


            analyseSheet.NumOfRows = transBaseDto.NewTransactionList.Count
            analyseSheet.ShowSourcePostingCodes = m_bDisplayPostingCode
            analyseSheet.AddAdjustmentColumns()

            oObjRng = analyseSheet.AnalysisSheet.Range("A2")

            Dim designerSettings As ExtendedRangeAttributes = ExConfiguration.GetDesignerSettings

            Dim bindingList As RangeDetailsDTO = Nothing
            oObjRng.Activate()

            ' Only metadata fields whose DisplayGroup starts with "TransactionGroup" are
            ' considered. After each range is added, FocusToNextCell is called with the returned
            ' details before the next field is added.
            For Each metaField In (From e In CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.ExcelMetaData Where e.ExcelData.DisplayGroup.StartsWith("TransactionGroup"))
                If AddRangeOnSheet(adjuestmentOptions, metaField.PropertyName.Name) Then
                    bindingList = CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.SpreadsheetAPI.AddSelectedRangeToSpreadsheet(metaField, transBaseDto.NewTransactionList.Count, designerSettings)
                    CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.SpreadsheetAPI.FocusToNextCell(bindingList)
                End If
            Next


            ' Ranges are defined only after all fields are added, and PutDTOToSheet runs after
            ' that so it writes into the ranges just defined.
            CustomSpreadSheetObjProvider.DefineRanges()

            CustomSpreadSheetObjProvider.GetSpreadSheetIOAPI.PutDTOToSheet(transBaseDto)

            Dim cols As New List(Of TBColItem)
            For Each col As C1.Win.C1TrueDBGrid.C1DataColumn In TDBGridTrans.Columns
                cols.Add(New TBColItem(col.Tag, col.DataField))
            Next

            ' Autofit each column
            For n = 0 To analyseSheet.AnalysisSheet.UsedRange.Columns.Count - 1
                oObjRng.Offset(0, n).EntireColumn.AutoFit()
            Next
        Finally
            ' In the Finally block, the worksheet's runtime wrapper is released even when adding
            ' ranges or writing the data throws.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(analyseSheet.AnalysisSheet) ' This releases the com object.
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether a metadata property gets a range on the sheet. The match ignores case, so
    ''' "analysis2" reads ShowAnalysis2, and any property not listed is always included.
    ''' </summary>
    Private Function AddRangeOnSheet(ByVal adjustmentOption As AdjustmentOptions, ByVal propName As String) As Boolean
        Select Case propName.ToUpper
            Case "ANALYSIS1"
                Return adjustmentOption.ShowAnalysis1
            Case "ANALYSIS2"
                Return adjustmentOption.ShowAnalysis2
            Case "ANALYSIS3"
                Return adjustmentOption.ShowAnalysis3
            Case "DESCRIPTION"
                Return adjustmentOption.ShowDescription
            Case "POSTINGCODE"
                Return adjustmentOption.ShowPostingCode
            Case Else
                Return True
        End Select

    End Function

    Private Sub SetHeaderRangeFormat(ByRef rng As Excel.Range)
        With rng
            .Font.Bold = True
            .Interior.Color = 16777152
            With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                .LineStyle = Excel.XlLineStyle.xlDouble
                .Weight = Excel.XlBorderWeight.xlThick
            End With
            With .Borders(Excel.XlBordersIndex.xlEdgeRight)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Weight = Excel.XlBorderWeight.xlThin
            End With

        End With


    End Sub

    Private Sub SetAdjColumnFormat(ByRef rngAdj As Excel.Range, ByRef lRow As Integer)
        Dim objRng = rngAdj(2).Resize(lRow)
        With objRng
            .Interior.Color = 12648447
            With .Borders(Excel.XlBordersIndex.xlEdgeRight)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Weight = Excel.XlBorderWeight.xlThin
            End With
            With .Borders(Excel.XlBordersIndex.xlInsideHorizontal)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Weight = Excel.XlBorderWeight.xlThin
            End With
        End With

    End Sub

    Private Sub TDBGridTrans_GroupColMove(sender As Object, e As C1.Win.C1TrueDBGrid.GroupColMoveEventArgs) Handles TDBGridTrans.GroupColMove

    End Sub

    ''' <summary>
    ''' Asks for the sheet name and options, builds the sheets, then closes this form. Cancelling
    ''' the dialog leaves the form open.
    ''' </summary>
    Private Sub mnuAnalyse_Click(sender As Object, e As EventArgs) Handles mnuAnalyse.Click
        Dim analyseSheet = New AnalyseSheet() 'This method is only concerned with the name of the first analyse work sheet. 

        Using frmAskSheetName As New frmSheetName()
            With frmAskSheetName
                .AdjustmentOptions = m_objAdjustmentOptions

                If m_bDisplayPostingCode Then

                    analyseSheet = New AnalyseSheet() 'Again, to find the next analyse sheet name
                    analyseSheet.WorkBook = WorkBook
                    ' With posting codes shown, the next free multi-code sheet name from the
                    ' workbook is offered. Otherwise the single code is offered, and item 0 is
                    ' known to exist because the column is hidden only for one code.
                    .SheetName = analyseSheet.NextMulticodeSheetName

                Else
                    .SheetName = TransactionRange.CodeList(0).Code
                End If

                .ShowDialog()

                If .OKSelected Then
                    Try
                        ' The dialog's possibly edited name, separate-sheet choice and options go
                        ' to CreateAnalyseSheet. Its exceptions are rethrown, so the form stays
                        ' open when sheet creation fails.
                        CreateAnalyseSheet(.SheetName, .CreateSepSheet, .AdjustmentOptions)
                    Catch ex As Exception
                        Throw ex
                    End Try

                    Me.Close()

                End If
            End With
        End Using
    End Sub


    Private Sub TDBGridTrans_HeadClick(sender As Object, e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGridTrans.HeadClick

    End Sub


    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuPrint_Click(sender As Object, e As System.EventArgs) Handles mnuPrint.Click

        ' Sets up a landscape print preview with column headers on every page and a 10-pixel
        ' italic Arial page header. In the footer string, \p stands for the page number.
        With TDBGridTrans.PrintInfo
            Dim fontFam As New FontFamily("Arial")
            Dim font As New Font(fontFam, 10, FontStyle.Italic, GraphicsUnit.Pixel)
            .PageHeaderStyle.Font = font

            .PageHeader = "Transaction Enquiry Print"

            .RepeatColumnHeaders = True

            .PageSettings.Landscape = True
            .PageFooter = "\tPage: \p"

            .PrintPreview()

        End With


    End Sub

    ''' <summary>
    ''' Opens a child transactions form limited to the transaction group in the current grid row.
    ''' The child gets a fresh range that sets only TransactionGroup, so its own SetColumnsToDisplay
    ''' shows Posting Code, Year and Period, hides Trans Group and disables this menu. ShowAnalyser
    ''' False turns off its Analyse menu.
    ''' </summary>
    Private Sub mnuTransactionGroup_Click(sender As Object, e As System.EventArgs) Handles mnuTransactionGroup.Click
        Dim transRange As New Prilelia.IxleVo.Finance.Types.BudgetActuals.TransactionRange
        Using transFrm As New frmTransactions

            For Each c As C1.Win.C1TrueDBGrid.C1DataColumn In TDBGridTrans.Columns
                If c.Caption = "Trans Group" Then
                    ' A column's Value is the cell in the grid's current row. If no column has
                    ' this caption, no child form is opened.
                    transRange.TransactionGroup = c.Value
                    transFrm.BudgetActualsAPI = BudgetActualsAPI
                    transFrm.TransactionRange = transRange
                    ' Modal, so the Using block disposes the child only after it closes, and
                    ' Return stops the search at the first match.
                    transFrm.ShowTransactions(Me, False)
                    Return
                End If
            Next
        End Using

    End Sub

End Class
