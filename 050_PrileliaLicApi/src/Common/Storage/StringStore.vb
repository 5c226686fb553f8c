Imports System.IO
Imports System.Text

Namespace Common.Storage

    ''' <summary>
    ''' Keeps each item as a text file named by its key in one storage folder. A missing file
    ''' throws StorageNotExistException, which Store(Of T) turns into its default item.
    ''' </summary>
    Public Class StringStore
        Implements IStringStore

        Private ReadOnly _folder As String

        Public Sub New(ByVal folder As String)
            ' Empty or whitespace folders are refused, as every path would otherwise fall back to
            ' a relative one.
            If String.IsNullOrWhiteSpace(folder) Then Throw New ArgumentNullException(NameOf(folder))
            ' The configured folders are written with Windows separators.
            _folder = folder.Replace("\"c, Path.DirectorySeparatorChar)
        End Sub

        Private Function FullPath(ByVal fileName As String) As String
            ' Keys may name subfolders: a key "logs\a.txt" under folder F gives F/logs/a.txt; a
            ' rooted key replaces the folder, as Path.Combine keeps the rooted part.
            Return Path.Combine(_folder, fileName.Replace("\"c, Path.DirectorySeparatorChar))
        End Function

        Public Function GetString(ByVal fileName As String) As String Implements IStringStore.GetString
            Dim file As String = FullPath(fileName)
            ' The full path goes into the exception so the caller can see which file was expected.
            If Not IO.File.Exists(file) Then Throw New StorageNotExistException(file)
            Return IO.File.ReadAllText(file, Encoding.UTF8)
        End Function

        Public Async Function GetStringAsync(ByVal fileName As String) As Task(Of String) Implements IStringStore.GetStringAsync
            Dim file As String = FullPath(fileName)
            If Not IO.File.Exists(file) Then Throw New StorageNotExistException(file)
            Using reader As New StreamReader(file, Encoding.UTF8)
                Return Await reader.ReadToEndAsync()
            End Using
        End Function

        Public Sub WriteString(ByVal filename As String, ByVal content As String) Implements IStringStore.WriteString
            Dim file As String = FullPath(filename)
            ' The parent folder, including any subfolder from the key, is made first; a failure
            ' there surfaces as StorageDirectoryCreationException rather than the IO error.
            CreateFolder(Path.GetDirectoryName(file))
            ' Any existing file is replaced whole.
            IO.File.WriteAllText(file, content, Encoding.UTF8)
        End Sub

        Public Async Function WriteStringAsync(ByVal filename As String, ByVal content As String) As Task Implements IStringStore.WriteStringAsync
            Dim file As String = FullPath(filename)
            CreateFolder(Path.GetDirectoryName(file))
            ' False means overwrite, matching WriteString rather than appending.
            Using writer As New StreamWriter(file, False, Encoding.UTF8)
                Await writer.WriteAsync(content)
            End Using
        End Function

        Public Function FileExists(ByVal filename As String) As Boolean Implements IStringStore.FileExists
            Return IO.File.Exists(FullPath(filename))
        End Function

        Public Function GetLastWriteTime(ByVal filename As String) As Date? Implements IStringStore.GetLastWriteTime
            Dim file As String = FullPath(filename)
            ' Reports a missing file as Nothing instead of throwing, unlike GetString.
            If Not IO.File.Exists(file) Then Return Nothing
            ' UTC, so the value does not shift with the machine's time zone.
            Return IO.File.GetLastWriteTimeUtc(file)
        End Function

        Private Shared Sub CreateFolder(ByVal folder As String)
            Try
                ' Does nothing when the folder already exists.
                Directory.CreateDirectory(folder)
            Catch ex As Exception
                Throw New StorageDirectoryCreationException(folder, ex)
            End Try
        End Sub

    End Class

End Namespace
