' Sets up the shared NextBatchNumber base class to number the "item" field of the "plinvm" audit
' file. It uses the fixed key PLLASTINVN, no prefix and digits only.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Common

Public Class PLInvoiceNextNumber
    Inherits Prilelia.IxleVo.Finance.Common.NextBatchNumber

    Public Sub New()
        MyBase.New(Prilelia.IxleVo.Common.Types.SageModules.SalesLedger)
    End Sub

    Protected Overrides ReadOnly Property AuditFileName As String
        Get
            Return "plinvm"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFieldName As String
        Get
            Return "item"
        End Get
    End Property

    Protected Overrides ReadOnly Property KeyFormat As String
        Get
            ' The format is read from PLINVNFORM on every access, so a changed setting applies to
            ' the next number without rebuilding the object.
            Return SageConfig.GetString("PLINVNFORM")
        End Get
    End Property

    Protected Overrides ReadOnly Property Prefix As String
        Get
            Return String.Empty
        End Get
    End Property

    Protected Overrides ReadOnly Property SystemKey As String
        Get
            Return "PLLASTINVN"
        End Get
    End Property

    Protected Overrides ReadOnly Property UseAlphaNumeric As Boolean
        Get
            Return False
        End Get
    End Property
End Class
