' Provides a generic base for spreadsheet programs that download master records through a typed
' API and save edited rows back. The business object lives in BaseDTO, which the base class reads
' and writes through the BusinessDTO override, and save hooks count its items by change state.
' User options are read in DefineRanges and pushed into the metadata source before ranges are
' rebuilt. Entering options triggers a rebuild when the blank-cell setting changes. Downloads run
' DefineRanges, ValidateRanges, the browse, GetStartingPoint and then DownloadCodes, in that
' order.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Excelerator.IxleVo.Browse
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Wpf
Imports System.Windows.Forms

Public MustInherit Class MasterExceleratorBase(Of TAPI As IMasterRecordAPI(Of TDTO), TDTO As MasterRecordDTO, _
   TList As {BusinessListBase(Of TDTO), New}, TBaseDTO As MasterRecordBaseDTO(Of TDTO, TList))
    Inherits ExceleratorBase

    Private _masterAPI As TAPI

    ''' <summary>
    ''' Typed view of the business object; the base class reaches it only through BusinessDTO, so
    ''' both sides work on this one instance.
    ''' </summary>
    Protected BaseDTO As TBaseDTO

    Public Event AfterLoadSheet(ByVal dto As TBaseDTO)

    ''' <summary>
    ''' Setting the API also flags it as driven from the spreadsheet when it implements
    ''' ILicencingAPI; the constructor assigns through this property, so the flag is set at
    ''' construction.
    ''' </summary>
    Public Property MasterAPI() As TAPI
        Get
            Return _masterAPI
        End Get
        Set(ByVal value As TAPI)
            _masterAPI = value
            Dim licencingAPI As ILicencingAPI = TryCast(_masterAPI, ILicencingAPI)
            If licencingAPI IsNot Nothing Then
                licencingAPI.IsExcelerator = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads ErrorList(0), so the list must hold at least one entry. The counts come from
    ''' BusinessDTO, not from the dto argument. When low contention is on and records were already
    ''' saved, the first error is prefixed so the user knows the save was partial.
    ''' </summary>
    Protected Overrides Sub HandleErrorAfterSave(dto As IMainBusinessObject)
        Dim errorMessage As ErrorMessageDTO = dto.ErrorList(0)
        Dim block As IMasterRecordBase = BusinessDTO
        If (block.LowContention And block.RecordsSaved > 0) Then
            With errorMessage
                ' With 3 added and 2 updated, the text reads "Records were created (3) or updated
                ' (2) before an error occured. Error was:", then a new line and the original
                ' description.
                .Description = String.Format("Records were created ({0}) or updated ({1}) before an error occured. Error was:{2}{3}", block.RecordsAdded, block.RecordsUpdated, Environment.NewLine, .Description)
            End With
        End If
        MyBase.HandleErrorAfterSave(dto)
    End Sub

    Public Sub New(ByVal api As TAPI)
        MyBase.New(api)
        MasterAPI = api

    End Sub

    Public ReadOnly Property AddBrowseWorkbookOpen As Boolean
        Get
            Return False
        End Get
    End Property


    Public Sub About()

    End Sub

    Protected Overrides Property BusinessDTO() As IMainBusinessObject
        Get
            Return BaseDTO
        End Get
        Set(ByVal value As IMainBusinessObject)
            ' DirectCast throws if the value is not a TBaseDTO.
            BaseDTO = DirectCast(value, TBaseDTO)
        End Set
    End Property

    ''' <summary>
    ''' Used each time the sheet is refreshed (without refreshing the data) to provide an indication of how many lines of data were on the sheet.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function SavedMessage(result As IMainBusinessObject) As String
            ' Counts use the change flags on BaseDTO's items, not the result argument. CInt
            ' narrows the Long count and would throw past Integer range. With two added items and
            ' one changed item, the message ends "Added : 2" and "Updated : 1".
            Dim addedLines As Integer = CInt(BaseDTO.Items.LongCount(Function(x) x.Change = DTOChange.Added))
            Dim updatedLines As Integer = CInt(BaseDTO.Items.LongCount(Function(x) x.Change = DTOChange.Changed))

            Return "No of record(s) Added : " & addedLines.ToString & Environment.NewLine & _
                "No of record(s) Updated : " & updatedLines.ToString
    End Function

    Private Property _itemsChanged As Integer

    Public ReadOnly Property ItemsChanged() As Integer
        Get
            Return _itemsChanged
        End Get
    End Property

    Protected Overrides Function AttemptSave(loadedData As MainBusinessDTO) As MainBusinessDTO
        Dim result = MyBase.AttemptSave(loadedData)
        ' Taken after the base save, so ItemsChanged reports every item whose change state is
        ' anything other than None.
        _itemsChanged = BaseDTO.Items.LongCount(Function(x) x.Change <> DTOChange.None)
        Return result
    End Function

    Protected Overrides ReadOnly Property HelpFileName As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Function ValidateRanges() As IList(Of ErrorMessageDTO)
        ' Ranges are rebuilt from the current options first, so validation checks the definitions
        ' those options produce.
        DefineRanges()
        Return MyBase.ValidateRanges()
    End Function

    Protected Overrides Sub AddExcelMetaData(ByVal metadata As MetaDataDefinition)
        If ExcelMetaDataCache.GetData().Count <= 0 Then
        End If
    End Sub

    Protected Overrides ReadOnly Property AllowToSaveFileAfterPost() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Function GetReference(ByVal dto As IMainBusinessObject) As String
        ' I dont think we require this as there is no set reference.
        ' we are strictly just updating the master records.
        Return ""
    End Function


    ''' <summary>
    ''' Return true to save the file after posting. By default we only save if something (i.e. a record) has changed (added/updated)
    ''' </summary>
    ''' <param name="dto"></param>
    ''' <returns></returns>
    Protected Overrides Function SaveFileAfterPost(ByVal dto As IMainBusinessObject) As Boolean
        ' The argument is assigned straight to TBaseDTO, so it must be that type. When no item is
        ' Added or Changed, the method returns False without asking the base class. Otherwise the
        ' base class makes the final decision.
        Dim batchDTO As TBaseDTO = dto
        Dim addedLines As Integer = CInt(batchDTO.Items.LongCount(Function(x) x.Change = DTOChange.Added))
        Dim updatedLines As Integer = CInt(batchDTO.Items.LongCount(Function(x) x.Change = DTOChange.Changed))

        If addedLines > 0 Or updatedLines > 0 Then
            Return MyBase.SaveFileAfterPost(dto)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Derived programs override this to offer the V1 option; while it is False, DefineRanges
    ''' ignores any stored V1 setting.
    ''' </summary>
    Protected Overridable ReadOnly Property SupportV1Ranges As Boolean = False

    ''' <summary>
    ''' Prefixed with ProgramName, so each program keeps its own value; for a program named X, the
    ''' key is "XUseV1FormatRanges".
    ''' </summary>
    Private ReadOnly Property V1FormatRangesKeyName = ProgramName & "UseV1FormatRanges"

    Private ReadOnly Property LowContentionOption = ProgramName & "LowContention"

    Private ReadOnly Property UseDownloadOnlyRanges = ProgramName & "UseDownloadOnlyRanges"

#Region "options"

    ''' <summary>
    ''' Derived classes supply these keys; GetOptions turns the record-exists and two validation
    ''' keys into boolean options.
    ''' </summary>
    Protected MustOverride ReadOnly Property RecordExistsOptionKey As String

    Protected MustOverride ReadOnly Property ValidateAllOptionKey As String

    Protected MustOverride ReadOnly Property ValidateUnchangedFieldsOptionKey As String

    Protected MustOverride ReadOnly Property ExistsMessageID As String

    ''' <summary>
    ''' Unlike the prefixed keys above, this key carries no program name.
    ''' </summary>
    Private Const IgnoreBlankCells = "IgnoreBlankCells"

    ''' <summary>
    ''' Appends to the base options. The three validation options are added on every call; the
    ''' others depend on the metadata source and on which range formats the program supports.
    ''' </summary>
    Public Overrides Function GetOptions() As System.Collections.Generic.List(Of Prilelia.Excelerator.Configuration.ApplicationElement)
        Dim appList = MyBase.GetOptions()
        appList.Add(New Excelerator.Configuration.ApplicationElement() With {.Description = "Show Record Exists Warnings",
                .Key = RecordExistsOptionKey,
                .ValueType = Types.Configuration.OptionValueType.Boolean,
                .Scope = Types.Configuration.OptionScopeEnum.System})
        appList.Add(New Excelerator.Configuration.ApplicationElement() With {.Description = "Validate unchanged records",
                        .Key = ValidateAllOptionKey,
                        .ValueType = Types.Configuration.OptionValueType.Boolean,
                        .Scope = Types.Configuration.OptionScopeEnum.System})
        appList.Add(New Excelerator.Configuration.ApplicationElement() With {.Description = "Validate data not on the sheet",
                        .Key = ValidateUnchangedFieldsOptionKey,
                        .ValueType = Types.Configuration.OptionValueType.Boolean,
                        .Scope = Types.Configuration.OptionScopeEnum.System})

        ' Uses the same type test as DefineRanges, so the option appears only when the metadata
        ' source can receive it.
        If TypeOf ExcelMetaDataSource Is MasterExcelMetaDataSourceBase(Of TBaseDTO) Then
            appList.Add(New Excelerator.Configuration.ApplicationElement() With {.Description = "Ignore Blank Cells",
                .Key = IgnoreBlankCells,
                .ValueType = Types.Configuration.OptionValueType.Boolean,
                .Scope = Types.Configuration.OptionScopeEnum.System})
        End If

        If SupportV1Ranges Then
            appList.Add(New Excelerator.Configuration.ApplicationElement() With {.Description = "Use V1 Format Ranges",
                                                                                 .Key = V1FormatRangesKeyName,
                                                                                 .ValueType = Types.Configuration.OptionValueType.Boolean,
                                                                                 .Scope = Types.Configuration.OptionScopeEnum.System})
        End If

        If Me.SupportPreviousRanges Then
            appList.Add(New Excelerator.Configuration.ApplicationElement() With {.Description = "Old Format Ranges",
                              .Key = "UseOldRangeFormat",
                              .ValueType = Types.Configuration.OptionValueType.Boolean,
                              .Scope = Types.Configuration.OptionScopeEnum.System})
        End If

        ' Only these two options set a KeyValue: "True" for low contention and "False" for
        ' download-only ranges.
        appList.Add(New Excelerator.Configuration.ApplicationElement() With {.Description = "Low Contention (NOLOCK and small transactions)",
                          .Key = LowContentionOption,
                          .ValueType = Types.Configuration.OptionValueType.Boolean,
                          .Scope = Types.Configuration.OptionScopeEnum.System,
                          .KeyValue = "True"})
        appList.Add(New Excelerator.Configuration.ApplicationElement() With {.Description = "Use Download Only Ranges",
                          .Key = UseDownloadOnlyRanges,
                          .ValueType = Types.Configuration.OptionValueType.Boolean,
                          .Scope = Types.Configuration.OptionScopeEnum.System,
                          .KeyValue = "False"})
        Return appList
    End Function

    Protected Overrides Function InternalEnterOptions() As Boolean
        ' The blank-cell setting is read before and after the dialog. Only a change clears the
        ' metadata cache and range status and redefines ranges; without that, cached metadata
        ' would keep the old DefaultBlankRangeExists.
        Dim preValue = OptionsConfigurationProvider.GetBooleanValue(IgnoreBlankCells)
        Dim entered = MyBase.InternalEnterOptions()
        Dim postValue = OptionsConfigurationProvider.GetBooleanValue(IgnoreBlankCells)
        If preValue <> postValue Then
            ExcelMetaDataCache.ClearCache()
            RangeGroupStatusCache.ResetRangeStatus()
            DefineRanges()
        End If
        Return entered
    End Function

    Public Overrides Sub DefineRanges()
        ' Copies the blank-cell and download-only settings into the metadata source before ranges
        ' are built from it.
        Dim summary = TryCast(ExcelMetaDataSource, MasterExcelMetaDataSourceBase(Of TBaseDTO))
        If summary IsNot Nothing Then
            summary.IgnoreBlankCells = OptionsConfigurationProvider.GetBooleanValue(IgnoreBlankCells)
            summary.UseDownloadOnlyRanges = OptionsConfigurationProvider.GetBooleanValue(UseDownloadOnlyRanges)
        End If
        ' Previous ranges are used when forced, or when supported and "UseOldRangeFormat" is on.
        ' If SupportPreviousRanges is False, a stored True for that option has no effect. V1
        ' ranges likewise need both support and the option.
        DefineRanges(ForcePreviousRanges OrElse (SupportPreviousRanges AndAlso OptionsConfigurationProvider.GetBooleanValue("UseOldRangeFormat")),
                     SupportV1Ranges AndAlso OptionsConfigurationProvider.GetBooleanValue(V1FormatRangesKeyName))
    End Sub

