Imports System.Diagnostics
Imports System.IO
Imports Prilelia.Lic.Api.Common.Serialisation
Imports Prilelia.Lic.Api.Common.Storage

Namespace Common.ComputerIds

    ''' <summary>
    ''' Where the machine ids of the 2003 - 2013 products are kept: the file the writer program
    ''' leaves in the folder, and that program's file name.
    ''' </summary>
    Public Class OldCidConfig
        ''' <summary>
        ''' Values are stored unchecked; OldComputerIdManager joins Folder and V1CidFileName into
        ''' the id file path and looks for ExeFileName beside its own assembly.
        ''' </summary>
        Public Sub New(ByVal v1CidFileName As String, ByVal folder As String, ByVal exeFileName As String)
            Me.V1CidFileName = v1CidFileName
            Me.Folder = folder
            Me.ExeFileName = exeFileName
        End Sub

        Public ReadOnly Property V1CidFileName As String
        Public ReadOnly Property Folder As String
        Public ReadOnly Property ExeFileName As String
    End Class

    ''' <summary>
    ''' Reads the old machine ids from the file that Prilelia.Licence.ComputerIdWriter.exe writes.
    ''' When the file is missing, the writer is run first if it is installed beside this
    ''' assembly; without either there are no old ids.
    ''' </summary>
    Public Class OldComputerIdManager
        Implements IOldComputerIdManager

        Private ReadOnly _config As OldCidConfig
        Private ReadOnly _store As IStringStore
        Private ReadOnly _serialiser As IDeserialise(Of List(Of Integer))

        ''' <summary>
        ''' Every dependency is required: Nothing fails here with ArgumentNullException rather than
        ''' later on first use.
        ''' </summary>
        Public Sub New(ByVal config As OldCidConfig, ByVal store As IStringStore, ByVal serialiser As IDeserialise(Of List(Of Integer)))
            If config Is Nothing Then Throw New ArgumentNullException(NameOf(config))
            If store Is Nothing Then Throw New ArgumentNullException(NameOf(store))
            If serialiser Is Nothing Then Throw New ArgumentNullException(NameOf(serialiser))
            _config = config
            _store = store
            _serialiser = serialiser
        End Sub

        Private ReadOnly Property IdFile As String
            Get
                ' Folder backslashes become the platform separator so a Windows-style configured
                ' folder still resolves; the file name is used as given.
                Return Path.Combine(_config.Folder.Replace("\"c, Path.DirectorySeparatorChar), _config.V1CidFileName)
            End Get
        End Property

        Private Function StartWriter() As Process
            ' The writer is looked for in the folder of this assembly, not in the working
            ' directory.
            Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(OldComputerIdManager).Assembly.Location), _config.ExeFileName)
            ' Nothing means no writer is installed, and callers then just read whatever file
            ' exists.
            If Not File.Exists(exe) Then Return Nothing
            ' The id file path is quoted as the only argument so a path with spaces reaches the
            ' writer whole; it runs without a shell or window.
            Return Process.Start(New ProcessStartInfo(exe, """" & IdFile & """") With {.UseShellExecute = False, .CreateNoWindow = True})
        End Function

        Private Function ReadIds() As List(Of String)
            ' A missing file gives an empty list instead of an exception, so "no old ids" needs no
            ' special handling.
            If Not _store.FileExists(IdFile) Then Return New List(Of String)
            ' The file holds integers; each becomes its decimal text, e.g. [12, 345] gives "12"
            ' and "345".
            Return _serialiser.Deserialise(_store.GetString(IdFile)).Select(Function(id) id.ToString()).ToList()
        End Function

        Public Function GetOldComputerIds() As List(Of String) Implements IOldComputerIdManager.GetOldComputerIds
            ' The writer runs only while the file is absent; once it exists it is only read.
            If Not _store.FileExists(IdFile) Then
                Using writer As Process = StartWriter()
                    ' Blocks until the writer exits; with no writer the wait is skipped, and Using
                    ' accepts Nothing.
                    writer?.WaitForExit()
                End Using
            End If
            ' If the writer left no file, this still returns an empty list.
            Return ReadIds()
        End Function

        Public Async Function GetOldComputerIdsAsync() As Task(Of List(Of String)) Implements IOldComputerIdManager.GetOldComputerIdsAsync
            If Not _store.FileExists(IdFile) Then
                Using writer As Process = StartWriter()
                    If writer IsNot Nothing Then Await writer.WaitForExitAsync()
                End Using
            End If
            Return ReadIds()
        End Function

        Public Function GetOldClientComputerName() As String Implements IOldComputerIdManager.GetOldClientComputerName
            ' Returns CLIENTNAME raw, which is Nothing outside a remote session, with no fallback
            ' to the machine name as ComputerIdManager has.
            Return Environment.GetEnvironmentVariable("CLIENTNAME")
        End Function

        ''' <summary>
        ''' The 2014 id is what ComputerIdManager gives now.
        ''' </summary>
        Public Function Get2014ComputerId() As String Implements IOldComputerIdManager.Get2014ComputerId
            ' A new ComputerIdManager is made per call, so the hash is worked out again each time.
            Return New ComputerIdManager().GetComputerId()
        End Function

    End Class

End Namespace
