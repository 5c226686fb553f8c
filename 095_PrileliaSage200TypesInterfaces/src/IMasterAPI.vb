Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Types.Browse

''' <summary>
''' A module that keeps master records (customers, suppliers, stock items): download them by code,
''' delete them by code and print them with a layout.
''' </summary>
Public Interface IMasterAPI(Of TDTO)

    Function Downloads(masterDataServiceArgs As MasterDataServiceArgs) As IEnumerable(Of TDTO)

    Function Delete(codes As List(Of String)) As ResultList

    Function PrintItems(items As List(Of String), useLayout As String) As Boolean

End Interface
