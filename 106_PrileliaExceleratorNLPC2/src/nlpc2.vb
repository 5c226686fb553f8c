' Connects three general-ledger master lists (account codes, cost centres and posting codes) to
' Excel by subclassing a generic master excelerator base, plus a download browse that lists
' account code rows. Each excelerator gets its API through the constructor. LoadSheet wraps the
' base load in a progress indicator and sets up ranges first. DefineRanges reads two boolean
' options, and GetOptions registers those same keys. Before a Download…Information call, the
' caller must assign DownloadBrowse and FinanceBrowseAPI. The call copies the browse API and title
' onto the browse object, which later reads data through that API.
Imports Prilelia.Excelerator.Shared
Imports Prilelia.API.Types.MetaData
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.DTO.Base.Core
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.IxleVo.Finance
Imports Prilelia.Excelerator.Types.Exceleration
Imports Prilelia.Excelerator.IxleVo.Finance.Browse

''' <summary>
''' Binds the account code API, DTO, list and base DTO types to the generic base, and supplies
''' account-code-specific option keys, message IDs and titles through overrides.
''' </summary>
Public Class AccountCodeExcelerator
    Inherits MasterExceleratorBase(Of IAccountCodeAPI, AccountCodeDTO, AccountCodeList, AccountCodeBaseDTO)

    Public Property FinanceBrowseAPI As IAccountCodeBrowseAPI

    Public Property DownloadBrowse As AccountCodeDownload

    ''' <summary>
    ''' The constructor writes this field directly, so an API passed to New is not flagged as an
    ''' excelerator; only assignments through the AccountCodeAPI property run the licencing step
    ''' below.
    ''' </summary>
    Protected WithEvents _accountCodeAPI As IAccountCodeAPI

    Public Property AccountCodeAPI As IAccountCodeAPI
        Get
            Return _accountCodeAPI
        End Get
        Set(ByVal value As IAccountCodeAPI)
            _accountCodeAPI = value
            ' An API that implements ILicencingAPI is marked as used from the excelerator; any
            ' other API is stored unchanged.
            Dim licencing = TryCast(_accountCodeAPI, Prilelia.API.Types.Interfaces.ILicencingAPI)
            If licencing IsNot Nothing Then
                licencing.IsExcelerator = True
            End If
        End Set
    End Property

    Private ReadOnly Property AccountCodeList As AccountCodeBaseDTO
        Get
            ' DirectCast throws InvalidCastException if BusinessDTO holds a different type, and
            ' returns Nothing if BusinessDTO is Nothing.
            Return DirectCast(BusinessDTO, AccountCodeBaseDTO)
        End Get
    End Property

    ''' <summary>
    ''' DownloadBrowse must already be assigned, or the With block fails with a
    ''' NullReferenceException. The browse API is copied onto it first because its GetData reads
    ''' data through that API.
    ''' </summary>
    Public Sub DownloadAccountCodeInformation()
        With DownloadBrowse
            .AccountCodeBrowseAPI = FinanceBrowseAPI
            .Title = DownloadTitle
            InternalDownload(Of AccountCodeDownloadDTO)(DownloadBrowse)
        End With
    End Sub

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "AccountCodeExcelerator"
        End Get
    End Property

    Public Sub About()

    End Sub

    Protected Overrides Sub AddExcelMetaData(metadata As MetaDataDefinition)

    End Sub

    Protected Overrides Function LoadSheet() As IMainBusinessObject
        ' The progress indicator is shown before the Try, and the Finally hides it on success and
        ' on failure alike; the Catch rethrows with the original stack trace.
        ShowProgress("Loading data")
        Try
            ' Ranges are defined before the base load so it reads the sheet with the range layout
            ' chosen by the current options.
            DefineRanges()
            Return MyBase.LoadSheet()
        Catch ex As Exception
            Throw
        Finally
            HideProgress()
        End Try
    End Function

    Public Overrides Sub DefineRanges()
        MyBase.DefineRanges()
        ' AndAlso binds tighter than OrElse, so the first flag is ForcePreviousRanges OrElse
        ' (SupportPreviousRanges AndAlso option). If Force is True, the result is True and the
        ' option is never read. If Force is False, Support is True and the option is False, the
        ' result is False.
        DefineRanges(ForcePreviousRanges OrElse SupportPreviousRanges AndAlso OptionsConfigurationProvider.GetBooleanValue("UseOldRangeFormat"), OptionsConfigurationProvider.GetBooleanValue(V1FormatRangesKeyName))
    End Sub

    Public Overrides Function GetOptions() As System.Collections.Generic.List(Of Configuration.ApplicationElement)
        Dim list = MyBase.GetOptions()
        ' These two entries use the same keys that DefineRanges reads, which makes both flags
        ' editable as system-scope booleans. The V1 key is specific to this entity;
        ' "UseOldRangeFormat" is the same in all three excelerators.
        list.Add(New Prilelia.Excelerator.Configuration.ApplicationElement With {.Description = "Use V1 Format Ranges", .Key = V1FormatRangesKeyName, .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        list.Add(New Prilelia.Excelerator.Configuration.ApplicationElement With {.Description = "Old Format Ranges", .Key = "UseOldRangeFormat", .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        Return list
    End Function

    Private Const V1FormatRangesKeyName As String = "AccountCodeUseV1FormatRanges"
    Public Sub New(ByVal api As IAccountCodeAPI)
        MyBase.New(api)
        _accountCodeAPI = api
    End Sub

    Dim _keyRangeName As String
    Public Overrides ReadOnly Property KeyRangeName As String
        Get
            ' The key name is built once from the Code property expression and cached. It is
            ' rebuilt only while the cached value is still Nothing.
            If _keyRangeName Is Nothing Then _keyRangeName = Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of AccountCodeDTO)(Function(x) x.Code)
            Return _keyRangeName
        End Get
    End Property

    Protected Overrides ReadOnly Property ExistsMessageID As String
        Get
            Return "AccountCodeAPI.AccountCodeAlreadyExist"
        End Get
    End Property

    Protected Overrides ReadOnly Property RecordExistsOptionKey As String
        Get
            Return "AccountCodeShowRecordExists"
        End Get
    End Property

    ''' <summary>
    ''' Held in a field rather than a constant, but never reassigned here, so the property always
    ''' returns this initial key.
    ''' </summary>
    Dim _ValidateUnchangedFieldsOptionKey As String = "AccountCodeValidateUnchangedFields"
    Protected Overrides ReadOnly Property ValidateUnchangedFieldsOptionKey As String
        Get
            Return _ValidateUnchangedFieldsOptionKey
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateAllOptionKey As String
        Get
            Return "AccountCodeValidateAll"
        End Get
    End Property
    Public ReadOnly Property DownloadTitle As String
        Get
            Return "Account Code Download"
        End Get
    End Property
End Class

''' <summary>
''' Download browse for account codes: gets its rows from AccountCodeBrowseAPI and shows them in a
''' multi-select list with fixed columns.
''' </summary>
Public Class AccountCodeDownload
    Inherits NLPCDownload(Of AccountCodeDownloadDTO)

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    Public Property AccountCodeBrowseAPI As IAccountCodeBrowseAPI

    Protected Overrides Function FilterRecord(ByVal value As String, checkValueInItems As IList(Of AccountCodeDownloadDTO)) As IList
        ' Returns Nothing for every input, whatever the value and items.
        Return Nothing
    End Function

    Protected Overrides Function GetData() As IList(Of AccountCodeDownloadDTO)
        ' AccountCodeBrowseAPI must be set first (DownloadAccountCodeInformation does this);
        ' ToList turns the returned sequence into a list.
        Return AccountCodeBrowseAPI.GetDataForDownload().ToList()
    End Function

    Protected Overrides Sub ConfigureBrowse()
        Dim colSense As New List(Of ColumnDetails)
        With New ColumnFactory(Of AccountCodeDownloadDTO)
            ' The first four columns cast each row to AccountCodeCommonDownloadDTO, so a row of
            ' another type throws InvalidCastException when the column is read. The Create column
            ' reads the download DTO directly.
            colSense.Add(.Create("Account Code", Function(x) CType(x, AccountCodeCommonDownloadDTO).Code))
            colSense.Add(.Create("Description", Function(x) CType(x, AccountCodeCommonDownloadDTO).Description))
            colSense.Add(.Create("Type", Function(x) CType(x, AccountCodeCommonDownloadDTO).Type))
            colSense.Add(.Create("Direct", Function(x) CType(x, AccountCodeCommonDownloadDTO).Direct))
            colSense.Add(.Create("Create", Function(x) x.Create))
        End With
        ItemSource.PropertiesToDisplay = colSense
        ' Both flags are set, so the user can pick several rows in one download.
        IsMultiSelectionAllowed = True
        UseMultiSelection = True
        ItemSource.Caption = "Download Account Code"
    End Sub

    Protected Overrides Sub CopyResults(ByVal lineIndex As Integer, ByVal resultSet As AccountCodeDownloadDTO)
    End Sub

    Protected Overrides ReadOnly Property DownloadType As String
        Get
            ' Short type code that identifies this download to the base download class.
            Return "AC"
        End Get
    End Property

End Class

''' <summary>
''' Excel download for Cost Centre
''' </summary>
Public Class CostCentreExcelerator
    Inherits MasterExceleratorBase(Of ICostCentreAPI, CostCentreDTO, CostCentreList, CostCentreBaseDTO)

    ''' <summary>
    ''' Set nowhere in this class; the download methods use the DownloadBrowse property instead.
    ''' </summary>
    Private download As CostCentreDownload

    Public Property DownloadBrowse As CostCentreDownload
    Public Property FinanceBrowseAPI As ICostCentreBrowseAPI

    Protected WithEvents _costCentreAPI As ICostCentreAPI

    ''' <summary>
    ''' As in the account code excelerator, only this setter flags a licencing API; the constructor
    ''' assigns the field directly.
    ''' </summary>
    Public Property CostCentreAPI As ICostCentreAPI
        Get
            Return _costCentreAPI
        End Get
        Set(ByVal value As ICostCentreAPI)
            _costCentreAPI = value
            Dim licencing = TryCast(_costCentreAPI, Prilelia.API.Types.Interfaces.ILicencingAPI)
            If licencing IsNot Nothing Then
                licencing.IsExcelerator = True
            End If
        End Set
    End Property

    Private ReadOnly Property CostCentreList As CostCentreBaseDTO
        Get
            Return DirectCast(Me.BusinessDTO, CostCentreBaseDTO)
        End Get
    End Property

    Public Sub DownloadCostCentreInformation()
        ' The bare Catch rethrows the exception unchanged, so callers see the same failure as they
        ' would without the Try.
        Try
            ' DownloadBrowse must be assigned beforehand, and FinanceBrowseAPI is copied onto it
            ' before InternalDownload runs.
            With DownloadBrowse
                .CostCentreBrowseAPI = FinanceBrowseAPI
                .Title = DownloadTitle
                InternalDownload(Of CostCentreDownloadDTO)(DownloadBrowse)
            End With
        Catch
            Throw
        End Try
    End Sub

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "CostCentreExcelerator"
        End Get
    End Property

    Public Sub About()

    End Sub

    Protected Overrides Sub AddExcelMetaData(metadata As MetaDataDefinition)

    End Sub

    Protected Overrides Function LoadSheet() As IMainBusinessObject
        ' Progress is hidden in the Finally whether loading succeeds or throws; ranges are defined
        ' before the base load reads the sheet.
        ShowProgress("Loading data")
        Try
            DefineRanges()
            Return MyBase.LoadSheet()
        Catch ex As Exception
            Throw
        Finally
            HideProgress()
        End Try
    End Function

    Public Overrides Sub DefineRanges()
        MyBase.DefineRanges()
        ' Same precedence as the account code version: ForcePreviousRanges alone is enough;
        ' otherwise both SupportPreviousRanges and the shared option must be True.
        DefineRanges(ForcePreviousRanges OrElse SupportPreviousRanges AndAlso OptionsConfigurationProvider.GetBooleanValue("UseOldRangeFormat"), OptionsConfigurationProvider.GetBooleanValue(V1FormatRangesKeyName))
    End Sub

    Public Overrides Function GetOptions() As System.Collections.Generic.List(Of Configuration.ApplicationElement)
        Dim list = MyBase.GetOptions()
        ' The registered keys match those read in DefineRanges; only the V1 key is prefixed with
        ' the entity name.
        list.Add(New Prilelia.Excelerator.Configuration.ApplicationElement With {.Description = "Use V1 Format Ranges", .Key = V1FormatRangesKeyName, .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        list.Add(New Prilelia.Excelerator.Configuration.ApplicationElement With {.Description = "Old Format Ranges", .Key = "UseOldRangeFormat", .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        Return list
    End Function

    Private Const V1FormatRangesKeyName As String = "CostCentreUseV1FormatRanges"
    Public Sub New(ByVal api As ICostCentreAPI)
        MyBase.New(api)
        _costCentreAPI = api
    End Sub

    Dim _keyRangeName As String
    Public Overrides ReadOnly Property KeyRangeName As String
        Get
            ' Lazily built from the Code property and cached; recomputed only while the field is
            ' still Nothing.
            If _keyRangeName Is Nothing Then _keyRangeName = Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of CostCentreDTO)(Function(x) x.Code)
            Return _keyRangeName
        End Get
    End Property

    Protected Overrides ReadOnly Property ExistsMessageID As String
        Get
            Return "CostCentreAPI.CostCentreAlreadyExist"
        End Get
    End Property

    Protected Overrides ReadOnly Property RecordExistsOptionKey As String
        Get
            Return "CostCentreShowRecordExists"
        End Get
    End Property

    ''' <summary>
    ''' The field keeps its initial value, so the override always returns this key.
    ''' </summary>
    Dim _ValidateUnchangedFieldsOptionKey As String = "CostCentreValidateUnchangedFields"
    Protected Overrides ReadOnly Property ValidateUnchangedFieldsOptionKey As String
        Get
            Return _ValidateUnchangedFieldsOptionKey
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateAllOptionKey As String
        Get
            Return "CostCentreValidateAll"
        End Get
    End Property
    Public ReadOnly Property DownloadTitle As String
        Get
            Return "Cost Centre Download"
        End Get
    End Property
End Class
''' <summary>
''' Posting code counterpart of the other two excelerators, with posting-code-specific option keys,
''' message ID and download title.
''' </summary>
Public Class PostingCodeExcelerator
    Inherits MasterExceleratorBase(Of IPostingCodeAPI, PostingCodeDTO, PostingCodeList, PostingCodeBaseDTO)

    Public Property DownloadBrowse As PostingCodeDownload
    Public Property FinanceBrowseAPI As IPostingCodeBrowseAPI

    Protected WithEvents _postingCodeAPI As IPostingCodeAPI

    ''' <summary>
    ''' Only assignments through this property set IsExcelerator on a licencing API; the API passed
    ''' to New skips this step.
    ''' </summary>
    Public Property PostingCodeAPI As IPostingCodeAPI
        Get
            Return _postingCodeAPI
        End Get
        Set(ByVal value As IPostingCodeAPI)
            _postingCodeAPI = value
            Dim licencing = TryCast(_postingCodeAPI, Prilelia.API.Types.Interfaces.ILicencingAPI)
            If licencing IsNot Nothing Then
                licencing.IsExcelerator = True
            End If
        End Set
    End Property

    Private ReadOnly Property PostingCodeList As PostingCodeBaseDTO
        Get
            ' Throws InvalidCastException if BusinessDTO is not a PostingCodeBaseDTO.
            Return DirectCast(Me.BusinessDTO, PostingCodeBaseDTO)
        End Get
    End Property

    Public Sub DownloadPostingCodeInformation()
        Try
            ' Fails with a NullReferenceException unless DownloadBrowse was assigned;
            ' FinanceBrowseAPI is handed to the browse before the download starts.
            With DownloadBrowse
                .PostingCodeBrowseAPI = FinanceBrowseAPI
                .Title = DownloadTitle
                InternalDownload(Of PostingCodeDownloadDTO)(DownloadBrowse)
            End With
        Catch
            Throw
        End Try
    End Sub

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "PostingCodeExcelerator"
        End Get
    End Property

    Public Sub About()

    End Sub

    Protected Overrides Sub AddExcelMetaData(metadata As MetaDataDefinition)

    End Sub

    Protected Overrides Function LoadSheet() As IMainBusinessObject
        ' The Finally always hides the progress indicator, including when DefineRanges or the base
        ' load throws.
        ShowProgress("Loading data")
        Try
            DefineRanges()
            Return MyBase.LoadSheet()
        Catch ex As Exception
            Throw
        Finally
            HideProgress()
        End Try
    End Function

    Public Overrides Sub DefineRanges()
        MyBase.DefineRanges()
        ' Evaluated as ForcePreviousRanges OrElse (SupportPreviousRanges AndAlso option); with
        ' Force True, neither the second term nor its option is evaluated.
        DefineRanges(ForcePreviousRanges OrElse SupportPreviousRanges AndAlso OptionsConfigurationProvider.GetBooleanValue("UseOldRangeFormat"), OptionsConfigurationProvider.GetBooleanValue(V1FormatRangesKeyName))
    End Sub

    Public Overrides Function GetOptions() As System.Collections.Generic.List(Of Configuration.ApplicationElement)
        Dim list = MyBase.GetOptions()
        ' Adds the two system-scope boolean options whose keys DefineRanges reads.
        list.Add(New Prilelia.Excelerator.Configuration.ApplicationElement With {.Description = "Use V1 Format Ranges", .Key = V1FormatRangesKeyName, .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        list.Add(New Prilelia.Excelerator.Configuration.ApplicationElement With {.Description = "Old Format Ranges", .Key = "UseOldRangeFormat", .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        Return list
    End Function

    Private Const V1FormatRangesKeyName As String = "PostingCodeUseV1FormatRanges"
    Public Sub New(ByVal api As IPostingCodeAPI)
        MyBase.New(api)
        _postingCodeAPI = api
    End Sub

    Dim _keyRangeName As String
    Public Overrides ReadOnly Property KeyRangeName As String
        Get
            ' Cached after the first successful build from the Code property expression.
            If _keyRangeName Is Nothing Then _keyRangeName = Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of PostingCodeDTO)(Function(x) x.Code)
            Return _keyRangeName
        End Get
    End Property

    Protected Overrides ReadOnly Property ExistsMessageID As String
        Get
            Return "PostingCodeAPI.PostingCodeAlreadyExist"
        End Get
    End Property

    Protected Overrides ReadOnly Property RecordExistsOptionKey As String
        Get
            Return "PostingCodeShowRecordExists"
        End Get
    End Property

    Dim _ValidateUnchangedFieldsOptionKey As String = "PostingCodeValidateUnchangedFields"
    Protected Overrides ReadOnly Property ValidateUnchangedFieldsOptionKey As String
        Get
            Return _ValidateUnchangedFieldsOptionKey
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateAllOptionKey As String
        Get
            Return "PostingCodeValidateAll"
        End Get
    End Property
    Public ReadOnly Property DownloadTitle As String
        Get
            Return "Posting Code Download"
        End Get
    End Property
End Class
