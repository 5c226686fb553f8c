' Download record that adds a Description to the Reference it inherits from DownloadDTO.
Imports System.Runtime.Serialization

Namespace GL
    Public Class NLJournalsUnPostedDownloadDTO
        Inherits DownloadDTO


        ''' <summary>
        ''' Description
        '''(Nullable) From GL_TRANS_HEADER_POSTED.DESCRIPTION
        ''' </summary>
        <DataMember()>
        Public Property Description As String

    End Class
End Namespace
