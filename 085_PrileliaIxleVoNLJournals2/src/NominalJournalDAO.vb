' Stores and reads nominal ledger journals as pages of ten detail slots in the main journal table,
' with optional side tables for project codes, VAT registers, multi-currency rates, GV indicators,
' analysis codes, link rows and extended text. SaveJournal builds all five parameter sets and
' their insert statements and fills the header parameters once. It then feeds detail lines ten at
' a time through SetDetailParameters, writes each full page with SetParametersRequired,
' ExecuteInsert and UpdateDA1169, and pads the last page with blank slots. The parameter sets live
' in shared fields, so the Set methods and ExecuteInsert only work after SaveJournal has created
' them. GetUnpostedJournal rebuilds a journal from its page rows and side tables, GetPostedJournal
' maps posted transaction rows back into journal lines, and DeleteBatch clears one journal from
' the tables.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.NLJournals2.DAO
Imports Spring.Data.Common

Partial Public Class NominalJournalDAO
    Inherits FinanceBatchDAO
    Implements INominalJournalDAO
    ''' <summary>
    ''' Collaborators injected through the properties below. The extended text, analysis, link and
    ''' register DAOs are called at save, read and delete time, and the fixed-rate object supplies
    ''' the Y/N fixed-rate flags for posted lines.
    ''' </summary>
    Private _CegTextDAO As ICegtextDAO
    Private _FixRateIndicator As IFixRateIndicator
    Private _NLAnalDAO As INLAnalDAO
    Private _NLjrnlkDDAO As INLjrnlkDDAO
    Private _NLJRegDAO As INLJRegDAO

    ''' <summary>
    ''' Supplies the company name for the posted VAT register lookup and, when NLDOCNL is set, for
    ''' the link row written for each page.
    ''' </summary>
    Private _CurrentCompanyNameProvider As Prilelia.API.Types.Interfaces.ICurrentCompanyNameProvider
    ''' <summary>
    ''' The GV parameter set and its insert text are created in SaveJournal. SetItemParameters,
    ''' SetDetailParameters and SetParametersRequired then fill the parameters before ExecuteInsert
    ''' runs the statement, so these fields hold state between those calls for the journal being
    ''' saved.
    ''' </summary>
    Private _paramsGv As IDbParameters
    Private _insSqlGv As String

#Region "Properties"

    ''' <summary>
    ''' DeleteBatch always calls this DAO without a null check. SaveJournal, GetUnpostedJournal and
    ''' GetPostedJournal call it when DA0583 is on, so it must be set before any of those calls.
    ''' </summary>
    Public Property CegTextDAO() As ICegtextDAO
        Get
            Return _CegTextDAO
        End Get
        Set(ByVal value As ICegtextDAO)
            _CegTextDAO = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to the unposted result extractor. In CopyFromNLTransaction it is loaded with NLFIXIND
    ''' before its two fixed-rate flags are read as Y or N.
    ''' </summary>
    Public Property FixRateIndicator() As IFixRateIndicator
        Get
            Return _FixRateIndicator
        End Get
        Set(ByVal value As IFixRateIndicator)
            _FixRateIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' Receives one analysis-code row per saved detail line that has codes; see
    ''' InsertDetailAnalysisCodes.
    ''' </summary>
    Public Property NLAnalDAO() As INLAnalDAO
        Get
            Return _NLAnalDAO
        End Get
        Set(ByVal value As INLAnalDAO)
            _NLAnalDAO = value
        End Set
    End Property

    ''' <summary>
    ''' Writes one link row for each page that UpdateDA1169 handles, when DA1169 or DA1170 is on.
    ''' </summary>
    Public Property NLjrnlkDDAO() As INLjrnlkDDAO
        Get
            Return _NLjrnlkDDAO
        End Get
        Set(ByVal value As INLjrnlkDDAO)
            _NLjrnlkDDAO = value
        End Set
    End Property

    ''' <summary>
    ''' Gets an unposted register row at save time when NLSEQJRN is set, and is always asked to
    ''' delete a journal's rows in DeleteBatch.
    ''' </summary>
    Public Property NLJRegDAO() As INLJRegDAO
        Get
            Return _NLJRegDAO
        End Get
        Set(ByVal value As INLJRegDAO)
            _NLJRegDAO = value
        End Set
    End Property

    Public Property CurrentCompanyNameProvider() As Prilelia.API.Types.Interfaces.ICurrentCompanyNameProvider
        Get
            Return _CurrentCompanyNameProvider
        End Get
        Set(ByVal value As Prilelia.API.Types.Interfaces.ICurrentCompanyNameProvider)
            _CurrentCompanyNameProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Separator written to the slash columns. Page 1 gets an empty string and every later page
    ''' gets "/", so pages 2 and 7 both give "/".
    ''' </summary>
    Private ReadOnly Property Slash(ByVal pgCount As Integer) As String
        Get
            Return If(pgCount > 1, "/", "")
        End Get
    End Property

    ''' <summary>
    ''' Page suffix written to page_no. Page 1 is blank, and page n is n-1 zero-padded to three
    ''' digits, so page 2 gives "001" and page 12 gives "011". Together with Slash this leaves the
    ''' first page of every journal with a blank slash and blank page_no, which GetUnpostedJournals
    ''' filters on.
    ''' </summary>
    Private ReadOnly Property StringPageno(ByVal pageNo As Integer) As String
        Get
            Return If(pageNo > 1, Format$(pageNo - 1, "000"), "")
        End Get
    End Property

    ''' <summary>
    ''' Column the inherited batch logic uses to identify a journal.
    ''' </summary>
    Protected Overrides ReadOnly Property BatchNoField() As String
        Get
            Return "journal_no"
        End Get
    End Property

    ''' <summary>
    ''' Main table holding one row per ten-slot page; this and the other table properties pass a
    ''' base table name through FullTableName.
    ''' </summary>
    Protected Overrides ReadOnly Property TableName() As String
        Get
            Return FullTableName("nljrnm")
        End Get
    End Property

    Protected Overrides ReadOnly Property AuditTableName() As String
        Get
            Return FullTableName("nljregm")
        End Get
    End Property

    Protected Overrides ReadOnly Property ProjectTable() As String
        Get
            Return FullTableName("prjxm")
        End Get
    End Property

    Protected Overrides ReadOnly Property DA0370Table() As String
        Get
            Return FullTableName("nljrngm")
        End Get
    End Property

    ''' <summary>
    ''' Posted VAT register table read by GetPostedVATRegister, separate from the unposted register
    ''' in DA0370Table.
    ''' </summary>
    Protected ReadOnly Property DA0370PostedVatTable() As String
        Get
            Return FullTableName("cevatrgm")
        End Get
    End Property

    Protected Overrides ReadOnly Property DA0659Table() As String
        Get
            Return FullTableName("nljrnem")
        End Get
    End Property

    Protected ReadOnly Property NLAnalysisCodesTable() As String
        Get
            Return FullTableName("nlanalm")
        End Get
    End Property

    ''' <summary>
    ''' Link table written through NLjrnlkDDAO in UpdateDA1169 and cleared by DeleteDa1169.
    ''' </summary>
    Public ReadOnly Property DA1169Table() As String
        Get
            Return FullTableName("nljrnlkm")
        End Get
    End Property
    ''' <summary>
    ''' Holds one row of per-slot GV indicators for each page when NLVATLINES is on; written by
    ''' ExecuteInsert, outer-joined in GetSQL and cleared by DeleteGVTable.
    ''' </summary>
    Public ReadOnly Property GVTable() As String
        Get
            Return FullTableName("nljrngvm")
        End Get
    End Property
    ''' <summary>
    ''' Posted link table, left-joined to NLtranmTable on transaction_group and seq when DA1170 is
    ''' on.
    ''' </summary>
    Public ReadOnly Property NLtranLTable() As String
        Get
            Return FullTableName("nltranlkm")
        End Get
    End Property

    Public ReadOnly Property NLtranmTable() As String
        Get
            Return FullTableName("nltranm")
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New(1)
    End Sub

    ''' <summary>
    ''' Builds the filler detail used to pad a short last page to ten slots. With DA0659 off, the
    ''' rate is set to 1 so padding slots get exchange_rate 1. With DA0659 on, SetDetailParameters
    ''' writes 1 for empty lines itself.
    ''' </summary>
    Protected Overrides Function CreateBlankDetail() As Financial.IFinancialTransDetail
        Dim nljournalDetailDTO = New NLJournalDetailDTO With {.IsEmptyLine = True}
        If Not ProjectConfig.DA0659 Then
            nljournalDetailDTO.TransBaseExcRate = 1
        End If
        Return nljournalDetailDTO
    End Function

    ''' <summary>
    ''' Both overrides do nothing for journals; header values come from SetItemParameters and
    ''' SetParametersRequired instead.
    ''' </summary>
    Protected Overrides Sub InsertAuditData(finBatch As Financial.IFinancialBatch)

    End Sub

    Protected Overrides Sub SetBatchParameters(finBatch As Financial.IFinancialBatch)

    End Sub

    ''' <summary>
    ''' Fills the header columns that are the same on every page of the journal. SaveJournal calls
    ''' it once before the detail loop. SetParametersRequired then overwrites the page-dependent
    ''' values (slash, page number, line counts, totals) for each page. The DA0370, project and GV
    ''' header parameters are filled only under the switches that guard them elsewhere.
    ''' </summary>
    Protected Overrides Sub SetItemParameters(ByVal transItem As Financial.IFinancialTransItem, ByVal pageNo As Integer)
        Dim nlItem As NLJournalDTO = transItem

        ParamsBat("@journal_no").Value = nlItem.ItemNo
        ParamsBat("@slash").Value = Slash(pageNo)
        ParamsBat("@action_indicator").Value = nlItem.ActionIndicator.GetValueOrDefault()
        ParamsBat("@transaction_group").Value = nlItem.TransactionGroup.GetValueOrDefault()
        ParamsBat("@nlyear").Value = nlItem.YearIndicator.GetValueOrDefault()
        ParamsBat("@analysis1").Value = nlItem.AnalysisCodes.Code1.GetValueOrDefault()
        ParamsBat("@analysis2").Value = nlItem.AnalysisCodes.Code2.GetValueOrDefault()
        ParamsBat("@analysis3").Value = nlItem.AnalysisCodes.Code3.GetValueOrDefault()
        ' The dates cross over: EffectiveDate goes to the dated column and Dated goes to
        ' transdate. A missing date is sent as DBNull rather than a default date.
        ParamsBat("@dated").Value = If(nlItem.EffectiveDate.HasValue = False, DBNull.Value, nlItem.EffectiveDate)
        ParamsBat("@transdate").Value = If(nlItem.Dated.HasValue = False, DBNull.Value, nlItem.Dated)
        ParamsBat("@expiry_date").Value = If(nlItem.ExpiryDate.HasValue = False, DBNull.Value, nlItem.ExpiryDate)
        ParamsBat("@narrative").Value = nlItem.Description.GetValueOrDefault()
        ParamsBat("@group_journal").Value = nlItem.GroupIndicator.GetValueOrDefault()
        ' A hold indicator of "N" is stored as a single space, any other value is stored as given,
        ' and a missing one becomes an empty string.
        Dim hold_indicator = nlItem.HoldIndicator.GetValueOrDefault("")
        ParamsBat("@hold_indicator").Value = If(hold_indicator = "N", " ", hold_indicator)
        ParamsBat("@interco_flag").Value = nlItem.IntercompanyFlag.GetValueOrDefault()
        ' period_entered is always blank; the entered period goes into period_indicator instead.
        ParamsBat("@period_entered").Value = String.Empty
        ParamsBat("@period_indicator").Value = nlItem.EnteredPeriod.GetValueOrDefault()
        ParamsBat("@journal_type").Value = nlItem.JournalType.GetValueOrDefault()
        ParamsBat("@source1").Value = nlItem.Source1.GetValueOrDefault()
        ParamsBat("@source2").Value = nlItem.Source2.GetValueOrDefault()

        ' The unposted VAT register is repeated on each page row, keyed by the same journal number
        ' and page identifiers as the main row.
        If ProjectConfig.DA0370 Then
            Params370("@journal_no").Value = nlItem.ItemNo
            Params370("@vat_register").Value = nlItem.VATRegister.GetValueOrDefault()
        End If

        If SageConfig.GetBool("PR_INSTAL") Then
            ParamsPr("@jrn_num").Value = nlItem.ItemNo
            ' Set to the slash text here. SetParametersRequired replaces page_num with the
            ' zero-padded page suffix when PR_INSTAL reads "YES".
            ParamsPr("@page_num").Value = Slash(pageNo)
        End If

        If SageConfig.GetBool("NLVATLINES", False) Then
            _paramsGv("@journal_no").Value = nlItem.ItemNo
        End If
    End Sub

    ''' <summary>
    ''' Unposted VAT register insert. journal_no and vat_register come from SetItemParameters; slash
    ''' and page_no are set for each page by SetParametersRequired.
    ''' </summary>
    Protected Overrides Function InsertSqlDA370() As String
        Dim sql = "INSERT INTO " & DA0370Table & " (journal_no, slash, page_no, vat_register)"
        Dim values As String = " VALUES (  @journal_no,@slash,@page_no,@vat_register " & " )"
        Return sql & values
    End Function

    ''' <summary>
    ''' Only the first ten indicator columns are bound; gorv11 to gorv31 are filled with empty
    ''' strings. The positional ? markers bind in the order CreateGVParameters creates its
    ''' parameters (ten indicators, then journal_no, page_no, slash), so that order must match this
    ''' column list.
    ''' </summary>
    Private Function InsertSqlGV() As String
        Dim sql = "INSERT INTO " & GVTable & _
            " ( gorv01,gorv02,gorv03,gorv04,gorv05,gorv06,gorv07,gorv08,gorv09,gorv10,gorv11,gorv12,gorv13,gorv14,gorv15,gorv16,gorv17,gorv18,gorv19,gorv20,gorv21,gorv22,gorv23,gorv24,gorv25,gorv26,gorv27,gorv28,gorv29,gorv30,gorv31,journal_no,page_no,slash)"

        Dim parameters As String = " VALUES ( ?,?,?,?,?,?,?,?,?,?,'','','','','','','','','','','','','','','','','','','','','',?,?,?)"

        Return sql & parameters
    End Function

    ''' <summary>
    ''' Builds the named-parameter insert for one ten-slot page of the main table, so each column
    ''' needs a same-named parameter from CreateParameters. For SageConfig.Sage500Version 6 or
    ''' higher it adds last_line_key and ten line_key columns. CreateParameters, SetDetailParameters
    ''' and SetParametersRequired use the same version test, so all four places must change
    ''' together.
    ''' </summary>
    Protected Overrides Function InsertSQL() As String
        Dim paramsVals As String
        Dim sql = "INSERT INTO " & TableName & _
            "( action_indicator,analysis1,analysis2,analysis3,curr_code01,curr_code02,curr_code03,curr_code04,curr_code05,curr_code06,curr_code07,curr_code08,curr_code09,curr_code10,curr_freq01,curr_freq02,curr_freq03,curr_freq04,curr_freq05,curr_freq06,curr_freq07,curr_freq08,curr_freq09,curr_freq10,curr_type01,curr_type02,curr_type03,curr_type04,curr_type05,curr_type06,curr_type07,curr_type08,curr_type09,curr_type10,dated,exchange_rate01,exchange_rate02,exchange_rate03,exchange_rate04,exchange_rate05,exchange_rate06,exchange_rate07,exchange_rate08,exchange_rate09,exchange_rate10,expiry_date,fix_rate_ind01,fix_rate_ind02,fix_rate_ind03,fix_rate_ind04,fix_rate_ind05,fix_rate_ind06,fix_rate_ind07,fix_rate_ind08,fix_rate_ind09,fix_rate_ind10,group_journal,hold_indicator,interco_flag,journal_no,journal_type,line_amounts01,line_amounts02,line_amounts03,line_amounts04,line_amounts05,line_amounts06,line_amounts07,line_amounts08,line_amounts09,line_amounts10,line_narrative01,line_narrative02,line_narrative03,line_narrative04,line_narrative05,line_narrative06,line_narrative07,line_narrative08,line_narrative09,line_narrative10,line_vat_amts01,line_vat_amts02,line_vat_amts03,line_vat_amts04,line_vat_amts05,line_vat_amts06,line_vat_amts07,line_vat_amts08,line_vat_amts09,line_vat_amts10,line_vatcodes01,line_vatcodes02,line_vatcodes03,line_vatcodes04,line_vatcodes05,line_vatcodes06,line_vatcodes07,line_vatcodes08,line_vatcodes09,line_vatcodes10,multidiv01,multidiv02,multidiv03,multidiv04,multidiv05,multidiv06,multidiv07,multidiv08,multidiv09,multidiv10,narrative,nlyear,no_of_lines,nominal_codes01,nominal_codes02,nominal_codes03,nominal_codes04,nominal_codes05,nominal_codes06,nominal_codes07,nominal_codes08,nominal_codes09,nominal_codes10,page_no,period_entered,period_indicator,report_amount01,report_amount02,report_amount03,report_amount04,report_amount05,report_amount06,report_amount07,report_amount08,report_amount09,report_amount10,rept_curr_cd01,rept_curr_cd02,rept_curr_cd03,rept_curr_cd04,rept_curr_cd05,rept_curr_cd06,rept_curr_cd07,rept_curr_cd08,rept_curr_cd09,rept_curr_cd10,revalue_status01,revalue_status02,revalue_status03,revalue_status04,revalue_status05,revalue_status06,revalue_status07,revalue_status08,revalue_status09,revalue_status10,slash,source1,source2,total_credits,total_debits,total_no_of_lines,trans_amount01,trans_amount02,trans_amount03,trans_amount04,trans_amount05,trans_amount06,trans_amount07,trans_amount08,trans_amount09,trans_amount10,transaction_group,transdate"
        If SageConfig.Sage500Version >= 6 Then
            sql = sql & ",last_line_key,line_key01,line_key02,line_key03,line_key04,line_key05,line_key06,line_key07,line_key08,line_key09,line_key10)"
            paramsVals = " VALUES (@action_indicator,@analysis1,@analysis2,@analysis3,@curr_code01,@curr_code02,@curr_code03,@curr_code04,@curr_code05,@curr_code06,@curr_code07 ,@curr_code08,@curr_code09,@curr_code10,@curr_freq01,@curr_freq02,@curr_freq03,@curr_freq04,@curr_freq05,@curr_freq06,@curr_freq07,@curr_freq08,@curr_freq09,@curr_freq10,@curr_type01,@curr_type02,@curr_type03,@curr_type04,@curr_type05,@curr_type06,@curr_type07,@curr_type08,@curr_type09,@curr_type10,@dated,@exchange_rate01,@exchange_rate02,@exchange_rate03,@exchange_rate04,@exchange_rate05,@exchange_rate06,@exchange_rate07,@exchange_rate08,@exchange_rate09,@exchange_rate10,@expiry_date,@fix_rate_ind01,@fix_rate_ind02,@fix_rate_ind03,@fix_rate_ind04,@fix_rate_ind05,@fix_rate_ind06,@fix_rate_ind07,@fix_rate_ind08,@fix_rate_ind09,@fix_rate_ind10,@group_journal,@hold_indicator,@interco_flag,@journal_no,@journal_type,@line_amounts01,@line_amounts02,@line_amounts03,@line_amounts04,@line_amounts05,@line_amounts06,@line_amounts07,@line_amounts08,@line_amounts09,@line_amounts10,@line_narrative01,@line_narrative02,@line_narrative03,@line_narrative04,@line_narrative05,@line_narrative06,@line_narrative07,@line_narrative08,@line_narrative09,@line_narrative10,@line_vat_amts01,@line_vat_amts02,@line_vat_amts03,@line_vat_amts04,@line_vat_amts05,@line_vat_amts06,@line_vat_amts07,@line_vat_amts08,@line_vat_amts09,@line_vat_amts10,@line_vatcodes01,@line_vatcodes02,@line_vatcodes03,@line_vatcodes04,@line_vatcodes05,@line_vatcodes06,@line_vatcodes07,@line_vatcodes08,@line_vatcodes09,@line_vatcodes10,@multidiv01,@multidiv02,@multidiv03,@multidiv04,@multidiv05,@multidiv06,@multidiv07,@multidiv08,@multidiv09,@multidiv10,@narrative,@nlyear,@no_of_lines,@nominal_codes01,@nominal_codes02,@nominal_codes03,@nominal_codes04,@nominal_codes05,@nominal_codes06,@nominal_codes07,@nominal_codes08,@nominal_codes09,@nominal_codes10,@page_no,@period_entered,@period_indicator,@report_amount01,@report_amount02,@report_amount03,@report_amount04,@report_amount05,@report_amount06,@report_amount07,@report_amount08,@report_amount09,@report_amount10,@rept_curr_cd01,@rept_curr_cd02,@rept_curr_cd03,@rept_curr_cd04,@rept_curr_cd05,@rept_curr_cd06,@rept_curr_cd07,@rept_curr_cd08,@rept_curr_cd09,@rept_curr_cd10,@revalue_status01,@revalue_status02,@revalue_status03,@revalue_status04,@revalue_status05,@revalue_status06,@revalue_status07,@revalue_status08,@revalue_status09,@revalue_status10,@slash,@source1,@source2,@total_credits,@total_debits,@total_no_of_lines,@trans_amount01,@trans_amount02,@trans_amount03,@trans_amount04,@trans_amount05,@trans_amount06,@trans_amount07,@trans_amount08,@trans_amount09,@trans_amount10,@transaction_group,@transdate" & ",@last_line_key,@line_key01,@line_key02,@line_key03,@line_key04,@line_key05,@line_key06,@line_key07,@line_key08,@line_key09,@line_key10)"
        Else
            sql = sql & ")"
            paramsVals = " VALUES (@action_indicator,@analysis1,@analysis2,@analysis3,@curr_code01,@curr_code02,@curr_code03,@curr_code04,@curr_code05,@curr_code06,@curr_code07 ,@curr_code08,@curr_code09,@curr_code10,@curr_freq01,@curr_freq02,@curr_freq03,@curr_freq04,@curr_freq05,@curr_freq06,@curr_freq07,@curr_freq08,@curr_freq09,@curr_freq10,@curr_type01,@curr_type02,@curr_type03,@curr_type04,@curr_type05,@curr_type06,@curr_type07,@curr_type08,@curr_type09,@curr_type10,@dated,@exchange_rate01,@exchange_rate02,@exchange_rate03,@exchange_rate04,@exchange_rate05,@exchange_rate06,@exchange_rate07,@exchange_rate08,@exchange_rate09,@exchange_rate10,@expiry_date,@fix_rate_ind01,@fix_rate_ind02,@fix_rate_ind03,@fix_rate_ind04,@fix_rate_ind05,@fix_rate_ind06,@fix_rate_ind07,@fix_rate_ind08,@fix_rate_ind09,@fix_rate_ind10,@group_journal,@hold_indicator,@interco_flag,@journal_no,@journal_type,@line_amounts01,@line_amounts02,@line_amounts03,@line_amounts04,@line_amounts05,@line_amounts06,@line_amounts07,@line_amounts08,@line_amounts09,@line_amounts10,@line_narrative01,@line_narrative02,@line_narrative03,@line_narrative04,@line_narrative05,@line_narrative06,@line_narrative07,@line_narrative08,@line_narrative09,@line_narrative10,@line_vat_amts01,@line_vat_amts02,@line_vat_amts03,@line_vat_amts04,@line_vat_amts05,@line_vat_amts06,@line_vat_amts07,@line_vat_amts08,@line_vat_amts09,@line_vat_amts10,@line_vatcodes01,@line_vatcodes02,@line_vatcodes03,@line_vatcodes04,@line_vatcodes05,@line_vatcodes06,@line_vatcodes07,@line_vatcodes08,@line_vatcodes09,@line_vatcodes10,@multidiv01,@multidiv02,@multidiv03,@multidiv04,@multidiv05,@multidiv06,@multidiv07,@multidiv08,@multidiv09,@multidiv10,@narrative,@nlyear,@no_of_lines,@nominal_codes01,@nominal_codes02,@nominal_codes03,@nominal_codes04,@nominal_codes05,@nominal_codes06,@nominal_codes07,@nominal_codes08,@nominal_codes09,@nominal_codes10,@page_no,@period_entered,@period_indicator,@report_amount01,@report_amount02,@report_amount03,@report_amount04,@report_amount05,@report_amount06,@report_amount07,@report_amount08,@report_amount09,@report_amount10,@rept_curr_cd01,@rept_curr_cd02,@rept_curr_cd03,@rept_curr_cd04,@rept_curr_cd05,@rept_curr_cd06,@rept_curr_cd07,@rept_curr_cd08,@rept_curr_cd09,@rept_curr_cd10,@revalue_status01,@revalue_status02,@revalue_status03,@revalue_status04,@revalue_status05,@revalue_status06,@revalue_status07,@revalue_status08,@revalue_status09,@revalue_status10,@slash,@source1,@source2,@total_credits,@total_debits,@total_no_of_lines,@trans_amount01,@trans_amount02,@trans_amount03,@trans_amount04,@trans_amount05,@trans_amount06,@trans_amount07,@trans_amount08,@trans_amount09,@trans_amount10,@transaction_group,@transdate" & ")"
        End If

        Return sql & paramsVals
    End Function

    ''' <summary>
    ''' Builds the multi-currency rate insert with positional ? markers. Version 6 or higher
    ''' identifies the page by journal_no, slash and page_no; older versions use the single
    ''' journal_key built in SetParametersRequired. Each of the eight column groups has 31 slots,
    ''' but only the first ten take parameters. The other 21 are filled with ' ' in operator groups
    ''' and 0.00 in rate groups.
    ''' </summary>
    Protected Overrides Function InsertSQLDA0659() As String
        Dim sql = "INSERT INTO " & DA0659Table & " ( "
        Dim paramVals As String
        If SageConfig.Sage500Version >= 6 Then
            sql = sql & " journal_no, slash, page_no, "
            paramVals = " VALUES (?, ?, ?,"
        Else
            sql = sql & " journal_key,"
            paramVals = " VALUES (?,"
        End If

        sql = sql & [String].Concat( _
      "  rep_op101,rep_op102,rep_op103,rep_op104,rep_op105,rep_op106,rep_op107,rep_op108,rep_op109,rep_op110,rep_op111,rep_op112,", _
      "rep_op113,rep_op114,rep_op115,rep_op116,rep_op117,rep_op118,rep_op119,rep_op120,rep_op121,rep_op122,rep_op123,rep_op124,", _
      "rep_op125,rep_op126,rep_op127,rep_op128,rep_op129,rep_op130,rep_op131,rep_op201,rep_op202,rep_op203,rep_op204,rep_op205,", _
      "rep_op206,rep_op207,rep_op208,rep_op209,rep_op210,rep_op211,rep_op212,rep_op213,rep_op214,rep_op215,rep_op216,rep_op217,", _
      "rep_op218,rep_op219,rep_op220,rep_op221,rep_op222,rep_op223,rep_op224,rep_op225,rep_op226,rep_op227,rep_op228,rep_op229,", _
      "rep_op230,rep_op231,rep_rate101,rep_rate102,rep_rate103,rep_rate104,rep_rate105,rep_rate106,rep_rate107,rep_rate108,", _
      "rep_rate109,rep_rate110,rep_rate111,rep_rate112,rep_rate113,rep_rate114,rep_rate115,rep_rate116,rep_rate117,rep_rate118,", _
      "rep_rate119,rep_rate120,rep_rate121,rep_rate122,rep_rate123,rep_rate124,rep_rate125,rep_rate126,rep_rate127,rep_rate128,", _
      "rep_rate129,rep_rate130,rep_rate131,rep_rate201,rep_rate202,rep_rate203,rep_rate204,rep_rate205,rep_rate206,rep_rate207,", _
      "rep_rate208,rep_rate209,rep_rate210,rep_rate211,rep_rate212,rep_rate213,rep_rate214,rep_rate215,rep_rate216,rep_rate217,", _
      "rep_rate218,rep_rate219,rep_rate220,rep_rate221,rep_rate222,rep_rate223,rep_rate224,rep_rate225,rep_rate226,rep_rate227,", _
      "rep_rate228,rep_rate229,rep_rate230,rep_rate231,txn_op101,txn_op102,txn_op103,txn_op104,txn_op105,txn_op106,txn_op107,", _
      "txn_op108,txn_op109,txn_op110,txn_op111,txn_op112,txn_op113,txn_op114,txn_op115,txn_op116,txn_op117,txn_op118,txn_op119,", _
      "txn_op120,txn_op121,txn_op122,txn_op123,txn_op124,txn_op125,txn_op126,txn_op127,txn_op128,txn_op129,txn_op130,txn_op131,", _
      "txn_op201,txn_op202,txn_op203,txn_op204,txn_op205,txn_op206,txn_op207,txn_op208,txn_op209,txn_op210,txn_op211,txn_op212,", _
      "txn_op213,txn_op214,txn_op215,txn_op216,txn_op217,txn_op218,txn_op219,txn_op220,txn_op221,txn_op222,txn_op223,txn_op224,", _
      "txn_op225,txn_op226,txn_op227,txn_op228,txn_op229,txn_op230,txn_op231,txn_rate101,txn_rate102,txn_rate103,txn_rate104,", _
      "txn_rate105,txn_rate106,txn_rate107,txn_rate108,txn_rate109,txn_rate110,txn_rate111,txn_rate112,txn_rate113,txn_rate114,", _
      "txn_rate115,txn_rate116,txn_rate117,txn_rate118,txn_rate119,txn_rate120,txn_rate121,txn_rate122,txn_rate123,txn_rate124,", _
      "txn_rate125,txn_rate126,txn_rate127,txn_rate128,txn_rate129,txn_rate130,txn_rate131,txn_rate201,txn_rate202,txn_rate203,", _
      "txn_rate204,txn_rate205,txn_rate206,txn_rate207,txn_rate208,txn_rate209,txn_rate210,txn_rate211,txn_rate212,txn_rate213,", _
      "txn_rate214,txn_rate215,txn_rate216,txn_rate217,txn_rate218,txn_rate219,txn_rate220,txn_rate221,txn_rate222,txn_rate223,", _
      "txn_rate224,txn_rate225,txn_rate226,txn_rate227,txn_rate228,txn_rate229,txn_rate230,txn_rate231)"
    )
        ' Each run of ten ? markers binds, in order, the ten parameters AddParameters creates for
        ' one block. For example, the first run binds rep_op101 to rep_op110 and is followed by 21
        ' blanks for rep_op111 to rep_op131.
        sql = sql & paramVals & " ?,?,?,?,?,?,?,?,?,?,' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',?,?,?,?,?,?,?,?,? ,?,' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',?,?,?,?,?,?,?,?,?,?,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00 ,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,?,?,?,?,?,?,?,?,?,?,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00 ,0.00,0.00,0.00,0.00,?,?,?,?,?,?,?,?,?,?,' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',?,?,?,?,? ,?,?,?,?,?,' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',' ',?,?,?,?,?,?,?,?,?,?,0.00,0.00,0.00,0.00 ,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,?,?,?,?,?,?,?,?,?,?,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00 ,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00)"
        Return sql
    End Function

    ''' <summary>
    ''' Project code insert. Its positions are the delimiter, ten expense codes, 21 empty expense
    ''' slots, ten job codes, 21 empty job slots, then jrn_num and page_num. This matches the
    ''' creation order in CreatePRParameters.
    ''' </summary>
    Protected Overrides Function InsertPrSQL() As String

        Dim sql = "INSERT INTO " & ProjectTable &
        " ( delimiter,expcode01,expcode02,expcode03,expcode04,expcode05,expcode06,expcode07,expcode08,expcode09,expcode10,expcode11,expcode12,expcode13,expcode14,expcode15,expcode16,expcode17,expcode18,expcode19,expcode20,expcode21,expcode22,expcode23,expcode24,expcode25,expcode26,expcode27,expcode28,expcode29,expcode30,expcode31,jobcode01,jobcode02,jobcode03,jobcode04,jobcode05,jobcode06,jobcode07,jobcode08,jobcode09,jobcode10,jobcode11,jobcode12,jobcode13,jobcode14,jobcode15,jobcode16,jobcode17,jobcode18,jobcode19,jobcode20,jobcode21,jobcode22,jobcode23,jobcode24,jobcode25,jobcode26,jobcode27,jobcode28,jobcode29,jobcode30,jobcode31,jrn_num,page_num)"

        Dim paramsVals As String = " VALUES ( ?,?,?,?,?,?,?,?,?,?,?,'','','','','','','','','','','','','','','','','','','','','',?,?,?,?,?,?,?,?,? ,?,'','','','','','','','','','','','','','','','','','','','','',?,?)"

        ' Oracle treats an empty string as NULL, so the empty literals are turned into single
        ' spaces there.
        If IsOracle Then
            paramsVals = Replace(paramsVals, "''", "' '")
        End If

        Return sql & paramsVals

    End Function

    ''' <summary>
    ''' Only ten of the 31 code slots of each kind get parameters; the rest are fixed literals in
    ''' InsertPrSQL. Creation order matters because the converted statement binds by position.
    ''' </summary>
    Protected Overrides Function CreatePRParameters() As IDbParameters
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()

        With builder
            ' Sizes follow the project columns: a one-character delimiter, twenty-character codes,
            ' a ten-character journal number and a three-character page suffix.
            .Create.Name("delimiter").Type(DbType.String).Size(1)
            For i As Integer = 1 To 10
                Dim param = "expcode" & i.ToString("00")
                .Create.Name(param).Type(DbType.String).Size(20)
            Next
            For i As Integer = 1 To 10
                Dim param = "jobcode" & i.ToString("00")
                .Create.Name(param).Type(DbType.String).Size(20)
            Next
            .Create.Name("jrn_num").Type(DbType.String).Size(10)
            .Create.Name("page_num").Type(DbType.String).Size(3)
        End With

        Return builder.GetParameters
    End Function

    ''' <summary>
    ''' Sizes cover the page identifiers: a journal number of up to 10 characters, a one-character
    ''' slash and a page suffix of up to 4 (StringPageno produces 3).
    ''' </summary>
    Protected Overrides Function CreateDA0370Parameters() As IDbParameters
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()

        builder.Create.Name("journal_no").Type(DbType.String).Size(10)
        builder.Create.Name("slash").Type(DbType.String).Size(1)
        builder.Create.Name("page_no").Type(DbType.String).Size(4)
        builder.Create.Name("vat_register").Type(DbType.String).Size(3)

        Return builder.GetParameters
    End Function

    ''' <summary>
    ''' Ten one-character indicators, one per detail slot, followed by the page identifiers in the
    ''' same order as the columns in InsertSqlGV.
    ''' </summary>
    Private Function CreateGVParameters() As IDbParameters
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()

        builder.Create.Name("gorv01").Type(DbType.String).Size(1)
        builder.Create.Name("gorv02").Type(DbType.String).Size(1)
        builder.Create.Name("gorv03").Type(DbType.String).Size(1)
        builder.Create.Name("gorv04").Type(DbType.String).Size(1)
        builder.Create.Name("gorv05").Type(DbType.String).Size(1)
        builder.Create.Name("gorv06").Type(DbType.String).Size(1)
        builder.Create.Name("gorv07").Type(DbType.String).Size(1)
        builder.Create.Name("gorv08").Type(DbType.String).Size(1)
        builder.Create.Name("gorv09").Type(DbType.String).Size(1)
        builder.Create.Name("gorv10").Type(DbType.String).Size(1)
        builder.Create.Name("journal_no").Type(DbType.String).Size(10)
        builder.Create.Name("page_no").Type(DbType.String).Size(4)
        builder.Create.Name("slash").Type(DbType.String).Size(1)

        Return builder.GetParameters
    End Function

    ''' <summary>
    ''' Parameter order follows InsertSQLDA0659: first the page identifiers for the configured
    ''' version, then rep_op, rep_rate, txn_op and txn_rate, each with slots 1xx and 2xx. Operators
    ''' are one-character strings and rates are doubles.
    ''' </summary>
    Protected Overrides Function CreateDA0659Parameters() As IDbParameters
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            If SageConfig.Sage500Version >= 6 Then
                .Create.Name("journal_no").Type(DbType.String).Size(10)
                .Create.Name("slash").Type(DbType.String).Size(1)
                .Create.Name("page_no").Type(DbType.String).Size(4)
            Else
                .Create.Name("journal_key").Type(DbType.String).Size(15)
            End If
            AddParameters("rep_op", builder, False)
            AddParameters("rep_rate", builder, True)
            AddParameters("txn_op", builder, False)
            AddParameters("txn_rate", builder, True)

        End With

        Return builder.GetParameters
    End Function

    Private Sub AddParameters(paramName As String, builder As IDbParametersBuilder, isDouble As Boolean)

        For i As Integer = 101 To 110
            Dim name As String = paramName & i.ToString("00")
            If isDouble = False Then
                builder.Create.Name(name).Type(DbType.String).Size(1)
            Else
                builder.Create.Name(name).Type(DbType.Double)
            End If
        Next
        For i As Integer = 201 To 210
            Dim name As String = paramName & i.ToString("00")
            If isDouble = False Then
                builder.Create.Name(name).Type(DbType.String).Size(1)
            Else
                builder.Create.Name(name).Type(DbType.Double)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Defines the parameters the main page insert binds by name, with sizes matching the
    ''' fixed-width columns. The loop creates suffixes 01 to 10 for each line field, so slot n of a
    ''' page always uses suffix n, and SetDetailParameters writes to them by that suffix.
    ''' </summary>
    Protected Overrides Function CreateParameters() As IDbParameters
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create.Name("action_indicator").Type(DbType.String).Size(3)
            .Create.Name("analysis1").Type(DbType.String).Size(10)
            .Create.Name("analysis2").Type(DbType.String).Size(10)
            .Create.Name("analysis3").Type(DbType.String).Size(10)
            For i As Integer = 1 To 10
                .Create.Name("curr_code" & i.ToString("00")).Type(DbType.String).Size(3)
                .Create.Name("curr_freq" & i.ToString("00")).Type(DbType.String).Size(1)
                .Create.Name("curr_type" & i.ToString("00")).Type(DbType.String).Size(2)
                ' Amounts and rates are doubles, while codes and flags are fixed-size strings;
                ' nominal codes take up to 16 characters and line narratives up to 20.
                .Create.Name("exchange_rate" & i.ToString("00")).Type(DbType.Double)
                .Create.Name("line_vatcodes" & i.ToString("00")).Type(DbType.String).Size(3)
                .Create.Name("fix_rate_ind" & i.ToString("00")).Type(DbType.String).Size(1)
                .Create.Name("line_amounts" & i.ToString("00")).Type(DbType.Double)
                .Create.Name("trans_amount" & i.ToString("00")).Type(DbType.Double)
                .Create.Name("line_narrative" & i.ToString("00")).Type(DbType.String).Size(20)
                .Create.Name("line_vat_amts" & i.ToString("00")).Type(DbType.Double)
                .Create.Name("multidiv" & i.ToString("00")).Type(DbType.String).Size(1)
                .Create.Name("nominal_codes" & i.ToString("00")).Type(DbType.String).Size(16)
                .Create.Name("report_amount" & i.ToString("00")).Type(DbType.Double)
                .Create.Name("rept_curr_cd" & i.ToString("00")).Type(DbType.String).Size(3)
                .Create.Name("revalue_status" & i.ToString("00")).Type(DbType.String).Size(1)
                .Create.Name("gorv" & i.ToString("00")).Type(DbType.String).Size(1)
                .Create.Name("narrative" & i.ToString("00")).Type(DbType.String).Size(20)
                .Create.Name("nl_codes" & i.ToString("00")).Type(DbType.String).Size(16)
            Next

            'Header section next
            .Create.Name("dated").Type(DbType.Date).Size(8)
            .Create.Name("expiry_date").Type(DbType.Date).Size(8)
            .Create.Name("group_journal").Type(DbType.String).Size(1)
            .Create.Name("hold_indicator").Type(DbType.String).Size(1)
            .Create.Name("interco_flag").Type(DbType.String).Size(1)
            .Create.Name("journal_no").Type(DbType.String).Size(10)
            .Create.Name("journal_type").Type(DbType.String).Size(30)
            .Create.Name("narrative").Type(DbType.String).Size(20)
            .Create.Name("nlyear").Type(DbType.String).Size(2)
            .Create.Name("no_of_lines").Type(DbType.String).Size(3)
            .Create.Name("page_no").Type(DbType.String).Size(4)
            .Create.Name("period_entered").Type(DbType.String).Size(2)
            .Create.Name("period_indicator").Type(DbType.String).Size(2)
            .Create.Name("slash").Type(DbType.String).Size(1)
            .Create.Name("source1").Type(DbType.String).Size(24)
            .Create.Name("source2").Type(DbType.String).Size(24)
            .Create.Name("total_credits").Type(DbType.Double)
            .Create.Name("total_debits").Type(DbType.Double)
            .Create.Name("total_no_of_lines").Type(DbType.String).Size(4)
            .Create.Name("transaction_group").Type(DbType.String).Size(10)
            .Create.Name("transdate").Type(DbType.Date).Size(8)
            .Create.Name("effective_date").Type(DbType.Date).Size(8)
            .Create.Name("kind").Type(DbType.String).Size(1)
            .Create.Name("name").Type(DbType.String).Size(30)

            ' Line keys exist only for version 6 or higher, matching InsertSQL and the line_key
            ' writes in SetDetailParameters and SetParametersRequired.
            If SageConfig.Sage500Version >= 6 Then
                .Create.Name("last_line_key").Type(DbType.Int16)
                .Create.Name("line_key01").Type(DbType.Int16)
                .Create.Name("line_key02").Type(DbType.Int16)
                .Create.Name("line_key03").Type(DbType.Int16)
                .Create.Name("line_key04").Type(DbType.Int16)
                .Create.Name("line_key05").Type(DbType.Int16)
                .Create.Name("line_key06").Type(DbType.Int16)
                .Create.Name("line_key07").Type(DbType.Int16)
                .Create.Name("line_key08").Type(DbType.Int16)
                .Create.Name("line_key09").Type(DbType.Int16)
                .Create.Name("line_key10").Type(DbType.Int16)
            End If

        End With

        Return builder.GetParameters
    End Function

    ''' <summary>
    ''' Writes one analysis-code row for a line only when it has codes; lines without codes are
    ''' skipped. The stored line number runs across the whole journal: slot 4 on page 3 is line
    ''' (3-1)*10+4 = 24. GetUnpostedJournal uses the same numbering when it counts detail lines from
    ''' 1 to read the codes back.
    ''' </summary>
    Private Sub InsertDetailAnalysisCodes(finDetails As IFinancialTransDetail, iLineCnt As Integer, iPageNo As Integer, jrnNumber As String)
        'Insert analysis codes.
        Dim nlAnalDTO As NLAnalDTO = Nothing
        Dim nlJrnDetailDTO As NLJournalDetailDTO = finDetails
        If nlJrnDetailDTO.AnalysisCodes IsNot Nothing AndAlso nlJrnDetailDTO.AnalysisCodes.HasValues Then
            nlAnalDTO = New NLAnalDTO()
            nlAnalDTO.PageNo = iPageNo
            nlAnalDTO.Line = ((iPageNo - 1) * 10) + iLineCnt
            nlAnalDTO.Code1 = nlJrnDetailDTO.AnalysisCodes.Code1.GetValueOrDefault()
            nlAnalDTO.Code2 = nlJrnDetailDTO.AnalysisCodes.Code2.GetValueOrDefault()
            nlAnalDTO.Code3 = nlJrnDetailDTO.AnalysisCodes.Code3.GetValueOrDefault()
            nlAnalDTO.Journal = jrnNumber
            NLAnalDAO.Insert(nlAnalDTO)
        End If
    End Sub

    ''' <summary>
    ''' Overrides the base SetDetailParameters method and sets the parameter values 
    ''' for the batch and payment detail insert statements
    ''' </summary>
    ''' <param name="finDetails"></param>
    ''' <param name="idx"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub SetDetailParameters(finDetails As IFinancialTransDetail, pageNo As Integer, idx As Integer)

        ' Writes one detail line into slot idx (1 to 10) of the current page. The suffix is idx as
        ' two digits, so idx 3 fills exchange_rate03, nominal_codes03 and the rest. The same
        ' suffix selects the DA0659, project and GV slots. Padding slots overwrite whatever the
        ' previous page left in the shared parameters, which is why SaveJournal fills the last
        ' page to ten.
        Dim nlJrnDetailDTO As NLJournalDetailDTO = finDetails
        Dim fieldIdx As String = idx.ToString("00")

        With nlJrnDetailDTO
            ' With multi-currency on, the main row gets a placeholder rate (1 for padding lines, 0
            ' otherwise) and an empty multidiv. The real operator and rates go into the DA0659
            ' parameters, and the second-level operator and rate are always blank and zero.
            If ProjectConfig.DA0659 Then
                ParamsBat("@exchange_rate" & fieldIdx).Value = If(.IsEmptyLine, 1D, CType(0, Double))
                ParamsBat("@multidiv" & fieldIdx).Value = String.Empty

                ParamsE("@rep_op1" & fieldIdx).Value = If(.BaseRepOperator Is Nothing, String.Empty, .BaseRepOperator)
                ParamsE("@rep_op2" & fieldIdx).Value = String.Empty
                ParamsE("@rep_rate1" & fieldIdx).Value = .BaseRepExcRate.GetValueOrDefault()
                ParamsE("@rep_rate2" & fieldIdx).Value = 0R


                ParamsE("@txn_op1" & fieldIdx).Value = .TransBaseOperator.GetValueOrDefault()
                ParamsE("@txn_op2" & fieldIdx).Value = String.Empty
                ParamsE("@txn_rate1" & fieldIdx).Value = .TransBaseExcRate.GetValueOrDefault()
                ParamsE("@txn_rate2" & fieldIdx).Value = 0R
            Else
                ' Without multi-currency, the transaction-to-base rate and operator live in the
                ' main row, and a missing rate is written as 0.
                ParamsBat("@exchange_rate" & fieldIdx).Value = If(.TransBaseExcRate.HasValue = False, 0D, .TransBaseExcRate)
                ParamsBat("@multidiv" & fieldIdx).Value = If(.TransBaseOperator Is Nothing, String.Empty, .TransBaseOperator)
            End If


            ParamsBat("@nominal_codes" & fieldIdx).Value = If(.NominalCode Is Nothing, String.Empty, .NominalCode)
            ParamsBat("@fix_rate_ind" & fieldIdx).Value = .FixRateInd.GetValueOrDefault()
            ParamsBat("@line_amounts" & fieldIdx).Value = .LocalValue.GetValueOrDefault()
            ParamsBat("@line_narrative" & fieldIdx).Value = .Description.GetValueOrDefault()
            ParamsBat("@line_vat_amts" & fieldIdx).Value = .VATAmount.GetValueOrDefault()
            ParamsBat("@line_vatcodes" & fieldIdx).Value = .VATCode.GetValueOrDefault()
            ParamsBat("@report_amount" & fieldIdx).Value = .ReportingValue.GetValueOrDefault()
            ParamsBat("@rept_curr_cd" & fieldIdx).Value = .ReportingCurrencyCode.GetValueOrDefault()
            ParamsBat("@revalue_status" & fieldIdx).Value = .RevalueStat.GetValueOrDefault()
            ParamsBat("@trans_amount" & fieldIdx).Value = .TransactionValue.GetValueOrDefault()
            ' A currency equal to the configured base currency NLBASECURR is stored blank, so only
            ' foreign-currency lines carry a code here.
            ParamsBat("@curr_code" & fieldIdx).Value = If(.TransCurrencyCode.GetValueOrDefault() = SageConfig.GetString("NLBASECURR"), String.Empty, .TransCurrencyCode.GetValueOrDefault())
            ParamsBat("@curr_freq" & fieldIdx).Value = .TransBaseFreqInd.GetValueOrDefault()
            ParamsBat("@curr_type" & fieldIdx).Value = .TransCurrencyType.GetValueOrDefault()

            If SageConfig.GetBool("PR_INSTAL") Then
                ParamsPr("@expcode" & fieldIdx).Value = .ExpRevCode.GetValueOrDefault()
                ParamsPr("@jobcode" & fieldIdx).Value = .ProjectCode.GetValueOrDefault()
            End If

            If SageConfig.GetBool("NLVATLINES", False) Then
                _paramsGv("@gorv" & fieldIdx).Value = .GoodsVATIndicator.GetValueOrDefault()
            End If

            ' Line keys number real lines across the journal, so page 2 slot 3 gets (2-1)*10+3 =
            ' 13. Padding lines get 0.
            If SageConfig.Sage500Version >= 6 Then
                If Not nlJrnDetailDTO.IsEmptyLine Then
                    ParamsBat("@line_key" & fieldIdx).Value = ((pageNo - 1) * 10) + idx
                Else
                    ParamsBat("@line_key" & fieldIdx).Value = 0
                End If
            End If

            ' Runs after all parameters for the slot are set, passing the page number as text and
            ' the slot number on to AddDetailRecords.
            AddDetailRecords(finDetails, CStr(pageNo), idx)
        End With
    End Sub

    ''' <summary>
    ''' Return the complete NL Journal for the input journal number.
    ''' </summary>
    ''' <param name="journalNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUnpostedJournal(journalNo As String) As NLJournalDTO Implements INominalJournalDAO.GetUnpostedJournal

        ' Blank or whitespace input returns Nothing without touching the database.
        If String.IsNullOrWhiteSpace(journalNo) Then
            Return Nothing
        End If

        Dim sql = GetSQL(journalNo)

        Dim restultExtractor As New NLJournalResultSetExtractor
        restultExtractor.SageConfig = SageConfig
        restultExtractor.ProjectConfig = ProjectConfig
        restultExtractor.FixRateIndicator = FixRateIndicator
        ' The extractor gets the same configuration and fixed-rate object used elsewhere and
        ' builds the journal from the page rows and outer-joined side rows that GetSQL selects.
        Dim journalDTO As NLJournalDTO = AdoTemplate.QueryWithResultSetExtractor(Of NLJournalDTO)(CommandType.Text, sql, restultExtractor)


        'Copy extended header text to header detailSeq "" and join the header text to attached to message property
        'Copy extended detail text to detailSeq line no and join the detail text to attached to message property

        'Extend Header Text
        If journalDTO IsNot Nothing Then
            Dim extTextList As Dictionary(Of String, ExtendedTextDTO) = Nothing
            With journalDTO
                If ProjectConfig.DA0583 Then
                    ' The returned dictionary is keyed by text. The empty-string key holds the
                    ' header text, and detail text is looked up below by the running line number.
                    extTextList = CegTextDAO.GetData(.ItemNo)

                    If extTextList.Count > 0 AndAlso extTextList.ContainsKey("") Then
                        .ExtendedLongText = JoinExtendedText(extTextList(""))
                    End If
                End If

                'Get VAT register from cevatrgm
                .VATRegister = GetUnpostedVATRegister(.ItemNo)

                'Get analysis codes from nlanalm
                Dim anacodeList As Dictionary(Of Integer, AnalysisCodesDTO) = GetAnalysisCodes(.ItemNo)

                ' lineNo counts detail lines from 1 across all pages. This matches the Line value
                ' InsertDetailAnalysisCodes stored as (page-1)*10+slot, so the 11th line finds the
                ' row saved as page 2, slot 1.
                Dim lineNo = 0
                For Each Detail In .NLJournalDetailList
                    lineNo += 1
                    'Analysis codes
                    If anacodeList.ContainsKey(lineNo) Then
                        ' Stored codes come back with trailing padding, which is trimmed before
                        ' they are placed on the line.
                        Detail.AnalysisCodes.Code1 = anacodeList(lineNo).Code1.GetValueOrDefault.TrimEnd()
                        Detail.AnalysisCodes.Code2 = anacodeList(lineNo).Code2.GetValueOrDefault.TrimEnd()
                        Detail.AnalysisCodes.Code3 = anacodeList(lineNo).Code3.GetValueOrDefault.TrimEnd()
                    End If


                    ' This is the first use of the extended text dictionary.
                    ' You will want to import the extended text from cegtextm and put it into the extended long text.

                    If ProjectConfig.DA0583 AndAlso extTextList.ContainsKey(lineNo) Then
                        If extTextList.Count > 0 AndAlso extTextList.ContainsKey(lineNo) Then
                            Detail.ExtendedLongText = JoinExtendedText(extTextList(lineNo))
                        End If
                    End If

                Next
            End With
        End If

        Return journalDTO
    End Function

    ''' <summary>
    ''' Rebuilds a journal from posted transaction rows, selected either by journal number or by
    ''' transaction group. Blank input returns Nothing, but a number with no rows returns an empty
    ''' NLJournalDTO with no header values, so callers see different results in those two cases.
    ''' </summary>
    Public Function GetPostedJournal(sTransNo As String, bIsTransactionGroup As Boolean) As NLJournalDTO Implements INominalJournalDAO.GetPostedJournal

        If String.IsNullOrWhiteSpace(sTransNo) Then
            Return Nothing
        End If

        Dim sql = GetPostedJournalSQL(sTransNo, bIsTransactionGroup)
        Dim rowMapper As New NLJournalsPostedDownloadRowMapper()
        rowMapper.ProjectConfig = ProjectConfig
        ' Rows arrive ordered by seq, so detail lines are added in posting order.
        Dim nlTranDTOs As IList(Of NLtranDTO) = AdoTemplate.QueryWithRowMapper(Of NLtranDTO)(CommandType.Text, sql, rowMapper)

        '*************************************************
        '***   Setting Header information
        '*************************************************
        Dim nlJrnDTO As New NLJournalDTO
        Dim extTextList As New Dictionary(Of String, ExtendedTextDTO)
        If nlTranDTOs.Count > 0 Then
            ' Header fields are copied from the first row only; later rows contribute just their
            ' detail values.
            Dim nlTranDTO As NLtranDTO = nlTranDTOs(0)
            With nlJrnDTO
                .ItemNo = nlTranDTO.JournalNumber
                .Dated = nlTranDTO.JournalDate
                .TransPeriod = nlTranDTO.TransPeriod
                .Description = nlTranDTO.JournalDesc
                .Source2 = nlTranDTO.Source2

                ' A row whose nlyear is one more than the configured NLYEAR is marked "N" (NLYEAR
                ' 5 and row year 6, for example); any other year leaves the indicator blank. Both
                ' values go through CType to Integer, so a non-numeric value raises an error.
                If CType(nlTranDTO.Nlyear, Integer) = (CType(SageConfig.GetString("NLYEAR"), Integer) + 1) Then
                    .YearIndicator = "N"
                Else
                    .YearIndicator = Nothing    'Blank
                End If
                If ProjectConfig.DA0583 Then
                    ' Posted extended text is fetched by sequence number, and the empty-string key
                    ' again holds the header text.
                    extTextList = CegTextDAO.GetDataBasedOnSequenceNo(sTransNo)
                    If extTextList.Count > 0 AndAlso extTextList.ContainsKey("") Then
                        .ExtendedLongText = extTextList(""). _
                         JournalText1 & extTextList(""). _
                         JournalText2 & extTextList(""). _
                         JournalText3 & extTextList(""). _
                         JournalText4 & extTextList(""). _
                         JournalText5
                    End If
                End If
                'Get VAT register from cevatrgm
                If ProjectConfig.DA0370 Then
                    .VATRegister = GetPostedVATRegister(sTransNo)
                End If

            End With
            '*************************************************
            '***   Setting detail information
            '*************************************************
            Dim transSeqExcRate = String.Empty
            ' Each posted row becomes one detail line. Any extended text keyed by the row's seq is
            ' joined and passed in, and the variable is cleared after every row so text never
            ' carries over to a line that has none.
            For Each tranDTO In nlTranDTOs
                If extTextList.ContainsKey(tranDTO.Seq) Then
                    With (From item In extTextList Where item.Key = tranDTO.Seq Select item).ElementAtOrDefault(0).Value
                        transSeqExcRate = .JournalText1 & .JournalText2 & .JournalText3 & .JournalText4 & .JournalText5
                    End With
                End If

                CopyFromNLTransaction(nlJrnDTO, tranDTO, transSeqExcRate)
                transSeqExcRate = String.Empty
            Next
        End If
        Return nlJrnDTO
    End Function

    ''' <summary>
    ''' Get sql statement to retrieve a journal that is live on the NL transaction file.
    ''' </summary>
    ''' <param name="journalNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetSQL(journalNo As String) As String
        ' Builds the read for an unposted journal: every page row of the main table for the
        ' number, outer-joined to each enabled side table on journal number and page suffix.
        ' Oracle gets the (+) marker in the WHERE clause, and other databases get LEFT JOIN.
        ' Single quotes in the number are doubled before it is embedded as a literal.
        Dim sql = String.Concat("select * from ", TableName, "  nlj ")

        Dim whereClause = String.Concat(" nlj.journal_no='", Replace(journalNo, "'", "''"), "' ")

        If SageConfig.GetBool("PR_INSTAL") Then
            If IsOracle Then
                sql = String.Concat(sql, " , ", ProjectTable, " prj ")
                whereClause &= " and prj.jrn_num(+)=nlj.journal_no and prj.page_num=nlj.page_no "
            Else
                sql = String.Concat(sql, " left join ", ProjectTable, " prj ")
                sql &= " on prj.jrn_num = nlj.journal_no and prj.page_num = nlj.page_no "
            End If
        End If
        If ProjectConfig.DA0659 Then
            If IsOracle Then
                sql = String.Concat(sql, " , ", DA0659Table, " nle ")
                whereClause &= " and nle.journal_no(+)=nlj.journal_no and nle.page_no=nlj.page_no "
            Else
                ' Newer layouts keep separate journal_no and page_no columns. Older ones match on
                ' the single journal_key, rebuilt here the way SetParametersRequired writes it:
                ' the number right-aligned in 10 characters, then the slash, then the page suffix.
                If SageConfig.Version >= 6 OrElse SageConfig.IsSage1000 Then
                    sql = String.Concat(sql, " left join ", DA0659Table, " nle ")
                    sql &= " on nle.journal_no = nlj.journal_no and nle.page_no = nlj.page_no "
                Else
                    sql = String.Concat(sql, " left join ", DA0659Table, " nle ")
                    sql &= " on nle.journal_key = right(space(10) + rtrim(nlj.journal_no), 10) + rtrim(nlj.slash) + rtrim(nlj.page_no) "
                End If

            End If
        End If

        If SageConfig.GetBool("NLVATLINES", False) Then
            If IsOracle Then
                sql = String.Concat(sql, " , ", GVTable, " nlgv ")
                whereClause &= " and nlgv.journal_no(+)=nlj.journal_no and nlgv.page_no=nlj.page_no "
            Else

                sql = String.Concat(sql, " left join ", GVTable, " nlgv ")
                sql &= " on nlgv.journal_no = nlj.journal_no and nlgv.page_no = nlj.page_no "
            End If
        End If

        Return String.Concat(sql, " where ", whereClause)
    End Function

    Protected Function GetPostedJournalSQL(sTransNo As String, bIsTransactionGroup As Boolean) As String

        ' Selects posted rows for one journal number or one transaction group, ordered by seq.
        ' With DA1170 on, the posted link table is left-joined on transaction_group and seq to add
        ' project and expense codes. In that case the group column is prefixed t1 because both
        ' tables have one.
        Dim sql As String = String.Empty

        Dim whereIs As String = " where "

        Dim whereVal As String

        If ProjectConfig.DA1170 Then
            If Not IsOracle Then
                sql = "select t1.*, t2.project_code, t2.expense_code from " & NLtranmTable & " t1 left join " & NLtranLTable & " t2 on t1.transaction_group = t2.transaction_group and t1.seq = t2.seq"
            End If
            whereVal = "t1.transaction_group"
        Else
            sql = "select * from " & NLtranmTable
            whereVal = "transaction_group"
        End If


        If Not bIsTransactionGroup Then
            sql = sql & whereIs & " journal_number = '" & Replace(sTransNo, "'", "''") & "' order by seq"
        Else
            sql = sql & whereIs & whereVal & " = '" & Replace(sTransNo, "'", "''") & "' order by seq"
        End If

        Return sql
    End Function

    ''' <summary>
    ''' Copy the fields we need into the DTO that the rest of the process can use.
    ''' </summary>
    ''' <param name="financialTransItem"></param>
    ''' <param name="nlTranDTO"></param>
    ''' <remarks></remarks>
    Private Sub CopyFromNLTransaction(financialTransItem As IFinancialTransItem, nlTranDTO As NLtranDTO, extendedText As String)
        ' Maps one posted transaction row into a new detail taken from the item's CreateDetail.
        ' NLFIXIND is loaded into FixRateIndicator first because its two fixed-rate flags are read
        ' below as Y or N.
        Dim nlJournalDetail As NLJournalDetailDTO = financialTransItem.CreateDetail
        FixRateIndicator.FixRateInd = SageConfig.GetString("NLFIXIND")

        With nlTranDTO
            If ProjectConfig.DA0583 Then
                nlJournalDetail.ExtendedLongText = extendedText
            End If

            nlJournalDetail.AnalysisCodes.Code1 = .AnalysisCode1
            nlJournalDetail.AnalysisCodes.Code2 = .AnalysisCode2
            nlJournalDetail.AnalysisCodes.Code3 = .AnalysisCode3

            'Report DR/CR AMOUNT and Report exchange rate
            If .Multidiv = "/" Then
                If .JournalAmount <> 0 Then
                    nlJournalDetail.BaseRepExcRate = Math.Round(.ReportAmount / .JournalAmount, 5)
                Else
                    nlJournalDetail.BaseRepExcRate = .ExchangeRate
                End If
            Else
                If .ReportAmount <> 0 Then
                    nlJournalDetail.BaseRepExcRate = Math.Round(.JournalAmount / .ReportAmount, 5)
                Else
                    nlJournalDetail.BaseRepExcRate = .ExchangeRate
                End If
            End If

            nlJournalDetail.BaseReptFixRateInd = IIf(FixRateIndicator.BaseReptFixRateInd, "Y", "N")
            nlJournalDetail.LocalValue = .JournalAmount

            ' The currency amount serves as both the transaction value and the gross value, and
            ' SetCreditAndDebit later splits it into debit or credit.
            nlJournalDetail.TransactionValue = .CurrencyAmount
            nlJournalDetail.TransCurrencyCode = .CurrencyCode
            nlJournalDetail.TransCurrencyType = .CurrencyType
            nlJournalDetail.GrossValue = .CurrencyAmount

            ' The stored multidiv operator becomes the transaction-to-base operator, the same
            ' value that chose the reporting-rate formula above.
            nlJournalDetail.TransBaseOperator = .Multidiv
            nlJournalDetail.Description = .JournalDesc
            nlJournalDetail.NominalCode = .Postingcode

            nlJournalDetail.ReportingValue = .ReportAmount
            nlJournalDetail.RevalueStat = .RevalueStatus

            nlJournalDetail.TransBaseExcRate = .ExchangeRate
            nlJournalDetail.TransBaseFixRateInd = IIf(FixRateIndicator.TransBaseFixRateInd, "Y", "N")
            nlJournalDetail.LocalValue = .JournalAmount
            nlJournalDetail.VATCode = .VatCode
            nlJournalDetail.ProjectCode = .ProjectCode
            nlJournalDetail.ExpRevCode = .ExpRevCode
            ' With DA1170 on, the codes come from the joined link columns instead, with nulls
            ' turned into blanks by StrBlkIfNull.
            If ProjectConfig.DA1170 Then
                nlJournalDetail.ProjectCode = StrBlkIfNull(nlTranDTO.ProjectCode)
                nlJournalDetail.ExpRevCode = StrBlkIfNull(nlTranDTO.ExpRevCode)
            End If

            'Calculate value for debit and credit
            SetCreditAndDebit(nlJournalDetail)
        End With
    End Sub

    ''' <summary>
    ''' Splits the signed transaction amount: zero or more goes to debit, and a negative amount goes
    ''' to credit as a positive number, so -25.50 gives credit 25.50 and debit 0. A missing amount
    ''' makes the comparison Nothing, which If treats as false, so it takes the credit branch and
    ''' both sides end up 0.
    ''' </summary>
    Private Sub SetCreditAndDebit(nlJrnDetDTO As NLJournalDetailDTO)
        With nlJrnDetDTO
            If .TransactionValue >= 0 Then
                .DebitValue = .TransactionValue
                .CreditValue = 0
            Else
                .CreditValue = -.TransactionValue.GetValueOrDefault(0)
                .DebitValue = 0
            End If

        End With
    End Sub

    ''' <summary>
    ''' Save the nominal journal to the transaction table(s)
    ''' </summary>
    ''' <param name="nlJournalDTO"></param>
    ''' <remarks></remarks>
    Public Sub SaveJournal(nlJournalDTO As NLJournalDTO) Implements INominalJournalDAO.SaveJournal

        ' Every parameter set and statement is rebuilt for each save, so each journal starts from
        ' fresh parameter objects. The statements written with ? markers are converted against
        ' their own parameter sets.
        ParamsBat = CreateParameters()
        ParamsPr = CreatePRParameters()
        Params370 = CreateDA0370Parameters()
        ParamsE = CreateDA0659Parameters()               'Multi-Currency 
        _paramsGv = CreateGVParameters()

        InsSql = InsertSQL()
        InsSqlPr = ConvertParameterString(InsertPrSQL(), ParamsPr)

        InsSql370 = InsertSqlDA370()
        InsSqlE = ConvertParameterString(InsertSQLDA0659(), ParamsE)     'Converts the ? chars when using Oracle
        _insSqlGv = ConvertParameterString(InsertSqlGV(), _paramsGv)

        ' A page holds ten detail slots; lineCount is the slot within the current page, and pageNo
        ' starts at 1. For example, 23 lines give two full pages written inside the loop and a
        ' third page of 3 lines padded with 7 blank slots after it.
        Dim lineCount As Integer = 0
        Dim pageNo = 1

        Dim transNo As String = nlJournalDTO.ItemNo


        ' Header values are set once here; SetParametersRequired rewrites the page-specific ones
        ' for each page.
        AddItemRecord(nlJournalDTO, pageNo)
        SetItemParameters(nlJournalDTO, pageNo)

        If ProjectConfig.DA0583 And nlJournalDTO.ExtendedLongText IsNot Nothing Then
            CegTextDAO.SaveData(CegTextDAO.SplitExtendedHeaderText(nlJournalDTO))
        End If

        ' With NLSEQJRN set, a register row records the journal as unposted.
        If SageConfig.GetBool("NLSEQJRN") Then
            NLJRegDAO.InsertRow(nlJournalDTO.ItemNo, "U", "UNPOSTED")
        End If

        'Process nlJournalDetailList
        For Each nlJournalDetail As NLJournalDetailDTO In nlJournalDTO.NLJournalDetailList

            lineCount += 1

            SetDetailParameters(nlJournalDetail, pageNo, lineCount)

            InsertDetailAnalysisCodes(nlJournalDetail, lineCount, pageNo, transNo)

            ' If there is an extended text configured, save the message off 
            ' to cegtextm.
            If ProjectConfig.DA0583 And nlJournalDetail.ExtendedLongText IsNot Nothing Then
                CegTextDAO.SaveData(CegTextDAO.SplitExtendedDetailText(nlJournalDetail, transNo, pageNo, lineCount,
                                                                       Slash(pageNo)))
            End If

            ' IsSaved is set as soon as any line has been processed, before its page is written.
            nlJournalDTO.IsSaved = True

            ' A full page is written as soon as its tenth slot is set: page-level values first,
            ' then the inserts, then the link row. Slot counting then restarts on the next page.
            If lineCount = 10 Then
                nlJournalDTO.IsSaved = True
                SetParametersRequired(lineCount, pageNo, nlJournalDTO)
                ExecuteInsert(pageNo)
                UpdateDA1169(nlJournalDTO, pageNo)
                lineCount = 0
                pageNo += 1
            End If
        Next

        'Process last page
        SetParametersRequired(lineCount, pageNo, nlJournalDTO)

        Dim dtl As IFinancialTransDetail
        dtl = CreateBlankDetail()

        ' Only a partly filled page is written here. When the line count is an exact multiple of
        ' ten, or the list is empty, lineCount is 0 and nothing more goes through ExecuteInsert.
        ' The blank slots all reuse one filler from CreateBlankDetail, so no values from the
        ' previous page remain in them.
        If lineCount > 0 Then
            Do While lineCount < 10
                lineCount += 1
                SetDetailParameters(dtl, pageNo, lineCount)
            Loop
            nlJournalDTO.IsSaved = True
            ExecuteInsert(pageNo)
            UpdateDA1169(nlJournalDTO, pageNo)
        End If

    End Sub

    ''' <summary>
    ''' Execute the insert of the batch and related records.
    ''' </summary>
    ''' <param name="pageCnt"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ExecuteInsert(pageCnt As Integer)
        ' Runs the inherited page inserts, then the GV insert for the same page when NLVATLINES is
        ' on, using the statement and parameters prepared in SaveJournal.
        MyBase.ExecuteInsert(pageCnt)

        If SageConfig.GetBool("NLVATLINES", False) Then
            AdoTemplate.ExecuteScalar(CommandType.Text, _insSqlGv, _paramsGv)
        End If
    End Sub

    ''' <summary>
    ''' Adds one link row for each written page when DA1169 or DA1170 is on. With NLDOCNL set, the
    ''' row also carries the current company and fixed source codes; otherwise only the journal
    ''' number and page number are set.
    ''' </summary>
    Protected Sub UpdateDA1169(nlJournalDTO As NLJournalDTO, pageNo As Integer)
        '////////////////////////////////////////////////////
        'Insert into nljrnlkm or nltranlkm
        '////////////////////////////////////////////////////
        If ProjectConfig.DA1169 = True Or ProjectConfig.DA1170 = True Then
            Dim nljrnlkDDTO As New NLjrnlkDDTO
            With nljrnlkDDTO
                .JournalNo = nlJournalDTO.ItemNo
                .PageNo = pageNo
                If SageConfig.GetBool("NLDOCNL") Then
                    .SourceCompany = CurrentCompanyNameProvider.GetCurrentCompanyName()
                    .JournalTypelk = "NRM"
                    .SourceLedger = "806"
                    .Htransactiontype = "JRN"
                    .Htransactioncode = "062"
                End If

            End With

            NLjrnlkDDAO.Insert(nljrnlkDDTO)
        End If
    End Sub

    ''' <summary>
    ''' Sets the values that depend on the page: the line count padded to three characters, the
    ''' slash, the page suffix and the totals. Totals appear only on page 1; later pages get an
    ''' empty total line count and zero debit and credit totals. For example, page 2 with 4 lines
    ''' writes no_of_lines "  4", slash "/" and page_no "001".
    ''' </summary>
    Public Sub SetParametersRequired(lnCnt As Integer, pageNo As Integer, nlJournalDTO As NLJournalDTO)
        'Paramters do not vary from ParamBat
        ParamsBat("@no_of_lines").Value = lnCnt.ToString().PadLeft(3)
        ParamsBat("@slash").Value = Slash(pageNo)
        ParamsBat("@total_no_of_lines").Value =
            If(pageNo > 1, String.Empty, CType(nlJournalDTO.NLJournalDetailList.Count.ToString.PadLeft(3), String))
        ParamsBat("@total_credits").Value = If(pageNo > 1, 0D, nlJournalDTO.TotalCreditsBase)
        ParamsBat("@total_debits").Value = If(pageNo > 1, 0D, nlJournalDTO.TotalDebitsBase)

        If SageConfig.Sage500Version >= 6 Then
            ' last_line_key is the whole journal's line count, written the same on every page.
            ParamsBat("@last_line_key").Value = nlJournalDTO.NLJournalDetailList.Count
        End If
        ParamsBat("@page_no").Value = StringPageno(pageNo)

        ' Project and DA0370 rows take the same page identifiers as the main row so GetSQL can
        ' join them on journal number and page.
        If SageConfig.GetString("PR_INSTAL") = "YES" Then
            ParamsPr("@jrn_num").Value = nlJournalDTO.ItemNo
            ParamsPr("@page_num").Value = StringPageno(pageNo)
            ParamsPr("@delimiter").Value = Slash(pageNo)
        End If
        If ProjectConfig.DA0370 Then
            Params370("@slash").Value = Slash(pageNo)
            Params370("@page_no").Value = StringPageno(pageNo)
        End If

        ' The key example: journal "J1" on page 2 becomes "J1" right-aligned in 10 characters
        ' followed by "/001", 14 characters in all, while page 1 adds nothing after the 10.
        If ProjectConfig.DA0659 Then
            If SageConfig.Sage500Version >= 6 Then
                ParamsE("@journal_no").Value = nlJournalDTO.ItemNo
                ParamsE("@slash").Value = Slash(pageNo)
                ParamsE("@page_no").Value = StringPageno(pageNo)
            Else
                'pad out to 15 characters, minus the year indicator which is 3 characters and the delimiter which is 1
                ParamsE("@journal_key").Value = [String].Concat(RSet(nlJournalDTO.ItemNo, 10), Slash(pageNo), StringPageno(pageNo))
            End If
        End If

        If SageConfig.GetBool("NLVATLINES", False) Then
            _paramsGv("@page_no").Value = StringPageno(pageNo)
            _paramsGv("@slash").Value = Slash(pageNo)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the posted VAT register for a transaction and the current company using named
    ''' parameters. ExecuteScalar returns the first column of the first row, or Nothing when no row
    ''' matches.
    ''' </summary>
    Protected Function GetPostedVATRegister(transaction_no As String) As String

        Dim vat_reg_msk = String.Empty
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()

        With builder
            .Create.Name("transaction_no").Type(DbType.String).Size(10).Value(transaction_no)
            .Create.Name("company").Type(DbType.String).Size(8).Value(CurrentCompanyNameProvider.GetCurrentCompanyName())
        End With

        vat_reg_msk = "select vat_reg_prot from " & DA0370PostedVatTable & " where transaction_no=@transaction_no and company=@company "
        Return CType(AdoTemplate.ExecuteScalar(CommandType.Text, vat_reg_msk, builder.GetParameters), String)
    End Function

    ''' <summary>
    ''' Return all the unposted NL Journals in the live transaction table.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUnpostedJournals() As IList(Of NLJournalsUnPostedDownloadDTO) Implements INominalJournalDAO.GetUnpostedJournals
        ' Lists one entry per unposted journal by reading only first-page rows (blank slash) and
        ' skipping hold indicators D and A. On Oracle the filter compares with a single space
        ' instead of an empty string, because Oracle treats an empty string as NULL, and an
        ' equality test against NULL never matches.
        Dim sql As String = String.Empty
        Dim journals As List(Of NLJournalsUnPostedDownloadDTO)

        journals = New List(Of NLJournalsUnPostedDownloadDTO)()

        If IsOracle Then
            sql = String.Concat("Select journal_no , narrative  from ", TableName, _
                                " where slash=' ' and hold_indicator <> 'D' and hold_indicator <> 'A'")
        Else
            sql = String.Concat("Select journal_no , narrative  from ", TableName, _
                                " where slash='' and hold_indicator <> 'D' and hold_indicator <> 'A'")
        End If

        sql &= " order by journal_no "

        Dim dataSet As DataSet
        dataSet = GetData(sql)

        ' An empty result gives an empty list, not Nothing.
        If dataSet.Tables(0).Rows.Count > 0 Then
            For Each row As DataRow In dataSet.Tables(0).Rows

                journals.Add(New NLJournalsUnPostedDownloadDTO With {.Reference = CType(row("journal_no"), String),
                                                                     .Description = CType(row("narrative"), String)})
            Next

        End If
        Return journals
    End Function

    ''' <summary>
    ''' Return all the posted NL Journals in the transaction file.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPostedJournals() As IList(Of NLJournalsPostedDownloadDTO) Implements INominalJournalDAO.GetPostedJournals

        ' distinct collapses the repeated per-line values to one entry per journal, description,
        ' period, year and group combination, ordered by journal number.
        Dim sql As String = "select distinct journal_number, journal_desc, trans_period, nlyear, transaction_group from " & NLtranmTable & " order by journal_number"
        Return AdoTemplate.QueryWithRowMapper(Of NLJournalsPostedDownloadDTO)(CommandType.Text, sql, New NLJournalsPostedListRowMapper)
    End Function

    ''' <summary>
    ''' See base for details.
    ''' </summary>
    ''' <param name="journalNumber"></param>
    ''' <remarks>Requirement says: "in 7.2a currently deletes from ....DA665 (NLJRNEM and NLJRNGM only" </remarks>
    Public Overrides Sub DeleteBatch(journalNumber As String)
        ' Removes one journal from the main table and the side tables. Of the deletes defined
        ' here, only DeleteProjectTable checks a switch; DeleteDa1169, DeleteNLAnalysisCodesTable
        ' and DeleteGVTable always run.
        DeleteTable(journalNumber)
        DeleteDA0370Table(journalNumber)
        DeleteProjectTable(journalNumber)
        DeleteDA0659Table(journalNumber)
        DeleteDa1169(journalNumber)
        DeleteNLAnalysisCodesTable(journalNumber)
        DeleteGVTable(journalNumber)
        CegTextDAO.DeleteForJournal(journalNumber)
        NLJRegDAO.DeleteForJournal(journalNumber)
    End Sub

    ''' <summary>
    ''' Reads a journal's analysis codes into a dictionary keyed by the journal-wide line number
    ''' (page-1)*10+slot. The journal number is trimmed and its quotes doubled before it is
    ''' embedded. Two rows with the same line for one journal would make Dictionary.Add throw.
    ''' </summary>
    Public Function GetAnalysisCodes(journal As String) As Dictionary(Of Integer, AnalysisCodesDTO) Implements INominalJournalDAO.GetAnalysisCodes
        Dim sql As String = String.Empty
        Dim dataSet As DataSet

        sql = "select line, analysis1, analysis2, analysis3 from " & NLAnalysisCodesTable & " where journal='" & Replace(journal.Trim(), "'", "''") & "'"
        dataSet = GetData(sql)

        Dim returnDat As New Dictionary(Of Integer, AnalysisCodesDTO)

        If dataSet.Tables(0).Rows.Count > 0 Then
            For Each row As DataRow In dataSet.Tables(0).Rows
                returnDat.Add(CType(row("line"), Integer), New AnalysisCodesDTO With {
                                                                    .Code1 = CType(row("analysis1"), String),
                                                                    .Code2 = CType(row("analysis2"), String),
                                                                    .Code3 = CType(row("analysis3"), String)})
            Next
        End If

        Return returnDat
    End Function

    ''' <summary>
    ''' Reads the unposted VAT register for a journal number passed as a ten-character string
    ''' parameter; no matching row gives Nothing.
    ''' </summary>
    Protected Function GetUnpostedVATRegister(journal_no As String) As String
        Dim sql As String = String.Empty
        sql = String.Concat("select vat_register from ", DA0370Table, " where journal_no=@journal_no")
        Return CType(AdoTemplate.ExecuteScalar(CommandType.Text, sql, "journal_no", DbType.String, 10, journal_no), String)
    End Function

    ''' <summary>
    ''' In 7.2a currently deletes from ....PRJXM
    ''' </summary>
    ''' <param name="journalNumber"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub DeleteProjectTable(journalNumber As String)
        ' Project rows are deleted only when PR_INSTAL reads "YES". All pages go together because
        ' only jrn_num is matched.
        If SageConfig.GetString("PR_INSTAL") = "YES" Then
            Dim sql As String = String.Format("delete from {0}  where {1} = '{2}'", ProjectTable, "jrn_num", Replace(journalNumber, "'", "''"))

            AdoTemplate.ExecuteScalar(CommandType.Text, sql)
        End If
    End Sub

    ''' <summary>
    ''' Delete from table NLJRNLKM.
    ''' </summary>
    ''' <param name="journalNumber"></param>
    ''' <remarks></remarks>
    Public Sub DeleteDa1169(journalNumber As String)
        ' Deletes all link rows for the journal whether or not DA1169 or DA1170 is on.
        Dim sql As String = String.Format("delete from {0}  where journal_no = '{1}'", DA1169Table, Replace(journalNumber, "'", "''"))

        AdoTemplate.ExecuteScalar(CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' Delete from table NLANALM.
    ''' </summary>
    ''' <param name="journalNumber"></param>
    ''' <remarks></remarks>
    Public Sub DeleteNLAnalysisCodesTable(journalNumber As String)
        ' The analysis table holds the journal number in the column journal, not journal_no.
        Dim sql As String = String.Format("delete from {0}  where journal = '{1}'", NLAnalysisCodesTable, Replace(journalNumber, "'", "''"))

        AdoTemplate.ExecuteScalar(CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' Delete data from NLJRNGVM.
    ''' </summary>
    ''' <param name="journalNumber"></param>
    ''' <remarks></remarks>
    Public Sub DeleteGVTable(journalNumber As String)
        ' Deletes every page's GV rows for the journal whether or not NLVATLINES is on.
        Dim sql As String = String.Format("delete from {0}  where journal_no = '{1}'", GVTable, Replace(journalNumber, "'", "''"))

        AdoTemplate.ExecuteScalar(CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' Join the extension text into other format string, and remove the null space in the end.
    ''' </summary>
    ''' <param name="extTextArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function JoinExtendedText(extTextArray As ExtendedTextDTO) As String
        ' Concatenates the five text parts in order with no separator; GetPostedJournal builds the
        ' same string inline for its header text.
        Return extTextArray.JournalText1 &
               extTextArray.JournalText2 &
               extTextArray.JournalText3 &
               extTextArray.JournalText4 &
               extTextArray.JournalText5

    End Function

End Class
