' Moves journal batches between the spreadsheet and a journals API, building on the transactions
' base class. Loading defines the ranges, reads the sheet into an NLJournalBaseDTO, then stamps
' every journal and detail line with the zero-value and rounding option flags. After a save, each
' journal's assigned ItemNo is written back to the sheet at the position held in its SourceID. The
' download paths show a browse list or a dialog and fetch one journal. For posted journals they
' can reverse its signs. They then clear the ranges and write the DTO to the sheet.
Imports System.Linq.Expressions
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.API.Types.Interfaces

Public Class NLJournalsExcelerator
    Inherits IxleVo.TransactionsExceleratorBase

#Region "Member Variables"

    Private _nlJournalsList As NLJournalBaseDTO
    ''' <summary>
    ''' Option key for the V1 range layout. GetOptions registers it and DefineRanges reads it as its
    ''' second argument.
    ''' </summary>
    Private Const V1FormatRangesKeyName As String = "NLJournalsUseV1FormatRanges"
    Private _BusinessDTO As DTO.Base.Core.IMainBusinessObject
    ''' <summary>
    ''' Cache for KeyRangeName. It is filled on first read and never reset afterwards.
    ''' </summary>
    Private _keyRangeName As String
#End Region

#Region "Properties"

    ''' <summary>
    ''' The constructor and the NLJournalsAPI setter both assign this field. The download methods
    ''' read it through the property.
    ''' </summary>
    Protected WithEvents _nlJournalsAPI As INLJournalsAPI

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The API is handed to the base constructor and kept here as well. Unlike the property setter,
    ''' this path does not set the IsExcelerator flag.
    ''' </summary>
    Public Sub New(ByVal nlJournalsAPI As INLJournalsAPI)
        MyBase.New(nlJournalsAPI)
        _nlJournalsAPI = nlJournalsAPI

    End Sub

    Public Property NLJournalsAPI() As INLJournalsAPI
        Set(ByVal value As INLJournalsAPI)
            _nlJournalsAPI = value

            ' The flag is only set when the API object also implements ILicencingAPI. Other
            ' implementations are stored unchanged.
            Dim licensingAPI As ILicencingAPI = TryCast(_nlJournalsAPI, ILicencingAPI)

                     If licensingAPI IsNot Nothing Then
                         licensingAPI.IsExcelerator = True
                     End If

        End Set
        Get
            Return _nlJournalsAPI
        End Get
    End Property

#End Region

#Region "Abstract Functions"

    Protected Overrides Function GetReference(ByVal dto As DTO.Base.Core.IMainBusinessObject) As String
        ' The reference is the ItemNo of the first journal in the batch. The DTO must be an
        ' NLJournalBaseDTO holding at least one journal.
        Return CType(dto, NLJournalBaseDTO).NLJournalsList(0).ItemNo
    End Function

    Protected Overrides ReadOnly Property AllowToSaveFileAfterPost As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Left empty, so this class adds no metadata of its own.
    ''' </summary>
    Protected Overrides Sub AddExcelMetaData(ByVal apiMetadata As API.Types.MetaData.MetaDataDefinition)

    End Sub

    Protected ReadOnly Property IgnoreZeroValueOptionKey As String
        Get
            Return "IgnoreZeroValueLines"
        End Get
    End Property

    Public Overrides Function GetOptions() As System.Collections.Generic.List(Of Prilelia.Excelerator.Configuration.ApplicationElement)

        MyBase.GetOptions()

        ' Four system-scope boolean options are appended to the base list. Their keys are the ones
        ' read by LoadSheet, DownloadPostedJournals and DefineRanges.
        Dim options As List(Of ApplicationElement) = MyBase.GetOptions()

        options.Add(New ApplicationElement With {.Description = "Show dropdown on download screen", .Key = "NLJournalsShowDropdownOnDownload", .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        options.Add(New ApplicationElement With {.Description = "Use V1 Format Ranges", .Key = V1FormatRangesKeyName, .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        options.Add(New ApplicationElement With {.Description = "Round value decimal places", .Key = "NLRoundValidateDecimalPlaces", .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        options.Add(New ApplicationElement With {.Description = "Ignore zero value lines", .Key = IgnoreZeroValueOptionKey, .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})

        Return options

    End Function

    Protected Overrides Property BusinessDTO As DTO.Base.Core.IMainBusinessObject
        Get
            Return _BusinessDTO
            End Get
            Set(value As DTO.Base.Core.IMainBusinessObject)
                _BusinessDTO = value
            End Set
    End Property

#End Region

#Region "Properties"

    Private ReadOnly Property NLJournalsList() As NLJournalBaseDTO
        Get
            Return _nlJournalsList
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpFileName As String
        Get
            Return ""
        End Get
    End Property

#End Region

#Region "Base Overrides"

    Public Overrides ReadOnly Property KeyRangeName As String
        Get
            If _keyRangeName Is Nothing Then
                ' The name is built from a lambda selecting TransactionValue on the detail DTO.
                ' Renaming that property therefore changes the key range name with it.
                _keyRangeName = MetaData.Utils.GetFullPropertyName(Of NLJournalDetailDTO)(Function(x) x.TransactionValue)
            End If
            Return _keyRangeName
        End Get
    End Property

    Protected Overrides Function LoadSheet() As DTO.Base.Core.IMainBusinessObject
        ShowProgress("Loading data")
        Try
            ' Ranges are defined before reading so the sheet is parsed with the layout the current
            ' options select.
            DefineRanges()
            Dim nlJournalsDTO As NLJournalBaseDTO = SpreadsheetIOAPI.LoadSheet(Of NLJournalBaseDTO)()
            ' Ignore zero values handling based on options
            ' Round value decimal based on options
            For Each journalDto As NLJournalDTO In nlJournalsDTO.NLJournalsList
                ' The option is re-read for each journal, and the rounding option for each line.
                ' Every item in the batch receives the same value.
                journalDto.IgnoreZeroValueLines = OptionsConfigurationProvider.GetBooleanValue(IgnoreZeroValueOptionKey)
                For Each detailDto As NLJournalDetailDTO In journalDto.NLJournalDetailList
                    detailDto.ForceRoundDecimalPlaces = OptionsConfigurationProvider.GetBooleanValue("NLRoundValidateDecimalPlaces")
                Next
            Next
            Return nlJournalsDTO
        Catch ex As Exception
            ' The rethrow keeps the original stack. The Finally hides the progress display on both
            ' success and failure.
            Throw
        Finally
            HideProgress()
        End Try
    End Function

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "NLJournalsExcelerator"
        End Get
    End Property

    Protected Overrides Function SavedMessage2(ByVal result As DTO.Base.Core.IMainBusinessObject) As String
            Return "Journal saved"
    End Function

    ''' <summary>
    ''' The message depends on the batch size. One journal numbered 42 gives "Journal 42 is saved",
    ''' three journals give "3 journals saved", and an empty list gives "0 journals saved".
    ''' </summary>
    Protected Overrides Function SavedMessage(ByVal result As DTO.Base.Core.IMainBusinessObject) As String
            Dim nlJournals As NLJournalBaseDTO = CType(result, NLJournalBaseDTO)
            If nlJournals.NLJournalsList.Count = 1 Then
                Return String.Format("Journal {0} is saved", nlJournals.NLJournalsList(0).ItemNo)
            Else
                Return String.Format("{0} journals saved", nlJournals.NLJournalsList.Count)
            End If
    End Function

    Protected Overrides Sub UpdateSheetAfterSave(ByVal batchDTO As DTO.Base.Core.IMainBusinessObject)
        Dim nlJrnlBase As NLJournalBaseDTO = CType(batchDTO, NLJournalBaseDTO)
        For Each nlJournal As NLJournalDTO In nlJrnlBase.NLJournalsList()
            ' Each journal's SourceID is the position argument to PutValue. The item number
            ' assigned by the save therefore lands back where that journal was loaded from.
            Me.SpreadsheetIOAPI.PutValue(Of NLJournalDTO)(nlJournal.SourceID, Function(x) x.ItemNo, nlJournal.ItemNo)
        Next
    End Sub

    Public Overrides Function ValidateRanges() As IList(Of DTO.Base.ErrorMessageDTO)
        ' Ranges are redefined first so the base validation checks the layout chosen by the
        ' current options.
        DefineRanges()
        Return MyBase.ValidateRanges()
    End Function

    Public Sub DownloadUnPostedJournals()
        Dim browse As New NLJournalsItemBrowse(CreateBrowseParams())
        browse.NLJournalsAPI = NLJournalsAPI
        DefineRanges()
        ValidateRanges()
        browse.DisplayBrowse()
        ' Only the first selected row is downloaded, even when several are selected. If the browse
        ' closes with nothing selected, the sheet is left untouched.
        If (browse.ItemSource.SelectedData IsNot Nothing) AndAlso (browse.ItemSource.SelectedData.Count > 0) Then

            ' Download selected unposted journal
            Dim nlJrndto As NLJournalDTO = NLJournalsAPI.GetUnpostedJournals(CType(browse.ItemSource.SelectedData(0), NLJournalsUnPostedDownloadDTO).Reference)

            SpreadsheetIOAPI.ClearAllRanges()
            SpreadsheetIOAPI.PutDTOToSheet(nlJrndto)
        End If
    End Sub

    Public Sub DownloadPostedJournals()

        Dim vm As PostedJournalsDownloadVM = New PostedJournalsDownloadVM
        Dim form As DownloadPostedForm = New DownloadPostedForm()
        vm.DoDisplayDropdowns = OptionsConfigurationProvider.GetBooleanValue("NLJournalsShowDropdownOnDownload")
        vm.NLJournalsAPI = NLJournalsAPI
        DefineRanges()
        ValidateRanges()
        If form.ShowDialog(vm) = Wpf.Enums.MessageBoxWindowResult.Yes Then
            ' A group made only of whitespace counts as no group. For example, TransactionGroup "
            ' " sends JournalNo with isTransGroup False.
            Dim isTransGroup As Boolean = Not String.IsNullOrWhiteSpace(vm.TransactionGroup)
            Dim journalOrGroupNo As String = If(isTransGroup, vm.TransactionGroup, vm.JournalNo)
            DownloadPostedJournal(journalOrGroupNo, isTransGroup, vm.ReverseSign)
        End If
    End Sub

    Public Sub DownloadPostedJournal(journalNo As String, isTransactionGroup As Boolean, reverseSign As Boolean)
        ' Download posted journal
        Dim nlJrndto As NLJournalDTO = NLJournalsAPI.GetPostedJournal(journalNo, isTransactionGroup)
        ' When the API returns Nothing, the sheet is neither cleared nor written.
        If Not nlJrndto Is Nothing Then
            If reverseSign Then
                ReverseJournal(nlJrndto)
            End If

            SpreadsheetIOAPI.ClearAllRanges()
            SpreadsheetIOAPI.PutDTOToSheet(nlJrndto)
        End If
    End Sub

    ''' <summary>
    ''' Overridable so a subclass can change how a reversal is built. Each line's TransactionValue,
    ''' ReportingValue, LocalValue and DebitValue must hold a value, because .Value is read on each
    ''' of them. For example, Transaction 100, Debit 100, Credit 0 becomes Transaction -100, Debit
    ''' 0, Credit 100.
    ''' </summary>
    Protected Overridable Sub ReverseJournal(nlJrndto As NLJournalDTO)
        For Each nlJrnlDetail As NLJournalDetailDTO In nlJrndto.NLJournalDetailList
            nlJrnlDetail.TransactionValue = -nlJrnlDetail.TransactionValue.Value
            nlJrnlDetail.ReportingValue = -nlJrnlDetail.ReportingValue.Value
            ' Debit is saved before it is overwritten, so the two sides swap instead of both
            ' ending up as the credit.
            Dim originalDebit As Double = nlJrnlDetail.DebitValue.Value
            nlJrnlDetail.DebitValue = nlJrnlDetail.CreditValue
            nlJrnlDetail.CreditValue = originalDebit
            nlJrnlDetail.LocalValue = -nlJrnlDetail.LocalValue.Value

        Next
    End Sub

    ''' <summary>
    ''' Negates the caller's value in place through ByRef. The index and metadata parameters are not
    ''' read.
    ''' </summary>
    Private Sub ReverseSignHandler(ByVal idx As Integer, ByVal excelMeta As MetaData.ExcelMetaDataField, ByRef doubleValue As Double)
        doubleValue = -doubleValue
    End Sub

    ''' <summary>
    ''' Returns a fixed False, as does IsBrowseAdded below.
    ''' </summary>
    Public Function AddBrowseWorkbookOpen() As Boolean
        Return False
    End Function

    Public Function IsBrowseAdded() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' lIndex is a shared row counter passed ByRef. PopulateItem writes at the starting row without
    ''' moving it, and each PopulateDetail advances it by one. Starting at 5 with three details, the
    ''' header and the first detail share row 5, the others fill rows 6 and 7, and lIndex ends at 8.
    ''' </summary>
    Private Sub PopulateData(ByRef lIndex As Integer, ByVal transItem As NLJournalDTO)
        Try
            ' Clearing happens before the Nothing check, so a Nothing item still leaves the ranges
            ' empty.
            ClearAllRanges()
            If (transItem Is Nothing) = False Then
                PopulateItem(lIndex, transItem)
                For Each finDetail In transItem.Details
                    PopulateDetail(lIndex, finDetail)
                Next
            End If
        Catch ex As Exception
            ' Rethrows unchanged, so callers see the original exception.
            Throw
        End Try
    End Sub

    Private Sub PopulateItem(ByRef lIndex As Integer, ByVal transItem As NLJournalDTO)
        ' Populate the DTO data onto the spreadsheet
        SpreadsheetIOAPI.PutValue(Of NLJournalDTO)(lIndex, Function(x) x.Description, transItem.Description)
        SpreadsheetIOAPI.PutValue(Of NLJournalDTO)(lIndex, Function(x) x.Dated, transItem.Dated)
        SpreadsheetIOAPI.PutValue(Of NLJournalDTO)(lIndex, Function(x) x.ItemNo, transItem.ItemNo)
        SpreadsheetIOAPI.PutValue(Of NLJournalDTO)(lIndex, Function(x) x.EffectiveDate, transItem.EffectiveDate)
    End Sub

    Private Sub PopulateDetail(ByRef lIndex As Integer, ByVal finDetail As NLJournalDetailDTO)
        ' Every field of one detail is written at the same lIndex. Only the final step moves the
        ' counter.
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.TransactionValue, finDetail.LocalValue)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.CreditValue, finDetail.CreditValue)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.DebitValue, finDetail.DebitValue)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.VATCode, finDetail.VATCode)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.NominalCode, finDetail.NominalCode)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.Description, finDetail.Description)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.ExtendedLongText, finDetail.ExtendedLongText)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.BaseRepExcRate, finDetail.BaseRepExcRate)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.BaseReptFixRateInd, finDetail.BaseReptFixRateInd)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.TransBaseExcRate, finDetail.TransBaseExcRate)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.TransBaseFixRateInd, finDetail.TransBaseFixRateInd)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.LocalValue, finDetail.LocalValue)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.ReportingValue, finDetail.ReportingValue)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.RevalueStat, finDetail.RevalueStat)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.TransCurrencyType, finDetail.TransCurrencyType)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.GoodsVATIndicator, finDetail.GoodsVATIndicator)
        ' The VAT amount is written on the same row before the counter advances.
        PopulateDetailVAT(lIndex, finDetail)
        lIndex += 1
    End Sub

    Private Sub PopulateDetailVAT(ByRef lIndex As Integer, ByVal finDetail As NLJournalDetailDTO)
        SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(lIndex, Function(x) x.VATAmount, finDetail.VATAmount)
    End Sub

#End Region

    ''' <summary>
    ''' The first argument is True when ForcePreviousRanges is set, or when the base supports
    ''' previous ranges and UseOldRangeFormat is on. OrElse skips reading that option when ranges
    ''' are already forced. The second argument comes from the V1 option.
    ''' </summary>
    Public Overrides Sub DefineRanges()
        DefineRanges(ForcePreviousRanges OrElse
                     (Me.SupportPreviousRanges AndAlso OptionsConfigurationProvider.GetBooleanValue("UseOldRangeFormat")),
                     OptionsConfigurationProvider.GetBooleanValue(V1FormatRangesKeyName))
    End Sub
End Class
