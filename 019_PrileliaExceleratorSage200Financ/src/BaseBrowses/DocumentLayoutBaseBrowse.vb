' Abstract single-choice browse that lists the document layouts the server returns for the
' document type each subclass supplies, and records the code of the layout the user picks. The
' fetch runs on a worker task and clears SelectedLayout first. InternalCopyResults then fills
' SelectedLayout from the first selected row, so callers read SelectedLayout once the browse has
' closed.
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.Browses
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Shared

Namespace Prilelia.Excelerator.Sage200.Finance.BaseBrowses
    Public MustInherit Class DocumentLayoutBaseBrowse : Inherits NewCodeAndNameItemsBrowse

        Private _browseServicesServer As Prilelia.Sage200.Finance.Types.Browse.IBrowseServicesServer

        Protected MustOverride ReadOnly Property DocumentType As Prilelia.Sage200.Finance.Types.DocumentTypeEnum

        Public Sub New(ByVal browseServices As Prilelia.Sage200.Finance.Types.Browse.IBrowseServicesServer,
                       ByVal settingsService As ISettingsService,
                       ByVal settingsFileName As String)
            MyBase.New(settingsService, settingsFileName)
            ' A null browseServices throws ArgumentNullException, after the base constructor has
            ' already run.
            _browseServicesServer = CType(If(browseServices, BrowseCore.CSharpImpl.__Throw(Of Object)(New ArgumentNullException(NameOf(browseServices)))), Prilelia.Sage200.Finance.Types.Browse.IBrowseServicesServer)
            ' The required fields are whatever columns are visible when the delegate is called,
            ' not a fixed list.
            OverrideGetRequiredFields = Function() _viewModel.CurrentVisibleFields.ToList()
            UseMultiSelectionDelegate = Function() False
        End Sub

        Protected Overrides Sub InitialiseViewModel()
            MyBase.InitialiseViewModel()
            _viewModel.CloseWindowIfNoDataFound = True
        End Sub

        Public Property SelectedLayout As String

        Protected Overrides ReadOnly Property GetSourceData As Func(Of BrowseGetDataArgs, Task(Of List(Of Object)))
            Get
                Return Function(getDataArgs As BrowseGetDataArgs) Task.Run(
                            Function()
                                SelectedLayout = Nothing
                                Return _browseServicesServer.GetDocumentLayouts(DocumentType).Select(Function(x) CType(x, Object)).ToList()
                            End Function)
            End Get
        End Property

        Protected Overrides Sub InternalCopyResults(selectedData As IList)
            ' When no data was found, SelectedLayout keeps the Nothing set during the fetch;
            ' otherwise only the Code of item 0 is taken.
            If Not _viewModel.NoDataFound Then SelectedLayout = TryCast(selectedData.Item(0), CodeAndNameDTO).Code
        End Sub

    End Class
End Namespace
