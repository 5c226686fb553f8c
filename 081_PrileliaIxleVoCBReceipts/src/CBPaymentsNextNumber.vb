' Two concrete cash book numberers that differ only in system key: receipts use CBLASTREC and
' payments use CBLASTPAY.
Imports Prilelia.IxleVo.Finance.Types

Public Class CBReceiptsNextNumber
    Inherits CBNextNumber

    Protected Overrides ReadOnly Property SystemKey() As String
        Get
            Return "CBLASTREC"
        End Get
    End Property
End Class

Public Class CBPaymentsNextNumber
    Inherits CBNextNumber

    Protected Overrides ReadOnly Property SystemKey() As String
        Get
            Return "CBLASTPAY"
        End Get
    End Property
End Class
