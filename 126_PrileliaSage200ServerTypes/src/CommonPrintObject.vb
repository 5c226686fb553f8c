''' <summary>
''' Both properties start as Nothing, so DocumentNos must be assigned before it is read.
''' </summary>
<Serializable()> Public Class CommonPrintObject

#Region "Fields"

    Public Property DocumentNos As List(Of String)
    Public Property Layout As String

#End Region

End Class
