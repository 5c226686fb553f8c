' Data access contract for invoice batches, adding a transaction key built from five identifying
' parts and an item lookup used by validation.
Imports Prilelia.IxleVo.Finance.Common

Namespace DAO
    Public Interface ISLInvoiceDAO
        Inherits IFinanceBatchDAO

#Region " Methods "

#Region " General "

        Function SetTranKey(ByVal batch As String, _
                            ByVal customer As String, _
                            ByVal invoice As String, _
                            ByVal pageNo As Integer, _
                            ByVal line As Integer) As String

#End Region

#Region " Validators "

        ''' <summary>
        ''' The item validator treats any result below one as no match.
        ''' </summary>
        Function ExistsOnSLItemM(ByVal accountNo As String, ByVal itemNo As String) As Integer

#End Region

#End Region

    End Interface
End Namespace
