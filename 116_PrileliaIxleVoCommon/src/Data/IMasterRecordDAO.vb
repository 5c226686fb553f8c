Imports Prilelia.API.Types.DAO
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base

Namespace Data
    ''' <summary>
    ''' MasterRecordExistsValidator treats Nothing from GetData(dto) as "no stored record". A
    ''' missing key must therefore give Nothing here, unlike the keyList overload, which returns an
    ''' empty DTO.
    ''' </summary>
    Public Interface IMasterRecordDAO(Of TDTO As Types.Data.Master.MasterRecordDTO)
        Inherits ICacheDataAccessed

        ''' <summary>
        ''' Returns a specific masterTable
        ''' </summary>
        Function GetData(ByVal dto As TDTO) As TDTO

        ''' <summary>
        ''' Returns a list of dtos, one corresponding to key specified.  If there is no dto on the db, an empty
        ''' dto for that key is return.
        ''' </summary>
        Function GetData(ByVal keyList As List(Of String)) As IEnumerable(Of TDTO)

        ''' <summary>
        ''' Checks by the key values held in the DTO, without returning the record.
        ''' </summary>
        Function Exists(ByVal dto As TDTO) As Boolean

        ''' <summary>
        ''' Saves the DTO to the database (insert or update)
        ''' </summary>
        Sub Save(ByVal masterTableDTO As TDTO)

        ''' <summary>
        ''' Removes the record matching the DTO's key.
        ''' </summary>
        Sub Delete(ByVal dto As TDTO)

        ''' <summary>
        ''' Gets or Sets flag to indicate whether to use with no lock for all Get calls
        ''' </summary>
        ''' <returns>Boolean</returns>
        Property UseNOLOCKforGetData As Boolean

    End Interface
End Namespace
