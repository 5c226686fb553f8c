Imports Prilelia.API.Types.DAO
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base

Namespace Data
    ''' <summary>
    ''' The code DAO should handle data access for master 
    ''' </summary>
    Public Interface IMasterCodeDAO(Of TDTO As Types.Data.Master.MasterRecordDTO, TDownload)
        Inherits IMasterRecordDAO(Of TDTO)

        ''' <summary>
        ''' Takes no filter and returns every record.
        ''' </summary>
        Function GetData() As IEnumerable(Of TDTO)

        ''' <summary>
        ''' Called by the UI and the batches
        ''' </summary>
        Function GetData(ByVal fromCode As String, ByVal toCode As String) As IList(Of TDTO)

        ''' <summary>
        ''' Code-based counterparts of the DTO-based GetData, Exists and Delete on IMasterRecordDAO.
        ''' </summary>
        Function GetData(ByVal code As String) As TDTO

        Function Exists(ByVal code As String) As Boolean
        Function ExistAfterRestrictions(ByVal code As String) As Boolean

        Sub Delete(ByVal code As String)

        ''' <summary>
        ''' Browse rows use TDownload rather than TDTO, so the browse list can have its own shape.
        ''' </summary>
        Function GetBrowseData() As List(Of TDownload)

    End Interface
End Namespace
