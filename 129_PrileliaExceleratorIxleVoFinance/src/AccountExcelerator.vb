Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.Excelerator.IxleVo.Finance.Browse

''' <summary>
''' The account (customer and supplier) master sheet: download accounts by code, validate and save
''' them through the account API. A module gives its names, option keys and titles and the account
''' types as type arguments.
''' </summary>
Public MustInherit Class AccountExcelerator(Of TDTO As AccountBaseDTO, TList As {BusinessListBase(Of TDTO), New}, TBaseDTO As MasterRecordBaseDTO(Of TDTO, TList))
    Inherits MasterExceleratorBase(Of IAccountAPI(Of TDTO), TDTO, TList, TBaseDTO)

    Public Sub New(ByVal accountAPI As IAccountAPI(Of TDTO))
        MyBase.New(accountAPI)
    End Sub

    ''' <summary>
    ''' The multi-select list of the module's accounts that a download offers.
    ''' </summary>
    Public Property DownloadBrowse As AccountDownload

    Protected MustOverride ReadOnly Property V1FormatRangesKeyName As String

    Protected MustOverride ReadOnly Property NotesArraySizeKeyName As String

    Protected MustOverride ReadOnly Property DownloadTitle As String

    Dim _keyRangeName As String
    Public Overrides ReadOnly Property KeyRangeName As String
        Get
            If _keyRangeName Is Nothing Then _keyRangeName = Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of TDTO)(Function(x) x.AccountCode)
            Return _keyRangeName
        End Get
    End Property

    ''' <summary>
    ''' Offers the module's accounts and puts the chosen ones on the sheet.
    ''' </summary>
    Public Sub DownloadAccounts()
        DownloadBrowse.Title = DownloadTitle
        InternalDownload(Of AccountDownloadDTO)(DownloadBrowse)
    End Sub

    Public Overrides Function GetOptions() As System.Collections.Generic.List(Of Prilelia.Excelerator.Configuration.ApplicationElement)
        Dim list = MyBase.GetOptions()
        list.Add(New Prilelia.Excelerator.Configuration.ApplicationElement With {.Description = "Use V1 Format Ranges", .Key = V1FormatRangesKeyName, .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        list.Add(New Prilelia.Excelerator.Configuration.ApplicationElement With {.Description = "Number of notes", .Key = NotesArraySizeKeyName, .ValueType = Types.Configuration.OptionValueType.Integer, .Scope = Types.Configuration.OptionScopeEnum.System})
        Return list
    End Function

    Public Overrides Sub DefineRanges()
        MyBase.DefineRanges()
        DefineRanges(ForcePreviousRanges OrElse SupportPreviousRanges AndAlso OptionsConfigurationProvider.GetBooleanValue("UseOldRangeFormat"), OptionsConfigurationProvider.GetBooleanValue(V1FormatRangesKeyName))
    End Sub

End Class
