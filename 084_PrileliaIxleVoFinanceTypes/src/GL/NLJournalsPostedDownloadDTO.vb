Imports System.Runtime.Serialization


Namespace GL

    ''' <summary>
    ''' One posted journal header from a download. All values are kept as strings, and Description
    ''' and TransPeriod may be Nothing.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class NLJournalsPostedDownloadDTO
        Inherits DownloadDTO


        ''' <summary>
        ''' Description
        '''(Nullable) From GL_TRANS_HEADER_POSTED.DESCRIPTION
        ''' </summary>
        <DataMember()>
        Public Property Description As String

        ''' <summary>
        ''' Transaction Period
        ''' (Nullable) From GL_TRANS_HEADER_POSTED.ENTERED_PERIOD
        ''' </summary>
        <DataMember()>
        Public Property TransPeriod As String

        ''' <summary>
        ''' Txn Year
        ''' From GL_TRANS_HEADER_POSTED.TRANS_YEAR
        ''' </summary>
        <DataMember()>
        Public Property NLYear As String


        ''' <summary>
        ''' Transaction Group (vwGL_TRANS_HEADER_POSTED.TRANS_GROUP ) 
        ''' </summary>
        <DataMember()>
        Public Property TransactionGroup As String

    End Class
End Namespace
