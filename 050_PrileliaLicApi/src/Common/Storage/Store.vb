' Persists one value of type T as serialised text under a fixed key in a string store. Writes
' serialise the value, then store it; reads fetch the text and deserialise it. When the key is
' missing and a default factory was given, the factory's value is written back and returned, so
' later reads find it. Without a factory, the missing-item exception propagates.
Imports System.Threading.Tasks

Imports Prilelia.Lic.Api.Common.Serialisation

Namespace Common.Storage

    Public Class Store(Of T)
        Implements IStore(Of T)

        Private ReadOnly _serialiser As ISerialiser(Of T)
        Private ReadOnly _strStore As IStringStore
        Private ReadOnly _key As String
        ''' <summary>
        ''' Nothing unless the four-argument constructor is used. That constructor does not check
        ''' its argument, so passing Nothing behaves as having no default.
        ''' </summary>
        Private _defaultObjectIfMissing As Func(Of T) = Nothing

        Public Sub New(ByVal serialiser As ISerialiser(Of T), ByVal strStore As IStringStore, ByVal key As String)
            If serialiser Is Nothing Then Throw New ArgumentNullException("serialiser")
            If strStore Is Nothing Then Throw New ArgumentNullException("strStore")
            If String.IsNullOrWhiteSpace(key) Then Throw New ArgumentNullException("key")
            _serialiser = serialiser
            _strStore = strStore
            _key = key
        End Sub

        Public Sub New(ByVal serialiser As ISerialiser(Of T), ByVal strStore As IStringStore, ByVal key As String, ByVal defIfMissing As Func(Of T))
            Me.New(serialiser, strStore, key)
            _defaultObjectIfMissing = defIfMissing
        End Sub

        Public Sub SetItem(ByVal item As T) Implements IStore(Of T).SetItem
            Dim str As String = _serialiser.Serialise(item)
            _strStore.WriteString(_key, str)
        End Sub

        Public Function GetItem() As T Implements IStore(Of T).GetItem
            Dim str As String
            Try
                str = _strStore.GetString(_key)
            Catch ex As StorageNotExistException
                If _defaultObjectIfMissing IsNot Nothing Then
                    Dim val = _defaultObjectIfMissing.Invoke()
                    SetItem(val)
                    Return val
                End If
                Throw
            Catch ex As Exception
                Throw
            End Try
            Return _serialiser.Deserialise(str)
        End Function

        Public Async Function GetItemAsync() As Task(Of T) Implements IGetStore(Of T).GetItemAsync
            Dim str As String = ""
            ' VB does not allow Await inside a Catch block, so the catch only sets this flag, and
            ' the default is built and saved asynchronously after the Try.
            Dim shouldBuildDefaultObject As Boolean = False
            Dim defaultObject As T

            Try
                str = Await _strStore.GetStringAsync(_key)
            Catch ex As StorageNotExistException
                If _defaultObjectIfMissing IsNot Nothing Then
                    shouldBuildDefaultObject = True
                Else
                    Throw
                End If
            Catch ex As Exception
                Throw
            End Try

            If shouldBuildDefaultObject Then
                defaultObject = _defaultObjectIfMissing.Invoke()
                ' If saving fails, the exception propagates and the default is not returned.
                Await SetItemAsync(defaultObject)
                Return defaultObject
            Else
                Return (_serialiser.Deserialise(str))
            End If
        End Function

        Public Async Function SetItemAsync(ByVal item As T) As Task Implements ISetStore(Of T).SetItemAsync
            Dim str As String = _serialiser.Serialise(item)
            Await _strStore.WriteStringAsync(_key, str)
        End Function

    End Class

End Namespace
