Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Server.Types

Namespace Global.Prilelia.Sage200.Types.Browse

    ''' <summary>
    ''' Asks for master records: the codes to fetch, the fields to read and the groups of detail to
    ''' download with them.
    ''' </summary>
    Public Class MasterDataServiceArgs
        Inherits BrowseGetDataArgs

        Public Sub New()
        End Sub

        Public Sub New(getTheseCodes As List(Of Object))
            MyBase.New(getTheseCodes, Nothing)
        End Sub

        Public Sub New(getTheseFields As IEnumerable(Of String))
            MyBase.New(getTheseFields?.ToList())
        End Sub

        Public Sub New(getTheseCodes As IEnumerable(Of String), getTheseFields As IEnumerable(Of String))
            MyBase.New(getTheseCodes?.Cast(Of Object)().ToList(), getTheseFields?.ToList())
        End Sub

        Public Property DownloadOptions As DownloadOptions

    End Class

End Namespace
