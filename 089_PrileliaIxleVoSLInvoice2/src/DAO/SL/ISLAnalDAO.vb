' Contract for reading, saving and deleting analysis rows keyed by customer, invoice and line
' number; one Delete overload matches on the invoice alone.
Imports Prilelia.IxleVo.Finance.Types.SL.DTO

Namespace DAO.SL
    ''' <summary>
    ''' ISLAnalDAO Data Access Object Interface
    ''' </summary>
    Public Interface ISLAnalDAO

        Function GetData(ByVal customer As String, ByVal invoice As String, ByVal lineNo As Integer) As SLAnalDTO

        Function Save(ByVal slAnal As SLAnalDTO) As Boolean

        Function Delete(ByVal invoice As String) As Boolean

        Function Delete(ByVal customer As String, ByVal invoice As String, ByVal lineNo As Integer) As Boolean

    End Interface
End Namespace
