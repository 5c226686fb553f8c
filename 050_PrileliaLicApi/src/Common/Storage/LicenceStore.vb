' Serves the licence activation record from an in-memory copy, reloaded when the licence file's
' last write time in the string store differs from the time captured at the last load. Reads load
' from the uncached store only when needed. Writes store the XML text under the licence file name,
' then reload at once. ClearCache forces the next read to reload.
Imports System.Threading.Tasks

Imports Prilelia.Licence.Online.Types

Namespace Common.Storage

    Public Class LicenceStore
        Implements ILicenceStore

        Private ReadOnly _licenceFileName As String
        Private ReadOnly _strStore As IStringStore
        Private ReadOnly _storeNoCache As IGetStore(Of ActivationDto)

        ''' <summary>
        ''' Nothing means not yet loaded or cleared, or that the uncached store returned Nothing;
        ''' each case makes the next read reload.
        ''' </summary>
        Private _cache As ActivationDto
        Private _lastCacheWrite As Date?

        Public Sub New(ByVal licenceFileName As String, ByVal strStore As IStringStore, ByVal storeNoCache As IGetStore(Of ActivationDto))
            If String.IsNullOrWhiteSpace(licenceFileName) Then Throw New ArgumentException("licenceFileName")
            If strStore Is Nothing Then Throw New ArgumentNullException("strStore")
            If storeNoCache Is Nothing Then Throw New ArgumentNullException("storeNoCache")
            _licenceFileName = licenceFileName
            _strStore = strStore
            _storeNoCache = storeNoCache
        End Sub

        ''' <summary>
        ''' Any missing value counts as stale, so a file with no write time reloads on every read.
        ''' The test is inequality, so an earlier time triggers a reload as well as a later one.
        ''' </summary>
        Private Function ShouldRefreshCache() As Boolean
            Dim diskWrite = _strStore.GetLastWriteTime(_licenceFileName)
            Return _cache Is Nothing OrElse
                   Not _lastCacheWrite.HasValue OrElse
                   Not diskWrite.HasValue OrElse
                   _lastCacheWrite.Value <> diskWrite.Value
        End Function

        Public Sub ClearCache() Implements ILicenceStore.ClearCache
            _cache = Nothing
        End Sub

        Private Sub RefreshCache()
            _cache = _storeNoCache.GetItem()
            _lastCacheWrite = _strStore.GetLastWriteTime(_licenceFileName)
        End Sub

        ''' <summary>
        ''' Reloading right after the write stamps the cache with the new file time, so the next
        ''' read reuses it until the file changes again.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlStr As String) Implements ILicenceStore.WriteXml
            _strStore.WriteString(_licenceFileName, xmlStr)
            RefreshCache()
        End Sub

        Public Function GetItem() As ActivationDto Implements IGetStore(Of ActivationDto).GetItem
            If ShouldRefreshCache() Then RefreshCache()
            Return _cache
        End Function

        Private Async Function WriteXmlAsync(ByVal xmlStr As String) As Task Implements ILicenceStore.WriteXmlAsync
            Await _strStore.WriteStringAsync(_licenceFileName, xmlStr)
            Await RefreshCacheAsync()
        End Function

        Public Async Function GetItemAsync() As Task(Of ActivationDto) Implements IGetStore(Of ActivationDto).GetItemAsync
            If ShouldRefreshCache() Then Await RefreshCacheAsync()
            Return _cache
        End Function

        Private Async Function RefreshCacheAsync() As Task
            _cache = Await _storeNoCache.GetItemAsync()
            _lastCacheWrite = _strStore.GetLastWriteTime(_licenceFileName)
        End Function

    End Class

End Namespace
