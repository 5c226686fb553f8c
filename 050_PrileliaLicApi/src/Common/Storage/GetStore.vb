Imports Prilelia.Lic.Api.Common.Serialisation

Namespace Common.Storage
	''' <summary>
	''' Retrieves an XML string from storage and deserialises it into an instance
	''' of a defined type.
	''' </summary>
	Public Class GetStore(Of T)
		Implements IGetStore(Of T)

		''' <summary>Constructor</summary>
		''' <param name="serialiser">Deserialises an object of the given type</param>
		''' <param name="strStore">Used to read raw XML from storage for the given key</param>
		''' <param name="key">The key to associate the string with in storage</param>
		Public Sub New(serialiser As IDeserialise(Of T), strStore As IStringStore, key As String)
			If serialiser Is Nothing Then Throw New ArgumentNullException(NameOf(serialiser))
			If strStore Is Nothing Then Throw New ArgumentNullException(NameOf(strStore))
			' A blank or whitespace-only key is rejected, and it raises ArgumentNullException
			' rather than ArgumentException.
			If String.IsNullOrWhiteSpace(key) Then Throw New ArgumentNullException(NameOf(key))
			_serialiser = serialiser
			_strStore = strStore
			_key = key
		End Sub

		Private ReadOnly _serialiser As IDeserialise(Of T)
		Private ReadOnly _strStore As IStringStore
		Private ReadOnly _key As String

		''' <summary>Retrieves the value from storage and converts it to an object of the desired type</summary>
		''' <returns>The object instance from storage</returns>
		Public Function GetItem() As T Implements IGetStore(Of T).GetItem
			' Nothing is cached: each call reads storage again and deserialises, so callers see
			' the currently stored value. What happens on a missing key depends on the string
			' store and the deserialiser.
			Dim str = _strStore.GetString(_key)
			Return _serialiser.Deserialise(str)
		End Function

		''' <summary>Retrieves the value from storage and converts it to an object of the desired type</summary>
		''' <returns>The object instance from storage</returns>
		Public Async Function GetItemAsync() As Task(Of T) Implements IGetStore(Of T).GetItemAsync
			Dim str = Await _strStore.GetStringAsync(_key)
			' Only the read is awaited; deserialisation runs synchronously once the string
			' arrives.
			Dim ret = _serialiser.Deserialise(str)
			Return ret
		End Function

	End Class
End Namespace
