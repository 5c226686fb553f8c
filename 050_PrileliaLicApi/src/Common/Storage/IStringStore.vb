' Reads and writes string content by file name, blocking or awaitable, and checks whether a file
' exists; GetLastWriteTime returns a nullable DateTime, so it can give Nothing.
Namespace Common.Storage
Public Interface IStringStore

  Function GetString(fileName As String) As String

  Sub WriteString(filename As String, content As String)

  Function GetStringAsync(fileName As String) As Task(Of String)

  Function WriteStringAsync(filename As String, content As String) As Task

  Function FileExists(filename As String) As Boolean

  Function GetLastWriteTime(filename As String) As DateTime?

End Interface
End Namespace
