' Metadata-driven supplier browse with three constructors. Each passes its functions straight to
' the base class: the data and metadata functions alone, those plus a selection-data function, or
' fast and all-selection functions together with an action to invoke. Initialisation sets the
' caption and makes each data request carry the current ShowInactive flag. Reference, Name and
' ShortName are added to the mandatory fields, and nine columns are shown by default.
Imports Prilelia.Excelerator.Sage200
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types.Browse


Namespace Prilelia.Excelerator.Sage200.Finance.Browses
Public Class SuppliersBrowse
Inherits BrowseMetadataFeedBased(Of BrowseGetDataArgs)

#Region "Public Constructors"


    Public Sub New(getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)), getFastSelDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), getAllSelDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), ifAllMethodToInvoke As Action(Of BasicBrowseViewModel, Integer), settingsService As Interfaces.ISettingsService, settingsFileName As String)
        MyBase.New(getDataFunc, metadataFunc, getFastSelDataFunc, getAllSelDataFunc, ifAllMethodToInvoke, settingsService, settingsFileName)
    End Sub

    Public Sub New(getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)), getSelDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), settingsService As Interfaces.ISettingsService, settingsFileName As String)
        MyBase.New(getDataFunc, metadataFunc, getSelDataFunc, settingsService, settingsFileName)
    End Sub

    Public Sub New(getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)), settingsService As Interfaces.ISettingsService, settingsFileName As String)
        MyBase.New(getDataFunc, metadataFunc, settingsService, settingsFileName)
    End Sub

    ''' <summary>
    ''' The args lambda reads this each time it builds request args rather than capturing it once,
    ''' so setting it after initialisation changes the next fetch.
    ''' </summary>
    Public Property ShowInactive As Boolean

    Protected Overrides Sub InitialiseViewModel()
        ' The base initialisation runs first, so the assignments below are made after it and take
        ' the place of what it set up.
        MyBase.InitialiseViewModel()

        ' Override the default by providing a function to return args to fetch the data
        _viewModel.CreateBrowseDataArgs = Function(justFields As List(Of String)) New ActiveBrowseGetDataArgs(ShowInactive, justFields)
        _viewModel.Caption = "Suppliers..."

    End Sub

#End Region

#Region "Protected Methods"

    Protected Overrides ReadOnly Property MandatoryFields As List(Of String)
        Get
            Dim fields As List(Of String) = MyBase.MandatoryFields
            ' Reference, Name and ShortName are appended to the base's mandatory list.
            fields.AddRange({Prilelia.Sage200.Finance.Server.Types.BrowseSchema.SupplierSchema.Reference, Prilelia.Sage200.Finance.Server.Types.BrowseSchema.SupplierSchema.Name, Prilelia.Sage200.Finance.Server.Types.BrowseSchema.SupplierSchema.ShortName})
            Return fields
        End Get
    End Property

    Protected Overrides Function SetDefaultFields(allFields As IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)) As IDictionary(Of String, Integer)

        ' Values are column positions: schema keys fill positions 1 to 3 and plain field names
        ' fill 4 to 9, so PostCode appears eighth; SetDefaultFieldsToList matches these names
        ' against allFields.
        Dim fields As New Dictionary(Of String, Integer) From {
         {Prilelia.Sage200.Finance.Server.Types.BrowseSchema.SupplierSchema.Reference, 1},
         {Prilelia.Sage200.Finance.Server.Types.BrowseSchema.SupplierSchema.Name, 2},
         {Prilelia.Sage200.Finance.Server.Types.BrowseSchema.SupplierSchema.ShortName, 3},
         {"AddressLine1", 4},
         {"AddressLine2", 5},
         {"AddressLine3", 6},
         {"AddressLine4", 7},
         {"PostCode", 8},
         {"AccountIsOnHold", 9}
       }
        Return SetDefaultFieldsToList(allFields, fields)
    End Function



    Protected Overrides ReadOnly Property RemoveOnSelected As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

End Class

End Namespace
