''' <summary>
''' The properties start as Nothing, so DocumentNos must be assigned before it is read.
''' </summary>
<Serializable()> Public Class CommonPrintObject

#Region "Fields"

    Public Property DocumentNos As List(Of String)
    Public Property Layout As String
    ''' <summary>
    ''' The printing program's job, when it is not the one of the module type.
    ''' </summary>
    Public Property Type As String

#End Region

End Class