#End Region

    Public Sub ClearAllRanges()
        ' Nothing happens on No. On Yes, ranges are redefined first, so the clear works on ranges
        ' that match the current options.
        If CustomMessage.ShowMessage("Do you want to clear range(s)?", "Prilelia Excelerator", MessageBoxIcon.Question, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            DefineRanges()
            SpreadsheetIOAPI.ClearAllRanges(False)
        End If
    End Sub


    Public Overridable ReadOnly Property VersionDescription As String
        Get
            ' Takes the major, minor and build numbers and drops the revision, e.g. "Name:
            ' 2.5.117".
            Return My.Application.Info.AssemblyName & ": " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
        End Get
    End Property

    Protected Overrides Sub UpdateSheetAfterSave(ByVal batchDTO As IMainBusinessObject)
    End Sub

    ''' <summary>
    ''' Standard way of downloading the data.
    ''' </summary>
    ''' <param name="downloadBrowseClassFactory"></param>
    ''' <remarks></remarks>
    Protected Sub InternalDownload(Of TDownload)(ByVal downloadBrowseClassFactory As DownloadBrowseBase(Of TDownload))
        ' The browse opens only after ranges are defined and validated. The starting row, which
        ' may clear the sheet, is computed only when the browse returns OK with at least one
        ' selected row, so cancelling leaves the sheet as it was.
        Try
            DefineRanges()

            ValidateRanges()

            downloadBrowseClassFactory.DisplayBrowse()

            If downloadBrowseClassFactory.ItemSource.IsOk AndAlso downloadBrowseClassFactory.ItemSource.SelectedData.Count > 0 Then
                Dim offset As Integer = GetStartingPoint(downloadBrowseClassFactory.DownloadClearOption)

                ShowProgress("Putting data on spreadsheet...")
                DownloadCodes(downloadBrowseClassFactory.CodeList, offset)
                HideProgress()
            End If
        Catch ex As Exception
            ' Rethrows with the original stack; the Finally block still runs first.
            Throw
        Finally
            ' Runs on success and failure alike, so progress is closed even when writing throws;
            ' on success it follows the earlier HideProgress.
            HideProgress()

        End Try
    End Sub


    ''' <summary>
    ''' ClearAll empties every range and returns 1. Append returns one past the key range's extent,
    ''' so an extent of 10 gives 11. AppendFromCurrent returns whatever start holds after
    ''' InAnyRange. Any other option returns -1.
    ''' </summary>
    Protected Overridable Function GetStartingPoint(ByVal downloadClearOption As Models.DownloadClearOptionEnum) As Integer
        Dim start As Integer = -1
        Select Case downloadClearOption
            Case Models.DownloadClearOptionEnum.ClearAll
                start = 1
                SpreadsheetIOAPI.ClearAllRanges()
            Case Models.DownloadClearOptionEnum.AppendFromCurrent
                SpreadsheetIOAPI.InAnyRange(start)
            Case Models.DownloadClearOptionEnum.Append
                start = SpreadsheetIOAPI.GetRangeExtent(KeyRangeName) + 1
        End Select
        Return start
    End Function

    Public Overridable Sub DownloadCodes(ByVal selectedCodes As List(Of String))
        ' This path does no clearing, unlike GetStartingPoint with ClearAll.
        DownloadCodes(selectedCodes, 1) ' general default start row 1 (first data row)
    End Sub

    Public Overridable Sub DownloadCodes(ByVal selectedCodes As List(Of String), ByVal offset As Integer)
        ' All selected records are fetched in one API call, then written as a list from the offset
        ' row.
        Dim dtoList As IEnumerable(Of TDTO) = MasterAPI.GetData(selectedCodes)
        SpreadsheetIOAPI.PutDTOListToSheet(dtoList, offset)
    End Sub

End Class

''' <summary>
''' Supplies sheet metadata for master record programs; the excelerator sets both flags in
''' DefineRanges before metadata is requested.
''' </summary>
Public MustInherit Class MasterExcelMetaDataSourceBase(Of TC As CompanyBusinessDTO)
    Implements Types.Interfaces.IExcelMetaDataSource

    Protected MustOverride Sub DefineExcelMetadata(ByVal metaData As ExcelBasicMetaData)

    Public Property IgnoreBlankCells As Boolean

    Public Property UseDownloadOnlyRanges As Boolean

    Public Function GetMetaData() As ExcelBasicMetaData Implements Types.Interfaces.IExcelMetaDataSource.GetMetaData
        ' Each call builds new metadata. Blank ranges default to existing unless blank cells are
        ' ignored. The company header field is added before the derived class adds its own fields,
        ' so it always comes first.
        Dim sheetMetaData = New ExcelBasicMetaData()
        sheetMetaData.MetaDataFields.DefaultBlankRangeExists = Not IgnoreBlankCells
        sheetMetaData.HasDownloadOnlyRanges = UseDownloadOnlyRanges

        ' Add standard header section block
        With sheetMetaData.MetaDataFields.Add(Of TC)(Function(x) x.Company, HeadDetailInd.Header, Nothing, "Sage Company")
            .BrowseColumn = "sage_company"
            .PreviousVersionRangeName = "sage_company"
        End With

        DefineExcelMetadata(sheetMetaData)

        Return sheetMetaData
    End Function

End Class
