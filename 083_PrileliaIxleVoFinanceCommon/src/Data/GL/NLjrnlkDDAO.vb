Imports Prilelia.IxleVo.Finance.Types
Imports Spring.Data
Imports System.Data.Common
Imports Spring.Data.Common
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Namespace Data.GL
''' <summary>
''' Data access for the nljrnlkm table in the Finance module. This class only inserts rows.
''' </summary>
Public Class NLjrnlkDDAO
    Inherits SageBaseDAO
    Implements INLjrnlkDDAO

    ''' <summary>
    ''' The base class is constructed for the Finance module. FullTableName,
    ''' CreateDbParametersBuilder, ConvertParameterString and SetStringParam used below are all
    ''' base-class members.
    ''' </summary>
    Public Sub New()
        ' MyBase.New must be the first statement of a Visual Basic constructor, so this call runs
        ' before anything else on the instance. SageModules.Finance is the only value this class
        ' hands to the base at construction. No field of this class is set here: CurrentParams
        ' stays unset until the first Insert call.
        MyBase.New(SageModules.Finance)
    End Sub

    ''' <summary>
    ''' Writes one row to nljrnlkm from a single DTO: the header values plus 31 slots in each of
    ''' seven groups. Every value is passed as a parameter, and none is concatenated into the SQL
    ''' text.
    ''' </summary>
    Public Sub Insert(NLjrnlk As NLjrnlkDDTO) Implements INLjrnlkDDAO.Insert
        ' Insert always runs three steps in the same order on one call: it builds the parameter
        ' set, converts the SQL text against that set, and then fills in values and executes. If
        ' any step throws, the later steps are skipped, so no command is sent when building or
        ' filling the parameters fails. Because CurrentParams is replaced at the start of every
        ' call, the set a call builds is the one its own later steps read on this instance.
        Try
            ' A new parameter set is built on every call and stored on the instance before
            ' conversion and value assignment use it.
            Me.CurrentParams = CreateParameters()
            ' ConvertParameterString is given the parameter set created on the line above, so that
            ' set must exist before the SQL text is converted.
            Dim SQLString As String = Me.ConvertParameterString(Me.InsertSQL, Me.CurrentParams)
            ' This runs after CreateParameters and ConvertParameterString, so values are written
            ' into parameters that already exist under their final names. NLjrnlk is first read
            ' inside SetParameters. If it is Nothing, reading its first property raises a
            ' NullReferenceException before ExecuteScalar is reached, and both catch blocks pass
            ' that exception up unchanged.
            SetParameters(Me.CurrentParams, NLjrnlk)
            ' The value returned by ExecuteScalar is not used. Any exception raised by the command
            ' reaches the caller through the rethrow below.
            AdoTemplate.ExecuteScalar(CommandType.Text, SQLString, Me.CurrentParams)
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the INSERT text. The table name comes from FullTableName rather than being written
    ''' literally.
    ''' </summary>
    Private Function InsertSQL() As String
        ' InsertSQL takes no DTO and reads no data values. The only call in its text is
        ' FullTableName("nljrnlkm"), so for the same table name every insert sends the same
        ' statement, and only the parameter values differ from row to row. Insert calls it once
        ' per row, and the result is not cached between calls.
        Dim sql As String

        ' The column list holds 229 columns: 12 header columns, then seven groups of 31 numbered
        ' slots (7 x 31 = 217). A ? marker carries no name, so the Nth column, the Nth ? and the
        ' Nth parameter built in CreateParameters can only be matched by position. Adding,
        ' removing or reordering a column means changing all three together.
        sql = "INSERT INTO " & Me.FullTableName("nljrnlkm") & " (journal_no,slash,page_no,journal_type_lk,orig_journal,source_company,source_ledger,h_document_number,h_document_suffix,h_transaction_type,h_transaction_code,h_project_status," &
                  "document_num_suf01,document_num_suf02,document_num_suf03,document_num_suf04,document_num_suf05,document_num_suf06,document_num_suf07,document_num_suf08,document_num_suf09,document_num_suf10,document_num_suf11,document_num_suf12,document_num_suf13,document_num_suf14,document_num_suf15,document_num_suf16,document_num_suf17,document_num_suf18,document_num_suf19,document_num_suf20,document_num_suf21,document_num_suf22,document_num_suf23,document_num_suf24,document_num_suf25,document_num_suf26,document_num_suf27,document_num_suf28,document_num_suf29,document_num_suf30,document_num_suf31," &
                  "transaction_type01,transaction_type02,transaction_type03,transaction_type04,transaction_type05,transaction_type06,transaction_type07,transaction_type08,transaction_type09,transaction_type10,transaction_type11,transaction_type12,transaction_type13,transaction_type14,transaction_type15,transaction_type16,transaction_type17,transaction_type18,transaction_type19,transaction_type20,transaction_type21,transaction_type22,transaction_type23,transaction_type24,transaction_type25,transaction_type26,transaction_type27,transaction_type28,transaction_type29,transaction_type30,transaction_type31," &
                  "transaction_code01,transaction_code02,transaction_code03,transaction_code04,transaction_code05,transaction_code06,transaction_code07,transaction_code08,transaction_code09,transaction_code10,transaction_code11,transaction_code12,transaction_code13,transaction_code14,transaction_code15,transaction_code16,transaction_code17,transaction_code18,transaction_code19,transaction_code20,transaction_code21,transaction_code22,transaction_code23,transaction_code24,transaction_code25,transaction_code26,transaction_code27,transaction_code28,transaction_code29,transaction_code30,transaction_code31," &
                  "prev_pr_sequence01,prev_pr_sequence02,prev_pr_sequence03,prev_pr_sequence04,prev_pr_sequence05,prev_pr_sequence06,prev_pr_sequence07,prev_pr_sequence08,prev_pr_sequence09,prev_pr_sequence10,prev_pr_sequence11,prev_pr_sequence12,prev_pr_sequence13,prev_pr_sequence14,prev_pr_sequence15,prev_pr_sequence16,prev_pr_sequence17,prev_pr_sequence18,prev_pr_sequence19,prev_pr_sequence20,prev_pr_sequence21,prev_pr_sequence22,prev_pr_sequence23,prev_pr_sequence24,prev_pr_sequence25,prev_pr_sequence26,prev_pr_sequence27,prev_pr_sequence28,prev_pr_sequence29,prev_pr_sequence30,prev_pr_sequence31," &
                  "orig_pr_sequence01,orig_pr_sequence02,orig_pr_sequence03,orig_pr_sequence04,orig_pr_sequence05,orig_pr_sequence06,orig_pr_sequence07,orig_pr_sequence08,orig_pr_sequence09,orig_pr_sequence10,orig_pr_sequence11,orig_pr_sequence12,orig_pr_sequence13,orig_pr_sequence14,orig_pr_sequence15,orig_pr_sequence16,orig_pr_sequence17,orig_pr_sequence18,orig_pr_sequence19,orig_pr_sequence20,orig_pr_sequence21,orig_pr_sequence22,orig_pr_sequence23,orig_pr_sequence24,orig_pr_sequence25,orig_pr_sequence26,orig_pr_sequence27,orig_pr_sequence28,orig_pr_sequence29,orig_pr_sequence30,orig_pr_sequence31," &
                  "project_status01,project_status02,project_status03,project_status04,project_status05,project_status06,project_status07,project_status08,project_status09,project_status10,project_status11,project_status12,project_status13,project_status14,project_status15,project_status16,project_status17,project_status18,project_status19,project_status20,project_status21,project_status22,project_status23,project_status24,project_status25,project_status26,project_status27,project_status28,project_status29,project_status30,project_status31," &
                  "posting_type01,posting_type02,posting_type03,posting_type04,posting_type05,posting_type06,posting_type07,posting_type08,posting_type09,posting_type10,posting_type11,posting_type12,posting_type13,posting_type14,posting_type15,posting_type16,posting_type17,posting_type18,posting_type19,posting_type20,posting_type21,posting_type22,posting_type23,posting_type24,posting_type25,posting_type26,posting_type27,posting_type28,posting_type29,posting_type30,posting_type31) VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?" &
               " ,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?" &
               " ,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?" &
               " ,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?" &
               " ,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?" &
               " ,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

        ' The returned text still holds the positional ? markers. Insert hands it to
        ' ConvertParameterString together with CurrentParams, so the text that reaches
        ' ExecuteScalar is the converted string, not this one.
        Return sql
    End Function


    ''' <summary>
    ''' CreateParameters describes every parameter by name, DbType and maximum size, and it sets no
    ''' values; SetParameters supplies those later. Every parameter is DbType.String, including
    ''' slash and page_no, which the code computes from the integer PageNo. A parameter's position
    ''' in the set follows from the formula 12 + 31 x g + n, where n is the slot number and g is the
    ''' group index, counted from 0 for document_num_suf up to 6 for posting_type.
    ''' </summary>
    Private Function CreateParameters() As IDbParameters
        ' The builder exists only for the length of this method. Only the collection it returns
        ' leaves the method, and Insert stores that collection in CurrentParams.
        Dim builder As IDbParametersBuilder
        ' CreateDbParametersBuilder comes from the base class. Each Create() call below starts one
        ' parameter, and the chained Name, Type and Size calls describe it, so one line stands for
        ' one parameter.
        builder = CreateDbParametersBuilder()

        ' Parameters are created in exactly the order of the column list in InsertSQL, because
        ' that order is the only link between each parameter and its ? marker. SetParameters
        ' assigns values by name, so each name here must also match the name passed to
        ' SetStringParam there.
        builder.Create().Name("journal_no").Type(DbType.String).Size(10)
        ' Holds one character, either "/" or empty, as produced by Slash.
        builder.Create().Name("slash").Type(DbType.String).Size(1)
        ' Sized 4, which holds the four-digit text StringPageno returns for pageNo 1001 to 10000.
        ' A pageNo above 10000 yields five or more digits.
        builder.Create().Name("page_no").Type(DbType.String).Size(4)
        ' journal_type_lk is sized 3, the same as source_ledger, h_transaction_type and
        ' h_transaction_code. The DTO supplies it through the property JournalTypelk.
        builder.Create().Name("journal_type_lk").Type(DbType.String).Size(3)
        ' orig_journal is sized 10, the same width as journal_no, and its value is read from
        ' OriginalJournal rather than from a property named after the column.
        builder.Create().Name("orig_journal").Type(DbType.String).Size(10)
        ' source_company is the only parameter in the set sized 8. Every other parameter uses one
        ' of the widths 1, 3, 4, 10, 15 or 19.
        builder.Create().Name("source_company").Type(DbType.String).Size(8)
        ' source_ledger is the sixth parameter, and so it fills the sixth ? marker.
        builder.Create().Name("source_ledger").Type(DbType.String).Size(3)
        ' h_document_number is sized 15. Together with the 4 of h_document_suffix on the next
        ' line, this gives the 19 used for each document_num_suf slot.
        builder.Create().Name("h_document_number").Type(DbType.String).Size(15)
        ' h_document_suffix is sized 4, the same width as page_no.
        builder.Create().Name("h_document_suffix").Type(DbType.String).Size(4)
        ' h_transaction_type is the ninth parameter. Its width of 3 is repeated in each of the 31
        ' transaction_type slots.
        builder.Create().Name("h_transaction_type").Type(DbType.String).Size(3)
        ' h_transaction_code is the tenth parameter, and its width of 3 is repeated in the
        ' transaction_code group.
        builder.Create().Name("h_transaction_code").Type(DbType.String).Size(3)
        ' h_project_status is the twelfth and last header parameter. The numbered slots start at
        ' position 13, with document_num_suf01.
        builder.Create().Name("h_project_status").Type(DbType.String).Size(10)

        ' Sized 19, which is the 15 of h_document_number plus the 4 of h_document_suffix.
        builder.Create().Name("document_num_suf01").Type(DbType.String).Size(19)
        ' By the position formula, document_num_suf02 is parameter 12 + 0 + 2 = 14. Each later
        ' line in this group moves one position further on, up to document_num_suf31 at 43.
        builder.Create().Name("document_num_suf02").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf03").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf04").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf05").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf06").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf07").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf08").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf09").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf10").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf11").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf12").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf13").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf14").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf15").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf16").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf17").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf18").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf19").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf20").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf21").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf22").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf23").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf24").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf25").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf26").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf27").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf28").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf29").Type(DbType.String).Size(19)
        builder.Create().Name("document_num_suf30").Type(DbType.String).Size(19)
        ' document_num_suf31 closes the first group at parameter 43. The two-digit, zero-padded
        ' suffix 31 has to match both the column name in InsertSQL and the name string used in
        ' SetParameters.
        builder.Create().Name("document_num_suf31").Type(DbType.String).Size(19)

        ' Transaction type and code slots are sized 3, the same as h_transaction_type and
        ' h_transaction_code.
        builder.Create().Name("transaction_type01").Type(DbType.String).Size(3)
        ' The transaction_type group starts at parameter 44, because 12 header parameters plus 31
        ' document slots come before it. transaction_type02 here is therefore parameter 45.
        builder.Create().Name("transaction_type02").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type03").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type04").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type05").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type06").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type07").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type08").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type09").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type10").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type11").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type12").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type13").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type14").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type15").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type16").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type17").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type18").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type19").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type20").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type21").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type22").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type23").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type24").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type25").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type26").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type27").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type28").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type29").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_type30").Type(DbType.String).Size(3)
        ' transaction_type31 is parameter 12 + 31 + 31 = 74, the last one in the second group.
        builder.Create().Name("transaction_type31").Type(DbType.String).Size(3)

        ' transaction_code01 is parameter 12 + 31 x 2 + 1 = 75. Slot N of this group sits exactly
        ' 31 positions after slot N of transaction_type.
        builder.Create().Name("transaction_code01").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code02").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code03").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code04").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code05").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code06").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code07").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code08").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code09").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code10").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code11").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code12").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code13").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code14").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code15").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code16").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code17").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code18").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code19").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code20").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code21").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code22").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code23").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code24").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code25").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code26").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code27").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code28").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code29").Type(DbType.String).Size(3)
        builder.Create().Name("transaction_code30").Type(DbType.String).Size(3)
        ' transaction_code31 ends the third group at parameter 105.
        builder.Create().Name("transaction_code31").Type(DbType.String).Size(3)

        ' The previous and original sequence groups are both sized 10 per slot.
        builder.Create().Name("prev_pr_sequence01").Type(DbType.String).Size(10)
        ' prev_pr_sequence01 is parameter 12 + 31 x 3 + 1 = 106, so prev_pr_sequence02 on this
        ' line is 107.
        builder.Create().Name("prev_pr_sequence02").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence03").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence04").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence05").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence06").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence07").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence08").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence09").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence10").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence11").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence12").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence13").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence14").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence15").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence16").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence17").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence18").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence19").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence20").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence21").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence22").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence23").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence24").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence25").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence26").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence27").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence28").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence29").Type(DbType.String).Size(10)
        builder.Create().Name("prev_pr_sequence30").Type(DbType.String).Size(10)
        ' prev_pr_sequence31 is parameter 136. Inserting a parameter anywhere above this point
        ' would shift every later position, and each value would then fill the ? of a different
        ' column.
        builder.Create().Name("prev_pr_sequence31").Type(DbType.String).Size(10)

        ' orig_pr_sequence01 is parameter 12 + 31 x 4 + 1 = 137. Its width of 10 is the same as
        ' the matching prev_pr_sequence slot.
        builder.Create().Name("orig_pr_sequence01").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence02").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence03").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence04").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence05").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence06").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence07").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence08").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence09").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence10").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence11").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence12").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence13").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence14").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence15").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence16").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence17").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence18").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence19").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence20").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence21").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence22").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence23").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence24").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence25").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence26").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence27").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence28").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence29").Type(DbType.String).Size(10)
        builder.Create().Name("orig_pr_sequence30").Type(DbType.String).Size(10)
        ' orig_pr_sequence31 ends the fifth group at parameter 167.
        builder.Create().Name("orig_pr_sequence31").Type(DbType.String).Size(10)

        ' Project status slots are sized 10, the same as h_project_status.
        builder.Create().Name("project_status01").Type(DbType.String).Size(10)
        ' project_status01 is parameter 12 + 31 x 5 + 1 = 168, so project_status02 on this line is
        ' 169.
        builder.Create().Name("project_status02").Type(DbType.String).Size(10)
        builder.Create().Name("project_status03").Type(DbType.String).Size(10)
        builder.Create().Name("project_status04").Type(DbType.String).Size(10)
        builder.Create().Name("project_status05").Type(DbType.String).Size(10)
        builder.Create().Name("project_status06").Type(DbType.String).Size(10)
        builder.Create().Name("project_status07").Type(DbType.String).Size(10)
        builder.Create().Name("project_status08").Type(DbType.String).Size(10)
        builder.Create().Name("project_status09").Type(DbType.String).Size(10)
        builder.Create().Name("project_status10").Type(DbType.String).Size(10)
        builder.Create().Name("project_status11").Type(DbType.String).Size(10)
        builder.Create().Name("project_status12").Type(DbType.String).Size(10)
        builder.Create().Name("project_status13").Type(DbType.String).Size(10)
        builder.Create().Name("project_status14").Type(DbType.String).Size(10)
        builder.Create().Name("project_status15").Type(DbType.String).Size(10)
        builder.Create().Name("project_status16").Type(DbType.String).Size(10)
        builder.Create().Name("project_status17").Type(DbType.String).Size(10)
        builder.Create().Name("project_status18").Type(DbType.String).Size(10)
        builder.Create().Name("project_status19").Type(DbType.String).Size(10)
        builder.Create().Name("project_status20").Type(DbType.String).Size(10)
        builder.Create().Name("project_status21").Type(DbType.String).Size(10)
        builder.Create().Name("project_status22").Type(DbType.String).Size(10)
        builder.Create().Name("project_status23").Type(DbType.String).Size(10)
        builder.Create().Name("project_status24").Type(DbType.String).Size(10)
        builder.Create().Name("project_status25").Type(DbType.String).Size(10)
        builder.Create().Name("project_status26").Type(DbType.String).Size(10)
        builder.Create().Name("project_status27").Type(DbType.String).Size(10)
        builder.Create().Name("project_status28").Type(DbType.String).Size(10)
        builder.Create().Name("project_status29").Type(DbType.String).Size(10)
        builder.Create().Name("project_status30").Type(DbType.String).Size(10)
        ' project_status31 is parameter 198. Only the posting_type group comes after it.
        builder.Create().Name("project_status31").Type(DbType.String).Size(10)

        ' Each posting type slot holds a single character.
        builder.Create().Name("posting_type01").Type(DbType.String).Size(1)
        ' posting_type01 is parameter 12 + 31 x 6 + 1 = 199, so this second slot is parameter 200.
        builder.Create().Name("posting_type02").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type03").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type04").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type05").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type06").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type07").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type08").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type09").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type10").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type11").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type12").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type13").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type14").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type15").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type16").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type17").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type18").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type19").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type20").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type21").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type22").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type23").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type24").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type25").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type26").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type27").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type28").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type29").Type(DbType.String).Size(1)
        builder.Create().Name("posting_type30").Type(DbType.String).Size(1)
        ' posting_type31 is parameter 12 + 31 x 6 + 31 = 229, the last in the set. It has to pair
        ' with the last column in InsertSQL, posting_type31.
        builder.Create().Name("posting_type31").Type(DbType.String).Size(1)


        ' The returned collection holds 229 parameters (12 + 7 x 31) in creation order, which is
        ' the order the ? markers are filled.
        Return builder.GetParameters()
    End Function

    ''' <summary>
    ''' SetParameters passes NLjrnlk.PageNo as pgCount. The result is "/" only when that value is
    ''' above 1.
    ''' </summary>
    Private Overloads ReadOnly Property Slash(pgCount As Integer) As String
        Get
            ' This uses the same > 1 threshold as StringPageno, which keeps slash and page_no
            ' empty or filled together. A value of 1, 0 or any negative number gives "".
            If pgCount > 1 Then
                ' Assigning to the property's own name sets the value the getter returns, in the
                ' same way as in a Function. The getter reads nothing but its argument, so the
                ' same pgCount always gives the same result.
                Slash = "/"
            Else
                ' Here the result is an empty String rather than Nothing. For PageNo 1, for
                ' example, slash is given "".
                Slash = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Turns a page number into the page_no text, using the rule described inside the getter.
    ''' </summary>
    Private ReadOnly Property StringPageno(pageNo As Integer) As String
        Get
            ' Page 1 gives an empty page_no, and so does 0 or any negative value. Later pages are
            ' numbered from one less than pageNo and padded to three digits: pageNo 2 gives "001",
            ' pageNo 13 gives "012", pageNo 1000 gives "999" and pageNo 1001 gives "1000".
            If pageNo > 1 Then
                ' Format is the Visual Basic runtime function, and the "000" pattern pads with
                ' leading zeros but never cuts digits off. Because this branch needs pageNo > 1,
                ' pageNo - 1 is at least 1 here and cannot overflow. For example, pageNo 100 gives
                ' "099".
                StringPageno = Format(pageNo - 1, "000")
            Else
                ' Any pageNo of 1 or below lands here. This includes Integer.MinValue, since the
                ' subtraction above is never reached for such values.
                StringPageno = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Assigns a value to every parameter created in CreateParameters, one SetStringParam call per
    ''' name. Each name used here must be one that CreateParameters created.
    ''' </summary>
    Private Sub SetParameters(params As IDbParameters, NLjrnlk As NLjrnlkDDTO)
        ' SetParameters makes one SetStringParam call for each of the 229 parameter names. Each
        ' call receives only a name and a value. The params argument is not passed to any of them,
        ' so the instance state that Insert prepared has to be in place before this runs.
        Try
            ' Header values are written as the DTO holds them; only slash and page_no are
            ' computed.
            Me.SetStringParam("journal_no", NLjrnlk.JournalNo)
            ' slash and page_no are both derived from PageNo with the same > 1 test, so they are
            ' either both empty or both set. For example, PageNo 3 writes "/" and "002". Neither
            ' column is copied directly from a DTO property.
            Me.SetStringParam("slash", Slash(NLjrnlk.PageNo))
            ' page_no takes the same PageNo as slash on the line above. For example, PageNo 1
            ' writes "" to both columns, and PageNo 1001 writes "/" and "1000".
            Me.SetStringParam("page_no", StringPageno(NLjrnlk.PageNo))
            ' The DTO property names don't follow the column names letter for letter:
            ' JournalTypelk feeds journal_type_lk, and OriginalJournal feeds orig_journal. This
            ' block is the only place where each column is paired with its property.
            Me.SetStringParam("journal_type_lk", NLjrnlk.JournalTypelk)
            Me.SetStringParam("orig_journal", NLjrnlk.OriginalJournal)
            Me.SetStringParam("source_company", NLjrnlk.SourceCompany)
            Me.SetStringParam("source_ledger", NLjrnlk.SourceLedger)
            ' The h_ columns read properties whose names have no separators, Hdocumentnumber
            ' through Hprojectstatus. Each header value is passed through with no trimming or
            ' change in this method.
            Me.SetStringParam("h_document_number", NLjrnlk.Hdocumentnumber)
            Me.SetStringParam("h_document_suffix", NLjrnlk.Hdocumentsuffix)
            Me.SetStringParam("h_transaction_type", NLjrnlk.Htransactiontype)
            Me.SetStringParam("h_transaction_code", NLjrnlk.Htransactioncode)
            Me.SetStringParam("h_project_status", NLjrnlk.Hprojectstatus)

            ' Each numbered group writes slots 01 to 31 from the DTO property with the same
            ' number. Slot N of every group goes to the column ending in N.
            Me.SetStringParam("document_num_suf01", NLjrnlk.DocumentNumSuf01)
            ' The document_num_suf slots come directly from DocumentNumSuf01 to DocumentNumSuf31.
            ' Nothing in this method builds them from h_document_number and h_document_suffix.
            Me.SetStringParam("document_num_suf02", NLjrnlk.DocumentNumSuf02)
            Me.SetStringParam("document_num_suf03", NLjrnlk.DocumentNumSuf03)
            Me.SetStringParam("document_num_suf04", NLjrnlk.DocumentNumSuf04)
            Me.SetStringParam("document_num_suf05", NLjrnlk.DocumentNumSuf05)
            Me.SetStringParam("document_num_suf06", NLjrnlk.DocumentNumSuf06)
            Me.SetStringParam("document_num_suf07", NLjrnlk.DocumentNumSuf07)
            Me.SetStringParam("document_num_suf08", NLjrnlk.DocumentNumSuf08)
            Me.SetStringParam("document_num_suf09", NLjrnlk.DocumentNumSuf09)
            Me.SetStringParam("document_num_suf10", NLjrnlk.DocumentNumSuf10)
            Me.SetStringParam("document_num_suf11", NLjrnlk.DocumentNumSuf11)
            Me.SetStringParam("document_num_suf12", NLjrnlk.DocumentNumSuf12)
            Me.SetStringParam("document_num_suf13", NLjrnlk.DocumentNumSuf13)
            Me.SetStringParam("document_num_suf14", NLjrnlk.DocumentNumSuf14)
            Me.SetStringParam("document_num_suf15", NLjrnlk.DocumentNumSuf15)
            Me.SetStringParam("document_num_suf16", NLjrnlk.DocumentNumSuf16)
            Me.SetStringParam("document_num_suf17", NLjrnlk.DocumentNumSuf17)
            Me.SetStringParam("document_num_suf18", NLjrnlk.DocumentNumSuf18)
            Me.SetStringParam("document_num_suf19", NLjrnlk.DocumentNumSuf19)
            Me.SetStringParam("document_num_suf20", NLjrnlk.DocumentNumSuf20)
            Me.SetStringParam("document_num_suf21", NLjrnlk.DocumentNumSuf21)
            Me.SetStringParam("document_num_suf22", NLjrnlk.DocumentNumSuf22)
            Me.SetStringParam("document_num_suf23", NLjrnlk.DocumentNumSuf23)
            Me.SetStringParam("document_num_suf24", NLjrnlk.DocumentNumSuf24)
            Me.SetStringParam("document_num_suf25", NLjrnlk.DocumentNumSuf25)
            Me.SetStringParam("document_num_suf26", NLjrnlk.DocumentNumSuf26)
            Me.SetStringParam("document_num_suf27", NLjrnlk.DocumentNumSuf27)
            Me.SetStringParam("document_num_suf28", NLjrnlk.DocumentNumSuf28)
            Me.SetStringParam("document_num_suf29", NLjrnlk.DocumentNumSuf29)
            Me.SetStringParam("document_num_suf30", NLjrnlk.DocumentNumSuf30)
            ' DocumentNumSuf31 is the last document slot. Slots for which the DTO holds no value
            ' are still passed by one call each, like every other slot.
            Me.SetStringParam("document_num_suf31", NLjrnlk.DocumentNumSuf31)


            ' TransactionType01 to TransactionType31 fill the transaction_type slots.
            ' CreateParameters declared each of these with size 3.
            Me.SetStringParam("transaction_type01", NLjrnlk.TransactionType01)
            Me.SetStringParam("transaction_type02", NLjrnlk.TransactionType02)
            Me.SetStringParam("transaction_type03", NLjrnlk.TransactionType03)
            Me.SetStringParam("transaction_type04", NLjrnlk.TransactionType04)
            Me.SetStringParam("transaction_type05", NLjrnlk.TransactionType05)
            Me.SetStringParam("transaction_type06", NLjrnlk.TransactionType06)
            Me.SetStringParam("transaction_type07", NLjrnlk.TransactionType07)
            Me.SetStringParam("transaction_type08", NLjrnlk.TransactionType08)
            Me.SetStringParam("transaction_type09", NLjrnlk.TransactionType09)
            Me.SetStringParam("transaction_type10", NLjrnlk.TransactionType10)
            Me.SetStringParam("transaction_type11", NLjrnlk.TransactionType11)
            Me.SetStringParam("transaction_type12", NLjrnlk.TransactionType12)
            Me.SetStringParam("transaction_type13", NLjrnlk.TransactionType13)
            Me.SetStringParam("transaction_type14", NLjrnlk.TransactionType14)
            Me.SetStringParam("transaction_type15", NLjrnlk.TransactionType15)
            Me.SetStringParam("transaction_type16", NLjrnlk.TransactionType16)
            Me.SetStringParam("transaction_type17", NLjrnlk.TransactionType17)
            Me.SetStringParam("transaction_type18", NLjrnlk.TransactionType18)
            Me.SetStringParam("transaction_type19", NLjrnlk.TransactionType19)
            Me.SetStringParam("transaction_type20", NLjrnlk.TransactionType20)
            Me.SetStringParam("transaction_type21", NLjrnlk.TransactionType21)
            Me.SetStringParam("transaction_type22", NLjrnlk.TransactionType22)
            Me.SetStringParam("transaction_type23", NLjrnlk.TransactionType23)
            Me.SetStringParam("transaction_type24", NLjrnlk.TransactionType24)
            Me.SetStringParam("transaction_type25", NLjrnlk.TransactionType25)
            Me.SetStringParam("transaction_type26", NLjrnlk.TransactionType26)
            Me.SetStringParam("transaction_type27", NLjrnlk.TransactionType27)
            Me.SetStringParam("transaction_type28", NLjrnlk.TransactionType28)
            Me.SetStringParam("transaction_type29", NLjrnlk.TransactionType29)
            Me.SetStringParam("transaction_type30", NLjrnlk.TransactionType30)
            ' transaction_type31 is the last of this group. The transaction_code group that
            ' follows uses the same numbering, so slot N of each describes the same position N.
            Me.SetStringParam("transaction_type31", NLjrnlk.TransactionType31)

            ' TransactionCode01 to TransactionCode31 fill the transaction_code slots. These are
            ' parameters 75 to 105 in the order CreateParameters built.
            Me.SetStringParam("transaction_code01", NLjrnlk.TransactionCode01)
            Me.SetStringParam("transaction_code02", NLjrnlk.TransactionCode02)
            Me.SetStringParam("transaction_code03", NLjrnlk.TransactionCode03)
            Me.SetStringParam("transaction_code04", NLjrnlk.TransactionCode04)
            Me.SetStringParam("transaction_code05", NLjrnlk.TransactionCode05)
            Me.SetStringParam("transaction_code06", NLjrnlk.TransactionCode06)
            Me.SetStringParam("transaction_code07", NLjrnlk.TransactionCode07)
            Me.SetStringParam("transaction_code08", NLjrnlk.TransactionCode08)
            Me.SetStringParam("transaction_code09", NLjrnlk.TransactionCode09)
            Me.SetStringParam("transaction_code10", NLjrnlk.TransactionCode10)
            Me.SetStringParam("transaction_code11", NLjrnlk.TransactionCode11)
            Me.SetStringParam("transaction_code12", NLjrnlk.TransactionCode12)
            Me.SetStringParam("transaction_code13", NLjrnlk.TransactionCode13)
            Me.SetStringParam("transaction_code14", NLjrnlk.TransactionCode14)
            Me.SetStringParam("transaction_code15", NLjrnlk.TransactionCode15)
            Me.SetStringParam("transaction_code16", NLjrnlk.TransactionCode16)
            Me.SetStringParam("transaction_code17", NLjrnlk.TransactionCode17)
            Me.SetStringParam("transaction_code18", NLjrnlk.TransactionCode18)
            Me.SetStringParam("transaction_code19", NLjrnlk.TransactionCode19)
            Me.SetStringParam("transaction_code20", NLjrnlk.TransactionCode20)
            Me.SetStringParam("transaction_code21", NLjrnlk.TransactionCode21)
            Me.SetStringParam("transaction_code22", NLjrnlk.TransactionCode22)
            Me.SetStringParam("transaction_code23", NLjrnlk.TransactionCode23)
            Me.SetStringParam("transaction_code24", NLjrnlk.TransactionCode24)
            Me.SetStringParam("transaction_code25", NLjrnlk.TransactionCode25)
            Me.SetStringParam("transaction_code26", NLjrnlk.TransactionCode26)
            Me.SetStringParam("transaction_code27", NLjrnlk.TransactionCode27)
            Me.SetStringParam("transaction_code28", NLjrnlk.TransactionCode28)
            Me.SetStringParam("transaction_code29", NLjrnlk.TransactionCode29)
            Me.SetStringParam("transaction_code30", NLjrnlk.TransactionCode30)
            Me.SetStringParam("transaction_code31", NLjrnlk.TransactionCode31)

            ' The prev_pr_sequence values come from PrevPrSequence01 to PrevPrSequence31. The DTO
            ' drops the underscores that appear in the column names.
            Me.SetStringParam("prev_pr_sequence01", NLjrnlk.PrevPrSequence01)
            Me.SetStringParam("prev_pr_sequence02", NLjrnlk.PrevPrSequence02)
            Me.SetStringParam("prev_pr_sequence03", NLjrnlk.PrevPrSequence03)
            Me.SetStringParam("prev_pr_sequence04", NLjrnlk.PrevPrSequence04)
            Me.SetStringParam("prev_pr_sequence05", NLjrnlk.PrevPrSequence05)
            Me.SetStringParam("prev_pr_sequence06", NLjrnlk.PrevPrSequence06)
            Me.SetStringParam("prev_pr_sequence07", NLjrnlk.PrevPrSequence07)
            Me.SetStringParam("prev_pr_sequence08", NLjrnlk.PrevPrSequence08)
            Me.SetStringParam("prev_pr_sequence09", NLjrnlk.PrevPrSequence09)
            Me.SetStringParam("prev_pr_sequence10", NLjrnlk.PrevPrSequence10)
            Me.SetStringParam("prev_pr_sequence11", NLjrnlk.PrevPrSequence11)
            Me.SetStringParam("prev_pr_sequence12", NLjrnlk.PrevPrSequence12)
            Me.SetStringParam("prev_pr_sequence13", NLjrnlk.PrevPrSequence13)
            Me.SetStringParam("prev_pr_sequence14", NLjrnlk.PrevPrSequence14)
            Me.SetStringParam("prev_pr_sequence15", NLjrnlk.PrevPrSequence15)
            Me.SetStringParam("prev_pr_sequence16", NLjrnlk.PrevPrSequence16)
            Me.SetStringParam("prev_pr_sequence17", NLjrnlk.PrevPrSequence17)
            Me.SetStringParam("prev_pr_sequence18", NLjrnlk.PrevPrSequence18)
            Me.SetStringParam("prev_pr_sequence19", NLjrnlk.PrevPrSequence19)
            Me.SetStringParam("prev_pr_sequence20", NLjrnlk.PrevPrSequence20)
            Me.SetStringParam("prev_pr_sequence21", NLjrnlk.PrevPrSequence21)
            Me.SetStringParam("prev_pr_sequence22", NLjrnlk.PrevPrSequence22)
            Me.SetStringParam("prev_pr_sequence23", NLjrnlk.PrevPrSequence23)
            Me.SetStringParam("prev_pr_sequence24", NLjrnlk.PrevPrSequence24)
            Me.SetStringParam("prev_pr_sequence25", NLjrnlk.PrevPrSequence25)
            Me.SetStringParam("prev_pr_sequence26", NLjrnlk.PrevPrSequence26)
            Me.SetStringParam("prev_pr_sequence27", NLjrnlk.PrevPrSequence27)
            Me.SetStringParam("prev_pr_sequence28", NLjrnlk.PrevPrSequence28)
            Me.SetStringParam("prev_pr_sequence29", NLjrnlk.PrevPrSequence29)
            Me.SetStringParam("prev_pr_sequence30", NLjrnlk.PrevPrSequence30)
            Me.SetStringParam("prev_pr_sequence31", NLjrnlk.PrevPrSequence31)

            ' OrigPrSequence01 to OrigPrSequence31 fill the orig_pr_sequence slots. Each slot is
            ' declared with size 10, the same as its prev_pr_sequence counterpart.
            Me.SetStringParam("orig_pr_sequence01", NLjrnlk.OrigPrSequence01)
            Me.SetStringParam("orig_pr_sequence02", NLjrnlk.OrigPrSequence02)
            Me.SetStringParam("orig_pr_sequence03", NLjrnlk.OrigPrSequence03)
            Me.SetStringParam("orig_pr_sequence04", NLjrnlk.OrigPrSequence04)
            Me.SetStringParam("orig_pr_sequence05", NLjrnlk.OrigPrSequence05)
            Me.SetStringParam("orig_pr_sequence06", NLjrnlk.OrigPrSequence06)
            Me.SetStringParam("orig_pr_sequence07", NLjrnlk.OrigPrSequence07)
            Me.SetStringParam("orig_pr_sequence08", NLjrnlk.OrigPrSequence08)
            Me.SetStringParam("orig_pr_sequence09", NLjrnlk.OrigPrSequence09)
            Me.SetStringParam("orig_pr_sequence10", NLjrnlk.OrigPrSequence10)
            Me.SetStringParam("orig_pr_sequence11", NLjrnlk.OrigPrSequence11)
            Me.SetStringParam("orig_pr_sequence12", NLjrnlk.OrigPrSequence12)
            Me.SetStringParam("orig_pr_sequence13", NLjrnlk.OrigPrSequence13)
            Me.SetStringParam("orig_pr_sequence14", NLjrnlk.OrigPrSequence14)
            Me.SetStringParam("orig_pr_sequence15", NLjrnlk.OrigPrSequence15)
            Me.SetStringParam("orig_pr_sequence16", NLjrnlk.OrigPrSequence16)
            Me.SetStringParam("orig_pr_sequence17", NLjrnlk.OrigPrSequence17)
            Me.SetStringParam("orig_pr_sequence18", NLjrnlk.OrigPrSequence18)
            Me.SetStringParam("orig_pr_sequence19", NLjrnlk.OrigPrSequence19)
            Me.SetStringParam("orig_pr_sequence20", NLjrnlk.OrigPrSequence20)
            Me.SetStringParam("orig_pr_sequence21", NLjrnlk.OrigPrSequence21)
            Me.SetStringParam("orig_pr_sequence22", NLjrnlk.OrigPrSequence22)
            Me.SetStringParam("orig_pr_sequence23", NLjrnlk.OrigPrSequence23)
            Me.SetStringParam("orig_pr_sequence24", NLjrnlk.OrigPrSequence24)
            Me.SetStringParam("orig_pr_sequence25", NLjrnlk.OrigPrSequence25)
            Me.SetStringParam("orig_pr_sequence26", NLjrnlk.OrigPrSequence26)
            Me.SetStringParam("orig_pr_sequence27", NLjrnlk.OrigPrSequence27)
            Me.SetStringParam("orig_pr_sequence28", NLjrnlk.OrigPrSequence28)
            Me.SetStringParam("orig_pr_sequence29", NLjrnlk.OrigPrSequence29)
            Me.SetStringParam("orig_pr_sequence30", NLjrnlk.OrigPrSequence30)
            Me.SetStringParam("orig_pr_sequence31", NLjrnlk.OrigPrSequence31)

            ' ProjectStatus01 to ProjectStatus31 fill the project_status slots, and
            ' h_project_status above is set separately from Hprojectstatus.
            Me.SetStringParam("project_status01", NLjrnlk.ProjectStatus01)
            Me.SetStringParam("project_status02", NLjrnlk.ProjectStatus02)
            Me.SetStringParam("project_status03", NLjrnlk.ProjectStatus03)
            Me.SetStringParam("project_status04", NLjrnlk.ProjectStatus04)
            Me.SetStringParam("project_status05", NLjrnlk.ProjectStatus05)
            Me.SetStringParam("project_status06", NLjrnlk.ProjectStatus06)
            Me.SetStringParam("project_status07", NLjrnlk.ProjectStatus07)
            Me.SetStringParam("project_status08", NLjrnlk.ProjectStatus08)
            Me.SetStringParam("project_status09", NLjrnlk.ProjectStatus09)
            Me.SetStringParam("project_status10", NLjrnlk.ProjectStatus10)
            Me.SetStringParam("project_status11", NLjrnlk.ProjectStatus11)
            Me.SetStringParam("project_status12", NLjrnlk.ProjectStatus12)
            Me.SetStringParam("project_status13", NLjrnlk.ProjectStatus13)
            Me.SetStringParam("project_status14", NLjrnlk.ProjectStatus14)
            Me.SetStringParam("project_status15", NLjrnlk.ProjectStatus15)
            Me.SetStringParam("project_status16", NLjrnlk.ProjectStatus16)
            Me.SetStringParam("project_status17", NLjrnlk.ProjectStatus17)
            Me.SetStringParam("project_status18", NLjrnlk.ProjectStatus18)
            Me.SetStringParam("project_status19", NLjrnlk.ProjectStatus19)
            Me.SetStringParam("project_status20", NLjrnlk.ProjectStatus20)
            Me.SetStringParam("project_status21", NLjrnlk.ProjectStatus21)
            Me.SetStringParam("project_status22", NLjrnlk.ProjectStatus22)
            Me.SetStringParam("project_status23", NLjrnlk.ProjectStatus23)
            Me.SetStringParam("project_status24", NLjrnlk.ProjectStatus24)
            Me.SetStringParam("project_status25", NLjrnlk.ProjectStatus25)
            Me.SetStringParam("project_status26", NLjrnlk.ProjectStatus26)
            Me.SetStringParam("project_status27", NLjrnlk.ProjectStatus27)
            Me.SetStringParam("project_status28", NLjrnlk.ProjectStatus28)
            Me.SetStringParam("project_status29", NLjrnlk.ProjectStatus29)
            Me.SetStringParam("project_status30", NLjrnlk.ProjectStatus30)
            Me.SetStringParam("project_status31", NLjrnlk.ProjectStatus31)

            ' PostingType01 to PostingType31 fill the one-character posting_type slots, which are
            ' the last 31 parameters in the set.
            Me.SetStringParam("posting_type01", NLjrnlk.PostingType01)
            Me.SetStringParam("posting_type02", NLjrnlk.PostingType02)
            Me.SetStringParam("posting_type03", NLjrnlk.PostingType03)
            Me.SetStringParam("posting_type04", NLjrnlk.PostingType04)
            Me.SetStringParam("posting_type05", NLjrnlk.PostingType05)
            Me.SetStringParam("posting_type06", NLjrnlk.PostingType06)
            Me.SetStringParam("posting_type07", NLjrnlk.PostingType07)
            Me.SetStringParam("posting_type08", NLjrnlk.PostingType08)
            Me.SetStringParam("posting_type09", NLjrnlk.PostingType09)
            Me.SetStringParam("posting_type10", NLjrnlk.PostingType10)
            Me.SetStringParam("posting_type11", NLjrnlk.PostingType11)
            Me.SetStringParam("posting_type12", NLjrnlk.PostingType12)
            Me.SetStringParam("posting_type13", NLjrnlk.PostingType13)
            Me.SetStringParam("posting_type14", NLjrnlk.PostingType14)
            Me.SetStringParam("posting_type15", NLjrnlk.PostingType15)
            Me.SetStringParam("posting_type16", NLjrnlk.PostingType16)
            Me.SetStringParam("posting_type17", NLjrnlk.PostingType17)
            Me.SetStringParam("posting_type18", NLjrnlk.PostingType18)
            Me.SetStringParam("posting_type19", NLjrnlk.PostingType19)
            Me.SetStringParam("posting_type20", NLjrnlk.PostingType20)
            Me.SetStringParam("posting_type21", NLjrnlk.PostingType21)
            Me.SetStringParam("posting_type22", NLjrnlk.PostingType22)
            Me.SetStringParam("posting_type23", NLjrnlk.PostingType23)
            Me.SetStringParam("posting_type24", NLjrnlk.PostingType24)
            Me.SetStringParam("posting_type25", NLjrnlk.PostingType25)
            Me.SetStringParam("posting_type26", NLjrnlk.PostingType26)
            Me.SetStringParam("posting_type27", NLjrnlk.PostingType27)
            Me.SetStringParam("posting_type28", NLjrnlk.PostingType28)
            Me.SetStringParam("posting_type29", NLjrnlk.PostingType29)
            Me.SetStringParam("posting_type30", NLjrnlk.PostingType30)
            ' This is the last of the 229 assignments, and it pairs with the last parameter that
            ' CreateParameters created.
            Me.SetStringParam("posting_type31", NLjrnlk.PostingType31)


        Catch ex As Exception
            ' The exception goes back to Insert, whose own catch rethrows it again. The caller
            ' therefore gets the original exception, and ExecuteScalar does not run on that call.
            Throw
        End Try
    End Sub
   
End Class
End Namespace
