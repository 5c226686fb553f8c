''' <summary>
''' Reads and saves master settings, giving an encryption key to each call, and can clear its cache.
''' </summary>
Public Interface IMasterSettingsDAO
    Inherits Prilelia.API.Types.Interfaces.ICacheDataAccessed

    Function GetSettings(encryptionKey As String) As MasterSettingsDTO
    Sub Save(dataToSave As MasterSettingsDTO, encryptionKey As String)
    Sub ClearCache()

End Interface
